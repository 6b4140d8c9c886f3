' Fills the live-data worksheet's header, diagram and cable cells from the shared ThisWorkbook
' settings, cable details and tester state, and reports where its job, statistic, pass/fail and
' data cells sit. UpdateDiagram writes the standard name, propagation delay, cable fields,
' terminal names and meter and reference labels. FillCableDetailsRange writes cable parameters and
' a converted maximum-length limit while Excel events are off. UpdateFibreID writes consecutive
' fibre IDs. The GetLiveData*Layout methods return row and column numbers or cell addresses so
' other code can write to the same cells, and ParseTestData splits one comma-separated record into
' eleven fields.
Imports System.Resources
Imports System.Runtime.Serialization.Formatters.Binary
Imports KIDrv
Imports WelsaNix
Imports Excel = Microsoft.Office.Interop.Excel

Namespace TaltaDor
Partial Public Class LiveDatacells


    'Min/Max Current statistic column layout

    'Current data column layout

    Public Sub UpdateDiagram()
        ' Both cells get defaults first, so a blank standard and "--" delay stay when no case
        ' applies, the standard index is negative or the delay is not positive; errors in this
        ' first block are swallowed so the cable fields below are still written.
        m_LDSheet.Range(conStandard).Value = ""
        m_LDSheet.Range(conPropDelay).Value = "--"
        Try
            Select Case ThisWorkbook.m_Settings.PassFail.PassFailFormula
                Case LimitType.LimitCustomer
                    'Use client specification
                    m_LDSheet.Range(conStandard).Value = "   Customer Specification"
                    ' Exit Try jumps past End Try to the cable block, skipping the remaining
                    ' cases.
                    Exit Try
                Case LimitType.LimitSimple
                    'Use simple limit
                    m_LDSheet.Range(conStandard).Value = "   Simple Limit"
                    Exit Try
                Case LimitType.LimitStandard
                    'Standard test
                    If ThisWorkbook.m_Settings.PassFail.iStandardIndex >= 0 Then
                        'Get standard name
                        Dim syscs As LTStandards = ThisWorkbook.m_uimanager.GetStandard(ThisWorkbook.m_Settings.PassFail.iStandardIndex)
                        m_LDSheet.Range(conStandard).Value = "   " & syscs.StandardName
                        'Propagation delay
                        If ThisWorkbook.m_CableDetails.PropagationDelay > 0 Then
                            ' The "#.#" format rounds to one decimal and drops a leading zero,
                            ' e.g. 4.93 shows as 4.9 and 0.5 as .5.
                            m_LDSheet.Range(conPropDelay).Value = Format(ThisWorkbook.m_CableDetails.PropagationDelay, "#.#")
                        End If
                    End If
            End Select
        Catch ex As Exception
        End Try
    

        ' Unlike the block above, failures here are reported through GerrorMessenger.
        Try
            m_LDSheet.Range(conFibreCount).Value = ThisWorkbook.m_CableDetails.FibreCount
            m_LDSheet.Range(conFibreType).Value = ThisWorkbook.m_CableDetails.FibreType

            m_LDSheet.Range(conConnectorTypeA).Value = ThisWorkbook.m_CableDetails.ConnectorTypeA
            m_LDSheet.Range(conConnectorTypeB).Value = ThisWorkbook.m_CableDetails.ConnectorTypeB

            m_LDSheet.Range(conCableLength).Value = ThisWorkbook.m_CableDetails.FibreCableLength

            With ThisWorkbook.m_Settings
                'User can choose how to display link ID 
                'It will use either meter ID tag or user customised name
                m_LDSheet.Range(conTerminalNameA).Value = Strings.Left(.TerminalA.TerminalName, .NumCharDisplay)
                m_LDSheet.Range(conTerminalNameB).Value = Strings.Left(.TerminalB.TerminalName, .NumCharDisplay)
            End With

            ' Both terminal cells are reset to the unlinked colour first, so the meter colours
            ' below only show while LinkState is true.
            m_LDSheet.Range(conTerminalNameA).Interior.ColorIndex = conMeterUnlinkColor
            m_LDSheet.Range(conTerminalNameB).Interior.ColorIndex = conMeterUnlinkColor

            'Only update meterID with color if link
            If ThisWorkbook.m_tester.netMeter.LinkState Then
                m_LDSheet.Range(conTerminalNameA).Interior.ColorIndex = ColorAMeter
                m_LDSheet.Range(conTerminalNameB).Interior.ColorIndex = ColorBMeter
            End If

            'Meter link
            m_LDSheet.Range(conMeterLink).Value = m_LDctlToolbar.GetString("MeterLinkNone.Text")
            m_LDSheet.Range(conMeterAtA).Value = ""
            m_LDSheet.Range(conMeterAtB).Value = ""
            m_LDSheet.Range(conReferenceEndA).Value = ""
            m_LDSheet.Range(conReferenceEndB).Value = ""

            ' Only the last decimal digit of TestDirections is used, e.g. 13 gives 3 and is then
            ' shown as 2-way, while 21 gives 1 and shows A to B; digits 4 to 9 fall to the "none"
            ' text.
            Dim tDirection As Integer = ThisWorkbook.m_Settings.TestDirections Mod 10
            If tDirection = 3 Then tDirection = 0 'This is the dualwl 1-way case ... same as 2-way for display purpose

            Select Case tDirection
                Case 0  '2 way
                    m_LDSheet.Range(conMeterLink).Value = m_LDctlToolbar.GetString("MeterLink2Way.Text")
                Case 1 'atob
                    m_LDSheet.Range(conMeterLink).Value = m_LDctlToolbar.GetString("MeterLinkAtoB.Text")
                Case 2 'btoa
                    m_LDSheet.Range(conMeterLink).Value = m_LDctlToolbar.GetString("MeterLinkBtoA.Text")
                Case Else
                    m_LDSheet.Range(conMeterLink).Value = m_LDctlToolbar.GetString("MeterLinkNone.Text")
            End Select

            ' The reference label defaults to end A. With the meter at A it moves to B unless
            ' RefLocation is 2; with the meter at B it moves to B only when RefLocation is 2.
            Dim RefEndCell As String
            RefEndCell = conReferenceEndA
            If ThisWorkbook.m_Settings.ConnectedMeter = MeterLocation.MeterA Then
                m_LDSheet.Range(conMeterAtA).Value = m_LDctlToolbar.GetString("LiveDataMsg18.Text")
                If ThisWorkbook.m_Settings.RefLocation <> 2 Then RefEndCell = conReferenceEndB
            Else
                m_LDSheet.Range(conMeterAtB).Value = m_LDctlToolbar.GetString("LiveDataMsg18.Text")
                If ThisWorkbook.m_Settings.RefLocation = 2 Then RefEndCell = conReferenceEndB
            End If
            ' The label reads the ReferenceEnd cell, which FillCableDetailsRange fills, so that
            ' method must have run for the label to be current.
            m_LDSheet.Range(RefEndCell).Value = ReferenceEnd.Value & " " & m_LDctlToolbar.GetString("LiveDataMsg24.Text")
            If ThisWorkbook.m_tester.netMeter.LinkState Then 'display as color 
                ' Colour index 7 is applied only while linked; otherwise the font goes back to
                ' automatic so an earlier link colour does not persist.
                m_LDSheet.Range(RefEndCell).Font.ColorIndex = 7 'Color reference end only if link exist
            Else
                m_LDSheet.Range(RefEndCell).Font.ColorIndex = Excel.Constants.xlAutomatic
            End If

        Catch ex As Exception
            WelsaNix.General.GerrorMessenger(ModNum, ModNum, ex.Message)
        End Try
    End Sub

    Public Sub UpdateFibreID()
        ' Nothing is cleared or written unless fibre IDs are consecutive, so hand-entered IDs stay
        ' untouched.
        If Not ThisWorkbook.m_CableDetails.FibreIDConsecutive Then Exit Sub
        Try
            FibreID1.Range.ClearContents()
            FibreID2.Range.ClearContents()
            FibreID1.Range.Item(1, 1).Value = ThisWorkbook.m_CableDetails.FibreIDStart1
            FibreID2.Range.Item(1, 1).Value = ThisWorkbook.m_CableDetails.FibreIDStart2
            ' Each fibre takes one row per wavelength, so IDs go on every NumOfWavelength-th row;
            ' with 2 wavelengths and 3 fibres, rows 1, 3 and 5 get the start and NumberIncrement
            ' with offsets 1 and 2, and the other rows stay blank after ClearContents. A count of
            ' 1 or less writes only the start values.
            For i As Integer = 1 To ThisWorkbook.m_CableDetails.FibreCount - 1  'Write all fibre ID values in first wavelen only
                FibreID1.Range.Item(1 + i * ThisWorkbook.m_Settings.NumOfWavelength, 1).value = WelsaNix.General.NumberIncrement(i, ThisWorkbook.m_CableDetails.FibreIDStart1)
                FibreID2.Range.Item(1 + i * ThisWorkbook.m_Settings.NumOfWavelength, 1).value = WelsaNix.General.NumberIncrement(i, ThisWorkbook.m_CableDetails.FibreIDStart2)
            Next
        Catch ex As Exception
            WelsaNix.General.GerrorMessenger(ModNum, 52, ex.Message)
        End Try
    End Sub
    Public Sub FillCableDetailsRange()
        ' Events are off so sheet change handlers do not fire for every cell written; the Finally
        ' turns them back on even when a write fails.
        KitsApplication.EnableEvents = False
        Try

            JobDetailCells.ChannLink.Value = ChanLinkText(ThisWorkbook.m_Settings.PassFail.ChanLinkTest)

            Dim sysCSStandard As LTStandards
            FibreCount.Value = ThisWorkbook.m_CableDetails.FibreCount
            FibreType.Value = ThisWorkbook.m_CableDetails.FibreType
            ConnectorTypeA.Value = ThisWorkbook.m_CableDetails.ConnectorTypeA
            ConnectorTypeB.Value = ThisWorkbook.m_CableDetails.ConnectorTypeB
            ReferenceCords.Value = ThisWorkbook.m_CableDetails.ReferenceCords
            ReferenceEnd.Value = ThisWorkbook.m_tester.ReferenceEndStr

            sysCSStandard = ThisWorkbook.m_uimanager.GetStandard(ThisWorkbook.m_Settings.PassFail.iStandardIndex)
            FibreLengthPara.Value = ThisWorkbook.m_CableDetails.FibreCableLength 'Fibre length parameter
            TotalSplicesPara.Value = ThisWorkbook.m_CableDetails.TotalSplices
            NumConnectorsPara.Value = ThisWorkbook.m_CableDetails.NumberOfConnectors
            NumDevices.Value = ThisWorkbook.m_CableDetails.NumberOfDevices
            ReferenceEnd.Value = ThisWorkbook.m_tester.ReferenceEndStr()
            TestDirection.Value = ThisWorkbook.m_tester.TestDirectionStr()
            ' Only formula value 0 fills the max-length limit; every other formula, and a
            ' non-positive MaxLength, leave it blank.
            If ThisWorkbook.m_Settings.PassFail.PassFailFormula = 0 Then
                'Populate max length to chart table
                If sysCSStandard.MaxLength <= 0 Then
                    m_LDSheet.Range(MaxLengthLimit).Value = ""
                Else
                    ' Excel's xlMetric setting picks the unit system, and the factors treat
                    ' MaxLength as metres. Metric values are stored as numbers, e.g. 2000 gives 2
                    ' in km; non-metric values are formatted strings, e.g. 2000 gives 1.24 miles
                    ' and 2005 gives 6576.4 feet.
                    If KitsApplication.International(Excel.XlApplicationInternational.xlMetric) Then
                        If ThisWorkbook.m_CableDetails.KLengthUnit Then
                            m_LDSheet.Range(MaxLengthLimit).Value = sysCSStandard.MaxLength * 0.001
                        Else
                            m_LDSheet.Range(MaxLengthLimit).Value = sysCSStandard.MaxLength
                        End If
                    Else
                        If ThisWorkbook.m_CableDetails.KLengthUnit Then
                            m_LDSheet.Range(MaxLengthLimit).Value = Format(sysCSStandard.MaxLength * 0.00062, "#.####")
                        Else
                            m_LDSheet.Range(MaxLengthLimit).Value = Format(sysCSStandard.MaxLength * 3.28, "#.##")
                        End If
                    End If
                End If
            Else
                m_LDSheet.Range(MaxLengthLimit).Value = ""
            End If
        Catch ex As Exception
            WelsaNix.General.GerrorMessenger(ModNum, 53, ex.Message)
        Finally
            KitsApplication.EnableEvents = True
        End Try
    End Sub

    Public Sub GetLiveDataPassFailLayout(ByVal Wavelen As Integer, ByRef PassFailRow As Integer, ByRef PassFailCol As Integer)
        ' Every wavelength shares the row of the first entry; only the column follows Wavelen,
        ' which must be a valid index into PassFailParas.
        PassFailRow = PassFailParas(0).Wavelength.Row
        PassFailCol = PassFailParas(Wavelen).Wavelength.Column

    End Sub

    Public Sub GetLiveDataJobLayout(ByRef JobCells As JobCellsData)
        ' Cell addresses are returned as text rather than values, so callers can locate the job
        ' cells on this sheet.
        JobCells.JobNo = JobDetailCells.JobNo.Address()
        JobCells.Project = JobDetailCells.Project.Address()
        JobCells.Operator1 = JobDetailCells.Operator1.Address()
        JobCells.Operator2 = JobDetailCells.Operator2.Address()
        JobCells.TestDate = JobDetailCells.TestDate.Address()
        JobCells.ReportNo = JobDetailCells.ReportNo.Address()
        JobCells.ChannLink = JobDetailCells.ChannLink.Address()

        ' Terminal names come from the diagram cells written by UpdateDiagram, while the other
        ' terminal fields come from the job detail cells.
        JobCells.TerminalA.TerminalName = m_LDSheet.Range(conTerminalNameA).Address()
        JobCells.TerminalA.SourceType = JobDetailCells.TerminalA1.SourceType.Address()
        JobCells.TerminalA.SourceSN = JobDetailCells.TerminalA1.SourceSN.Address()
        JobCells.TerminalA.MeterType = JobDetailCells.TerminalA1.MeterType.Address()
        JobCells.TerminalA.MeterSN = JobDetailCells.TerminalA1.MeterSN.Address()
        JobCells.TerminalA.CalYN = JobDetailCells.TerminalA1.CalYN.Address()

        JobCells.TerminalB.TerminalName = m_LDSheet.Range(conTerminalNameB).Address()
        JobCells.TerminalB.SourceType = JobDetailCells.TerminalB1.SourceType.Address()
        JobCells.TerminalB.SourceSN = JobDetailCells.TerminalB1.SourceSN.Address()
        JobCells.TerminalB.MeterType = JobDetailCells.TerminalB1.MeterType.Address()
        JobCells.TerminalB.MeterSN = JobDetailCells.TerminalB1.MeterSN.Address()
        JobCells.TerminalB.CalYN = JobDetailCells.TerminalB1.CalYN.Address()

    End Sub
    Public Sub GetLiveDataStatLayout(ByRef DataRow As Integer, ByRef StatColumns As StatColumnsData)
        ' The statistics row is taken from the wavelength range, and each statistic contributes
        ' only its column.
        DataRow = MinMaxWavelen.Range.Row()
        StatColumns.Wavelength = MinMaxWavelen.Range.Column()
        StatColumns.MinLoss = StatMinLoss.Range.Column()
        StatColumns.AveLoss = StatAveLoss.Range.Column()
        StatColumns.MaxLoss = StatMaxLoss.Range.Column()
        StatColumns.MinORL = StatMinORL.Range.Column()
        StatColumns.AveORL = StatAveORL.Range.Column()
        StatColumns.MaxORL = StatMaxORL.Range.Column()
    End Sub

    Public Sub GetLiveDataDataLayout(ByRef DataRow As Integer, ByRef DataColumns As DataColumnsData)
        ' The data row comes from the m_DataRow field rather than a range, and the two colour
        ' values are passed through with the column numbers.
        DataRow = m_DataRow
        DataColumns.FibreID1 = FibreID1.Range.Column
        DataColumns.FibreID2 = FibreID2.Range.Column
        DataColumns.FibreLength = FibreLength.Range.Column
        DataColumns.NumberSplices = NumberSplices.Range.Column
        DataColumns.NumberConnectors = NumberConnectors.Range.Column
        DataColumns.MemLocationA = MemLocationA.Range.Column
        DataColumns.MemLocationB = MemLocationB.Range.Column
        DataColumns.ID_TagA = ID_TagA.Range.Column
        DataColumns.ID_TagB = ID_TagB.Range.Column
        DataColumns.TestWavelength = TestWavelength.Range.Column
        DataColumns.FibreMaxLoss = FibreMaxLoss.Range.Column
        DataColumns.ReferenceA = ReferenceA.Range.Column
        DataColumns.PowerB = PowerB.Range.Column
        DataColumns.LinkLossAtoB = LinkLossAtoB.Range.Column
        DataColumns.ReferenceB = ReferenceB.Range.Column
        DataColumns.PowerA = PowerA.Range.Column
        DataColumns.LinkLossBtoA = LinkLossBtoA.Range.Column
        DataColumns.LinkLossAverage = LinkLossAverage.Range.Column
        DataColumns.ILMargin = ILMargin.Range.Column
        DataColumns.ReturnLossA = ReturnLossA.Range.Column
        DataColumns.ReturnLossB = ReturnLossB.Range.Column
        DataColumns.ORLMargin = ORLMargin.Range.Column
        DataColumns.PassFailTest = PassFailTest.Range.Column
        DataColumns.TestTime = TestTime.Range.Column
        DataColumns.ColorSemiAutoInput = ColorSemiAutoInput
        DataColumns.ColorKITSOutput = ColorKITSOutput
    End Sub

    ''' <summary>
    ''' Fills sItems(0) to sItems(10), so the caller's array needs at least 11 elements. Returns
    ''' False only when the record, after quote removal, holds no comma.
    ''' </summary>
    Private Function ParseTestData(ByRef sItems() As String, ByVal sStr As String) As Boolean
        Dim first_comma As Integer
        Dim second_comma As Integer
        Dim i As Integer, strLen As Integer

        ParseTestData = False

        'Strip out enclosing "", if any
        If (Left$(sStr, 1) = Chr(&H22) And Right$(sStr, 1) = Chr(&H22)) Then
            sStr = Mid$(sStr, 2, Len(sStr) - 2)
        End If

        ' The first comma ends field 0; a leading comma makes field 0 empty.
        second_comma = InStr(sStr, ",")
        If second_comma > 1 Then
            sItems(0) = Trim$(Left$(sStr, second_comma - 1))
        ElseIf second_comma = 1 Then
            sItems(0) = ""
        Else
            'there will be at least one comma, so if end of testdata already, then invalid testdata
            Exit Function
        End If
        i = 1
        ' Fields 1 to 9 are the trimmed text between consecutive commas. When commas run out, the
        ' field becomes empty and the position moves to the string end, so InStr then returns 0
        ' and every later field in the loop is also empty.
        Do
            first_comma = second_comma
            second_comma = InStr(first_comma + 1, sStr, ",")
            If second_comma > first_comma Then
                ' Left$ cuts before the closing comma and Right$ keeps the characters after the
                ' opening one, e.g. "ab,cd,e" with commas at 3 and 6 gives "cd".
                sItems(i) = Trim$(Right$(Left$(sStr, second_comma - 1), second_comma - first_comma - 1))
            Else
                sItems(i) = ""
                second_comma = Len(sStr)
            End If
            i = i + 1
        Loop While i <= 9
        first_comma = second_comma
        strLen = Len(sStr)
        If strLen > first_comma Then
            'and get related string
            sItems(10) = Trim$(Right$(sStr, (strLen - first_comma)))
        Else
            sItems(10) = ""
        End If

        ParseTestData = True

    End Function
End Class
End Namespace
