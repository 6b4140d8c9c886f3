' Fills the live data worksheet with cable details and consecutive fibre IDs, reports the
' addresses and column numbers of its named cells to callers, and loads comma-separated test
' result lines from an open file into the data columns. Data rows form one block of
' NumOfWavelength rows per fibre, so a target row is a wavelength offset plus the fibre number
' times NumOfWavelength. CheckinTestData and MergeTestData each read one line with LineInput from
' a file number the caller has already opened, split it with ParseTestData into ten fields, and
' write them to columns. MergeTestData can also swap the A and B ends and limit which ends are
' filled. The public methods that catch errors pass them to GerrorMessenger, each with its own
' code.
Imports System.Reflection.Missing

Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel
Imports LanreLix.Instria
Imports LanreLix.LTB
Imports LanreLix.Tester
Imports LanreLix.PFDataType
Imports LanreLix.GlobalData
Imports LorraTra.General
Imports LorraTra.Document

Namespace SelvaRo
Partial Public Class LiveDatacells

#Region " Modification History "
    '#V297  18/10/2011  Changes in ParseTestData( ). Included ORL Selection info
    '                   in MergeTestData( ) function
    '#V298  18/05/2012  Populate MaxLength limit with cable length standard if available
    '                   otherwise leave it blank.
#End Region


#Region " Properties - Header Cells "

    ''' <summary>
    ''' Writes fibre IDs only when the cable details mark them as consecutive. Each fibre's ID goes
    ''' in the first row of its block, at row 1 + i * NumOfWavelength counted from the top of the
    ''' range. For example, with 2 wavelengths and 3 fibres, IDs land in rows 1, 3 and 5, and the
    ''' rows in between stay empty after the clear.
    ''' </summary>
    Public Sub UpdateFibreID()
        Dim i As Integer

        If Not ThisWorkbook.m_CableDetails.FibreIDConsecutive Then
            Exit Sub
        End If

        Try
            ' Both columns are cleared first so that IDs from an earlier, larger fibre count or a
            ' different wavelength count do not remain.
            FibreIndex1.Range.ClearContents()
            FibreIndex2.Range.ClearContents()
            FibreIndex1.Range.Item(1, 1).Value = ThisWorkbook.m_CableDetails.FibreIDStart1
            FibreIndex2.Range.Item(1, 1).Value = ThisWorkbook.m_CableDetails.FibreIDStart2
            ' The loop starts at 1 because row 1 already holds the start IDs. When FibreCount is 1
            ' or less the loop does not run, and only the start IDs are written.
            For i = 1 To ThisWorkbook.m_CableDetails.FibreCount - 1
                FibreIndex1.Range.Item(1 + i * ThisWorkbook.m_Settings.NumOfWavelength, 1).value = NumberIncrement(i, ThisWorkbook.m_CableDetails.FibreIDStart1)
                FibreIndex2.Range.Item(1 + i * ThisWorkbook.m_Settings.NumOfWavelength, 1).value = NumberIncrement(i, ThisWorkbook.m_CableDetails.FibreIDStart2)
            Next i
        Catch ex As Exception
            GerrorMessenger(ModNum, 52, ex.Message)
        End Try

    End Sub

    Public Sub FillCableDetailsRange()

        ' Excel events are switched off while the cells are written, and the Finally block
        ' switches them back on even when an error occurs.
        KitsApplication.EnableEvents = False

        Try
            With Me
                JobDetailCells.ChannLink.Value = ChanLinkText(ThisWorkbook.m_Settings.PassFail.ChanLinkTest)
                .FibreCount.Value = ThisWorkbook.m_CableDetails.FibreCount
                .FibreType.Value = ThisWorkbook.m_CableDetails.FibreType
                .ConnectorTypeA.Value = ThisWorkbook.m_CableDetails.ConnectorTypeA
                .ConnectorTypeB.Value = ThisWorkbook.m_CableDetails.ConnectorTypeB
                .ReferenceMethod.Value = ThisWorkbook.m_CableDetails.ReferenceMethod
                .ReferenceType.Value = ThisWorkbook.m_tester.ReferenceTypeStr

                'This is new 15-8-96.
                Dim tStandards As LTStandards
                ' The standard is looked up by the pass/fail standard index and is used only for
                ' its MaxLength below.
                tStandards = ThisWorkbook.m_uimanager.GetStandard(ThisWorkbook.m_Settings.PassFail.iStandardIndex)

                .FibreLength.Value = ThisWorkbook.m_CableDetails.FibreCableLength
                .TotalSplices.value = ThisWorkbook.m_CableDetails.TotalSplices
                .NumConnectors.value = ThisWorkbook.m_CableDetails.NumberOfConnectors
                .NumDevices.value = ThisWorkbook.m_CableDetails.NumberOfDevices
                .ReferenceType.value = ThisWorkbook.m_tester.ReferenceTypeStr
                .TestDirection.value = ThisWorkbook.m_tester.TestDirectionStr
                ' The maximum length limit is filled only when PassFailFormula is 0 and the
                ' standard has a positive MaxLength. In every other case the cell is set to an
                ' empty string.
                If ThisWorkbook.m_Settings.PassFail.PassFailFormula = 0 Then
                    If tStandards.MaxLength <= 0 Then
                        m_LDSheet.Range(MaxLengthLimit).Value = ""
                    Else
                        ' The scale factor depends on Excel's metric setting and on LengthUnit. In
                        ' the metric branches the value is written as a number. In the non-metric
                        ' branches Format returns text, e.g. MaxLength 2000 with LengthUnit set
                        ' gives 2000 * 0.00062 = "1.24".
                        If KitsApplication.International(XlApplicationInternational.xlMetric) Then
                            If ThisWorkbook.m_CableDetails.LengthUnit Then
                                m_LDSheet.Range(MaxLengthLimit).Value = tStandards.MaxLength * 0.001
                            Else
                                m_LDSheet.Range(MaxLengthLimit).Value = tStandards.MaxLength
                            End If
                        Else
                            If ThisWorkbook.m_CableDetails.LengthUnit Then
                                m_LDSheet.Range(MaxLengthLimit).Value = Format(tStandards.MaxLength * 0.00062, "#.####")
                            Else
                                m_LDSheet.Range(MaxLengthLimit).Value = Format(tStandards.MaxLength * 3.28, "#.##")
                            End If
                        End If
                    End If
                Else
                    m_LDSheet.Range(MaxLengthLimit).Value = ""
                End If
            End With
        Catch ex As Exception
            GerrorMessenger(ModNum, 53, ex.Message)
        Finally
            KitsApplication.EnableEvents = True
        End Try
    End Sub

    ''' <summary>
    ''' All pass/fail wavelength entries share the row of entry 0, so only the column depends on
    ''' Wavelen.
    ''' </summary>
    Public Sub GetLiveDataPassFailLayout(ByVal Wavelen As Integer, ByRef PassFailRow As Integer, _
                                         ByRef PassFailCol As Integer)

        PassFailRow = PassFailParas(0).Wavelength.Row
        PassFailCol = PassFailParas(Wavelen).Wavelength.Column

    End Sub

    ''' <summary>
    ''' Copies the address string of every job detail cell, including the name, sheath, source,
    ''' meter, calibration and operator cells of both terminals, into the caller's structure.
    ''' Callers can then locate these cells by address alone.
    ''' </summary>
    Public Sub GetLiveDataJobLayout(ByRef JobCells As JobCellsData)

        'Get the JobCell's layout
        JobCells.JobNo = JobDetailCells.JobNo.Address
        JobCells.Project = JobDetailCells.Project.Address
        JobCells.TestDate = JobDetailCells.TestDate.Address
        JobCells.Subject = JobDetailCells.Subject.Address
        JobCells.Stage = JobDetailCells.Stage.Address
        JobCells.ReportNo = JobDetailCells.ReportNo.Address
        JobCells.Section = JobDetailCells.Section.Address
        JobCells.Duct = JobDetailCells.Duct.Address
        JobCells.ChannLink = JobDetailCells.ChannLink.Address
        JobCells.CircuitID = JobDetailCells.CircuitID.Address
        JobCells.Cable = JobDetailCells.Cable.Address
        JobCells.DrawingNo = JobDetailCells.DrawingNo.Address
        JobCells.Route = JobDetailCells.Route.Address
        JobCells.Sheath = JobDetailCells.Sheath.Address
        JobCells.Other = JobDetailCells.Other.Address
        JobCells.AddressA = JobDetailCells.AddressA.Address
        JobCells.AddressB = JobDetailCells.AddressB.Address
        JobCells.TerminalA.TerminalName = JobDetailCells.TerminalA.TerminalName.Address
        JobCells.TerminalA.SheathID = JobDetailCells.TerminalA.SheathID.Address
        JobCells.TerminalA.SourceType = JobDetailCells.TerminalA.SourceType.Address
        JobCells.TerminalA.SourceSN = JobDetailCells.TerminalA.SourceSN.Address
        JobCells.TerminalA.MeterType = JobDetailCells.TerminalA.MeterType.Address
        JobCells.TerminalA.MeterSN = JobDetailCells.TerminalA.MeterSN.Address
        JobCells.TerminalA.CalYN = JobDetailCells.TerminalA.CalYN.Address
        JobCells.TerminalA.OperatorName = JobDetailCells.TerminalA.OperatorName.Address
        JobCells.TerminalB.TerminalName = JobDetailCells.TerminalB.TerminalName.Address
        JobCells.TerminalB.SheathID = JobDetailCells.TerminalB.SheathID.Address
        JobCells.TerminalB.SourceType = JobDetailCells.TerminalB.SourceType.Address
        JobCells.TerminalB.SourceSN = JobDetailCells.TerminalB.SourceSN.Address
        JobCells.TerminalB.MeterType = JobDetailCells.TerminalB.MeterType.Address
        JobCells.TerminalB.MeterSN = JobDetailCells.TerminalB.MeterSN.Address
        JobCells.TerminalB.CalYN = JobDetailCells.TerminalB.CalYN.Address
        JobCells.TerminalB.OperatorName = JobDetailCells.TerminalB.OperatorName.Address

    End Sub

    ''' <summary>
    ''' Only the row of MinMaxWavelen is returned, so callers use that one row for every statistics
    ''' column. Each column number is taken from the first column of its range.
    ''' </summary>
    Public Sub GetLiveDataStatLayout(ByRef DataRow As Integer, ByRef StatColumns As StatColumnsData)

        DataRow = MinMaxWavelen.Range.Row

        StatColumns.Wavelength = MinMaxWavelen.Range.Column
        StatColumns.MinLoss = MinLoss.Range.Column
        StatColumns.AveLoss = AveLoss.Range.Column
        StatColumns.MaxLoss = MaxLoss.Range.Column
        StatColumns.MinORL = MinORL.Range.Column
        StatColumns.AveORL = AveORL.Range.Column
        StatColumns.MaxORL = MaxORL.Range.Column

    End Sub

    ''' <summary>
    ''' The data row comes from m_DataRow and not from any range. The two colour values are
    ''' converted to Integer so that callers get plain numbers.
    ''' </summary>
    Public Sub GetLiveDataDataLayout(ByRef DataRow As Integer, ByRef DataColumns As DataColumnsData)

        DataRow = m_DataRow

        'Get the data Columns layout
        DataColumns.FibreIndex1 = FibreIndex1.Range.Column
        DataColumns.FibreIndex2 = FibreIndex2.Range.Column
        DataColumns.TestWavelength = TestWavelength.Range.Column
        DataColumns.ReferenceA = ReferenceA.Range.Column
        DataColumns.ReferenceB = ReferenceB.Range.Column
        DataColumns.PowerA = PowerA.Range.Column
        DataColumns.PowerB = PowerB.Range.Column
        DataColumns.LinkLossAtoB = LinkLossAtoB.Range.Column
        DataColumns.LinkLossBtoA = LinkLossBtoA.Range.Column
        DataColumns.LinkLossAverage = LinkLossAverage.Range.Column
        DataColumns.ILMargin = ILMargin.Range.Column
        DataColumns.ReturnLossA = ReturnLossA.Range.Column
        DataColumns.ReturnLossB = ReturnLossB.Range.Column
        DataColumns.ORLMargin = ORLMargin.Range.Column
        DataColumns.PassFailTest = PassFailTest.Range.Column
        DataColumns.TestTime = TestTime.Range.Column

        DataColumns.ColorSemiAutoInput = CInt(ColorSemiAutoInput)
        DataColumns.ColorKITSOutput = CInt(ColorKITSOutput)

    End Sub

    ''' <summary>
    ''' N is the fibre number and i is the row within that fibre's block. Range.Item(row, 1) is
    ''' relative to the range's top-left cell, so i = 1 addresses the block's first row. For
    ''' example, i = 1, N = 2 and NumOfWavelength = 2 give row 5.
    ''' </summary>
    Public Sub CheckinTestData(ByVal iFile As Integer, ByVal N As Integer, ByVal i As Integer)

        ' The array has elements 0 to 10, and ParseTestData fills elements 0 to 9.
        Dim sItems(10) As String
        Dim sTmp As String
        Dim iData As Integer

        Try
            sTmp = LineInput(iFile)
            ' When the line has no comma, the parse returns False. The line is then consumed but
            ' nothing is written.
            If Not ParseTestData(sItems, sTmp) Then
                '//V176
                Exit Sub
            End If

            iData = i + N * ThisWorkbook.m_Settings.NumOfWavelength

            ' Empty fields leave the existing cell untouched. Field 4 goes to PowerB and field 6
            ' goes to PowerA, so the file's field order is not the same as the column order.
            If sItems(0) <> "" Then FibreIndex1.Range.Item(iData, 1).value = sItems(0)
            If sItems(1) <> "" Then FibreIndex2.Range.Item(iData, 1).value = sItems(1)
            If sItems(2) <> "" Then TestWavelength.Range.Item(iData, 1).value = sItems(2)
            If sItems(3) <> "" Then ReferenceA.Range.Item(iData, 1).value = sItems(3)
            If sItems(4) <> "" Then PowerB.Range.Item(iData, 1).value = sItems(4)
            If sItems(5) <> "" Then ReferenceB.Range.Item(iData, 1).value = sItems(5)
            If sItems(6) <> "" Then PowerA.Range.Item(iData, 1).value = sItems(6)
            If sItems(7) <> "" Then ReturnLossA.Range.Item(iData, 1).value = sItems(7)
            If sItems(8) <> "" Then ReturnLossB.Range.Item(iData, 1).value = sItems(8)

            If sItems(9) <> "" Then TestTime.Range.Item(iData, 1).value = sItems(9)
        Catch ex As Exception
            GerrorMessenger(ModNum, 54, ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Splits a line into fields 0 to 9. If the whole line is wrapped in double quotes, the quotes
    ''' are removed first. If the line has no comma, the function exits before any assignment, so it
    ''' returns False. A leading comma gives an empty first field. For example,
    ''' "a,b,c,d,e,f,g,h,i,j" yields sItems(0) = "a" through sItems(9) = "j", with surrounding
    ''' spaces trimmed from each field.
    ''' </summary>
    Private Function ParseTestData(ByRef sItems() As String, ByVal sStr As String) As Boolean

        Dim iStrPos1, iStrPos2 As Integer
        Dim iStrItem As Integer
        Dim bReturnLoss As Boolean = False

        'V297
        If Left(sStr, 1) = Chr(34) And Right(sStr, 1) = Chr(34) Then
            'Trim the speech marks
            sStr = Mid(sStr, 2, Len(sStr) - 2)
        End If
        'V297

        iStrPos2 = InStr(sStr, ",")
        If iStrPos2 > 1 Then
            sItems(0) = Trim(Left(sStr, iStrPos2 - 1))
        ElseIf iStrPos2 = 1 Then
            sItems(0) = ""
        Else
            Exit Function
        End If

        ' Fields 1 to 8 each lie between a pair of consecutive commas. A field is cleared when
        ' InStr finds no comma after the previous position.
        For iStrItem = 1 To 8
            iStrPos1 = iStrPos2
            iStrPos2 = InStr(iStrPos1 + 1, sStr, ",")
            If iStrPos2 > iStrPos1 Then
                ' Left cuts the string just before the next comma. Right then keeps the iStrPos2 -
                ' iStrPos1 - 1 characters after the previous comma; for "a,b,c" with commas at 2
                ' and 4, this yields "b".
                sItems(iStrItem) = Trim(Right(Left(sStr, iStrPos2 - 1), iStrPos2 - iStrPos1 - 1))
            Else
                sItems(iStrItem) = ""
            End If
        Next iStrItem

        'Last item
        iStrPos1 = iStrPos2
        ' The last field is everything after the ninth comma up to the end of the line. It is
        ' empty when the line ends with that comma.
        iStrPos2 = Len(sStr)
        If iStrPos2 > iStrPos1 Then
            sItems(9) = Trim(Right(sStr, iStrPos2 - iStrPos1))
        Else
            sItems(9) = ""
        End If
        ' Any line that gets past the first-comma check returns True.
        bReturnLoss = True
        ParseTestData = bReturnLoss
    End Function


    ''' <summary>
    ''' MergeDataSelection 0 fills both ends, 1 fills only A and 2 fills only B. MergeORLSelection 1
    ''' fills only return loss A, 2 only B and 3 both; any other value merges no return loss.
    ''' MergeMappingDirect False swaps the file's A and B fields.
    ''' </summary>
    Public Sub MergeTestData(ByVal iFile As Integer, ByVal N As Integer, ByVal i As Integer, ByVal MergeMappingDirect As Boolean, _
                             ByVal MergeParameters As Boolean, ByVal MergeDataSelection As Integer, ByVal MergeORLSelection As Integer, _
                             ByVal MergeOverwrite As Boolean)

        Dim sItems(10) As String
        Dim sTmp As String
        Dim iData As Integer

        Try
            sTmp = LineInput(iFile)
            ' The line is read before this check, so a skipped entry still consumes its line and
            ' the file stays aligned with the following entries.
            If i < 0 Then Exit Sub
            If Not ParseTestData(sItems, sTmp) Then
                Exit Sub
            End If

            ' Unlike CheckinTestData, this adds 1, so i is zero-based here. For example, i = 0, N
            ' = 2 and NumOfWavelength = 2 give row 5.
            iData = i + N * ThisWorkbook.m_Settings.NumOfWavelength + 1

            ' When MergeParameters is set, fibre IDs and the wavelength are written even if the
            ' fields are empty. This differs from CheckinTestData, which skips empty fields.
            If MergeParameters Then
                FibreIndex1.Range.Item(iData, 1) = sItems(0)
                FibreIndex2.Range.Item(iData, 1) = sItems(1)
                TestWavelength.Range.Item(iData, 1).value = sItems(2)
            End If

            If MergeDataSelection = 0 Or MergeDataSelection = 1 Then   '#V167
                If MergeMappingDirect Then
                    ' With direct mapping, end A takes reference field 3 and power field 6, and
                    ' end B takes fields 5 and 4. Without it the pairs are exchanged.
                    FillOrOverwriteValueStr(ReferenceA.Range.Item(iData, 1), sItems(3), MergeOverwrite)
                    FillOrOverwriteValueStr(PowerA.Range.Item(iData, 1), sItems(6), MergeOverwrite)
                Else
                    FillOrOverwriteValueStr(ReferenceA.Range.Item(iData, 1), sItems(5), MergeOverwrite)
                    FillOrOverwriteValueStr(PowerA.Range.Item(iData, 1), sItems(4), MergeOverwrite)
                End If
            End If
            If MergeDataSelection = 0 Or MergeDataSelection = 2 Then   '#V167
                If MergeMappingDirect Then
                    FillOrOverwriteValueStr(ReferenceB.Range.Item(iData, 1), sItems(5), MergeOverwrite)
                    FillOrOverwriteValueStr(PowerB.Range.Item(iData, 1), sItems(4), MergeOverwrite)
                Else
                    FillOrOverwriteValueStr(ReferenceB.Range.Item(iData, 1), sItems(3), MergeOverwrite)
                    FillOrOverwriteValueStr(PowerB.Range.Item(iData, 1), sItems(6), MergeOverwrite)
                End If
            End If

            '#V297 - Added code to check if MergeORLSelection is either 1 or 3
            If MergeORLSelection = 1 Or MergeORLSelection = 3 Then
                If MergeMappingDirect Then
                    ' With direct mapping, return loss A takes field 7 and return loss B takes
                    ' field 8. Without it the two are exchanged.
                    FillOrOverwriteValueStr(ReturnLossA.Range.Item(iData, 1), sItems(7), MergeOverwrite)
                Else
                    FillOrOverwriteValueStr(ReturnLossA.Range.Item(iData, 1), sItems(8), MergeOverwrite)
                End If
            End If
            If MergeORLSelection = 2 Or MergeORLSelection = 3 Then
                'End of modification
                If MergeMappingDirect Then
                    FillOrOverwriteValueStr(ReturnLossB.Range.Item(iData, 1), sItems(8), MergeOverwrite)
                Else
                    FillOrOverwriteValueStr(ReturnLossB.Range.Item(iData, 1), sItems(7), MergeOverwrite)
                End If
            End If   '#V297
            ' The test time is merged regardless of the data and return loss selections, and it
            ' still follows the overwrite flag.
            FillOrOverwriteValueStr(TestTime.Range.Item(iData, 1), sItems(9), MergeOverwrite)
        Catch ex As Exception
            GerrorMessenger(ModNum, 55, ex.Message)
        End Try
    End Sub

#End Region


End Class

End Namespace
