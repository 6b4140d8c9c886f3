' Copies parsed CSV test rows from CsvDataRow into the Live Data worksheet columns, where each
' fibre owns a block of NumOfWavelength rows. TestDataToLoad is called first. It checks that some
' CSV wavelength is both selected for download and listed for the target fibre. It binds the
' shared column aliases Power1/Power2, Reference1/Reference2 and ReturnLoss1/ReturnLoss2 to the A
' or B side, and reports whether target cells already hold data. FillCsvData then adds worksheet
' rows when the import runs past the cable's fibre count and calls FillCsvDataRows once per fibre.
' FillCsvDataRows writes through the aliases that TestDataToLoad assigned, so TestDataToLoad has
' to run first in the same load.
Imports System.Runtime.InteropServices.Marshal

Imports Microsoft.Office.Interop

Imports LanreLix.General
Imports LanreLix.GenEnum
Imports WelsaNix
Imports WelsaNix.General
Imports WelsaNix.GlobalModule

Namespace TaltaDor
Partial Public Class LiveDatacells

#Region "Combined Worksheets Columns"
#End Region

#Region "Individual Worksheets Columns"
#End Region

#Region "Ref(1) Power(1) Wavelength/Wavelength Pair Worksheets Columns"
#End Region

#Region "Wavelength A,B Worksheets Columns"
#End Region

#Region "Data Download and CSV Fill Code"
    ''' <summary>
    ''' Returns -1 if either Try block throws, 2 when no CSV wavelength qualifies for download, 1
    ''' when a selected target cell already holds data, and 0 when loading can proceed (empty
    ''' targets or FieldOverwrite set).
    ''' </summary>
    Function TestDataToLoad(ByVal CsvStartIndex As Integer, _
                            ByVal FibreCount As Integer, _
                            ByVal FibreStartIndex As Integer, _
                            ByVal LoadDataSelection As Integer, _
                            ByVal LoadORLSelection As Integer, _
                            ByVal LoadMappingSwap As Boolean, _
                            ByRef dlSelection As DownloadSettings, _
                            ByVal FieldOverwrite As Boolean) As Integer

#Region "Declares"
        Dim FibCountWorksheetCount As Integer
        Dim WavelengthMatch As Boolean
        Dim ConfirmWork As Boolean
        Dim CsvCount As Integer
        Dim wlCount As Integer
        Dim FibreRowNum As Integer
        Dim WlRowNum As Integer
        Dim CsvWavelength As Integer
#End Region
        ' No later statement changes this value before an exception can occur, so -1 stays as the
        ' result when GerrorMessenger reports a failure in either block.
        TestDataToLoad = -1
        Try

            ' This is the 1-based row of the first wavelength in the start fibre's block, e.g.
            ' FibreStartIndex 3 with 2 wavelengths gives (3-1)*2+1 = 5, so fibre 3 uses rows 5 and
            ' 6.
            FibCountWorksheetCount = (FibreStartIndex - 1) * ThisWorkbook.m_Settings.NumOfWavelength + 1

            ConfirmWork = False
            'Check if any data to be downloaded
            For CsvCount = CsvStartIndex To CsvStartIndex + FibreCount - 1
                ' Each CSV row carries four wavelength slots, independent of how many wavelengths
                ' the workbook is configured for.
                For wlCount = 0 To 3
                    CsvWavelength = CsvDataRow(CsvCount).Wl(wlCount).Wav 'Check if this wavelength selected for download
                    WavelengthMatch = False
                    For WlRowNum = 0 To ThisWorkbook.m_Settings.NumOfWavelength - 1
                        ' A 5 nm tolerance absorbs small differences, e.g. 1312 against 1310
                        ' differs by 2 and matches. The first matching settings row decides: if
                        ' its download flag is off, the search stops with WavelengthMatch still
                        ' False.
                        If System.Math.Abs(dlSelection.Wavelength(WlRowNum) - CsvWavelength) < 5 Then
                            If dlSelection.Download(WlRowNum) = False Then Exit For 'Wavelength download not selected
                            WavelengthMatch = True
                            Exit For
                        End If
                    Next
                    FibreRowNum = -1
                    ' FibCountWorksheetCount is not advanced inside this first loop, so every CSV
                    ' row is checked against the wavelength list in the FibreStartIndex block.
                    For WlRowNum = 0 To ThisWorkbook.m_Settings.NumOfWavelength - 1
                        If System.Math.Abs(CInt(TestWavelength.Range((FibCountWorksheetCount + WlRowNum), 1).Value) - CsvWavelength) < 5 Then
                            FibreRowNum = WlRowNum
                            Exit For
                        End If
                    Next
                    ' The wavelength must be selected in the download settings and also present in
                    ' the worksheet's wavelength list; one such slot in any fibre is enough to
                    ' continue.
                    If WavelengthMatch And FibreRowNum <> -1 Then
                        ConfirmWork = True
                        Exit For
                    End If
                Next
                If ConfirmWork = True Then Exit For
            Next

            ' On this early return the column aliases below are left unassigned.
            If ConfirmWork = False Then
                TestDataToLoad = 2
                Exit Function
            End If
        Catch ex As Exception
            GerrorMessenger(ModNum, 84, ex.Message)
            Exit Function
        End Try

        Try

            'Check if data exists in any of the selected fields
            Select Case t_CsvType
                Case CsvType.cSummary, CsvType.cRem3
                    'Assign Data Fields to Power1 & Reference1 based on test setup configuration
                    If (LoadDataSelection = 1 And LoadMappingSwap = 0) Or (LoadDataSelection <> 1 And LoadMappingSwap <> 0) Then
                        Power1 = PowerB
                        ' RefLocation 2 pairs the reference column from the same side as the power
                        ' column; any other value takes the opposite side.
                        If ThisWorkbook.m_Settings.RefLocation = 2 Then
                            Reference1 = ReferenceB
                        Else
                            Reference1 = ReferenceA
                        End If
                    Else
                        Power1 = PowerA
                        If ThisWorkbook.m_Settings.RefLocation = 2 Then
                            Reference1 = ReferenceA
                        Else
                            Reference1 = ReferenceB
                        End If
                    End If
                Case CsvType.cIndividual, CsvType.cRem4
                    ' Swapping exchanges A and B for all three pairs at once, so Power1,
                    ' Reference1 and ReturnLoss1 are always chosen as a consistent set.
                    If LoadMappingSwap <> 0 Then
                        Power1 = PowerB
                        Power2 = PowerA
                        If ThisWorkbook.m_Settings.RefLocation = 2 Then
                            Reference1 = ReferenceB
                            Reference2 = ReferenceA
                        Else
                            Reference1 = ReferenceA
                            Reference2 = ReferenceB
                        End If
                        ReturnLoss1 = ReturnLossB
                        ReturnLoss2 = ReturnLossA
                    Else
                        Power1 = PowerA
                        Power2 = PowerB
                        If ThisWorkbook.m_Settings.RefLocation = 2 Then
                            Reference1 = ReferenceA
                            Reference2 = ReferenceB
                        Else
                            Reference1 = ReferenceB
                            Reference2 = ReferenceA
                        End If
                        ReturnLoss1 = ReturnLossA
                        ReturnLoss2 = ReturnLossB
                    End If
            End Select

            ' Overwriting skips the existing-data scan, but only after the aliases above are set,
            ' because FillCsvDataRows depends on them.
            If FieldOverwrite Then
                TestDataToLoad = 0
                Exit Function
            End If

            ConfirmWork = False
            For CsvCount = CsvStartIndex To CsvStartIndex + FibreCount - 1
                For wlCount = 0 To 3
                    ' Sheetload gives the slot's row offset within a fibre block; a negative value
                    ' means the slot is not written to the sheet.
                    If dlSelection.Sheetload(wlCount) >= 0 Then
                        FibreRowNum = FibCountWorksheetCount + dlSelection.Sheetload(wlCount)

                        ' Check if data exists for selected row
                        ' 1. Checking for Reference and Power(A) for Summary and Remote-3 files
                        Select Case t_CsvType
                            Case CsvType.cSummary, CsvType.cRem3
                                ' Summary and Remote-3 files fill only one power/reference pair,
                                ' so only Reference1 and Power1 are checked.
                                If AskDataExists(Reference1.Range(FibreRowNum, 1).Value) Or AskDataExists(Power1.Range(FibreRowNum, 1).Value) Then
                                    ConfirmWork = True
                                    TestDataToLoad = 1
                                    Exit Function
                                End If
                            Case CsvType.cIndividual, CsvType.cRem4
                                ' 2. Checking for Reference and Power(A) or Power(B) if selected,
                                If LoadDataSelection = 0 Or LoadDataSelection = 1 Then
                                    If AskDataExists(Reference2.Range(FibreRowNum, 1).Value) Or AskDataExists(Power2.Range(FibreRowNum, 1).Value) Then ' Wl(1) Ref(2), Power(2)
                                        ConfirmWork = True
                                        TestDataToLoad = 1
                                        Exit Function
                                    End If
                                End If
                                If LoadDataSelection = 0 Or LoadDataSelection = 2 Then
                                    If AskDataExists(Reference1.Range(FibreRowNum, 1).Value) Or AskDataExists(Power1.Range(FibreRowNum, 1).Value) Then ' Wl(1) Ref(1), Power(1)
                                        ConfirmWork = True
                                        TestDataToLoad = 1
                                        Exit Function
                                    End If
                                End If
                                ' 3. Checking for ORL(A) or ORL(B) if selected
                                If LoadORLSelection = 3 Or LoadORLSelection = 1 Then
                                    If AskDataExists(ReturnLoss1.Range(FibreRowNum, 1).Value) Then ' Wl(1) ORL(1)
                                        ConfirmWork = True
                                        TestDataToLoad = 1
                                        Exit Function
                                    End If
                                End If
                                If (LoadORLSelection = 3) Or (LoadORLSelection = 2) Then
                                    If AskDataExists(ReturnLoss2.Range(FibreRowNum, 1).Value) Then ' Wl(1) ORL(2)
                                        ConfirmWork = True
                                        TestDataToLoad = 1
                                        Exit Function
                                    End If
                                End If
                        End Select
                    End If
                Next
                ' Moves to the next fibre's block, e.g. from row 5 to row 7 when two wavelengths
                ' are configured.
                FibCountWorksheetCount = FibCountWorksheetCount + ThisWorkbook.m_Settings.NumOfWavelength
            Next
            ' Reached only when every checked target cell was empty.
            TestDataToLoad = 0
        Catch ex As Exception
            GerrorMessenger(ModNum, 85, ex.Message)
        End Try
    End Function

    ' Method to fill the CSV data into Live Data Worksheets
    Public Function FillCsvData(ByVal CsvStartIndex As Integer, _
                                ByVal FibreCount As Integer, _
                                ByVal FibreStartIndex As Integer, _
                                ByVal LoadDataSelection As Integer, _
                                ByVal LoadORLSelection As Integer, _
                                ByVal LoadMappingSwap As Boolean, _
                                ByVal sRemote As String, _
                                ByVal dlSelection As DownloadSettings, _
                                ByVal FieldOverwrite As Boolean) As Boolean

        ' Passed as bFirstError, so only the first failing fibre produces a message; once the user
        ' chooses to continue, later failures are skipped silently.
        Dim bContinue As Boolean = True
        Dim MiscMessage As String
        Dim FibCounter As Integer
        Dim FibCountSearch As Integer

        Dim pgbFillCsvProgress As frmProgress = Nothing
        FillCsvData = False

        Try

            Dim iScheduleRefresh As Integer
            Dim iWorkingFibreCount As Integer

            ' Update progress bar
            iScheduleRefresh = FibreCount \ 10 + 1
            pgbFillCsvProgress = New frmProgress
            pgbFillCsvProgress.Maximum = 13
            pgbFillCsvProgress.Show()
            System.Windows.Forms.Application.DoEvents()

            ' Insert new rows if required
            FibCounter = FibreStartIndex + FibreCount - 1
            ' The cable's recorded fibre count decides whether the incoming range needs extra
            ' rows.
            iWorkingFibreCount = ThisWorkbook.m_CableDetails.FibreCount
            ' Rows are inserted after the last existing fibre block. For example, 12 fibres, 2
            ' wavelengths and m_DataRow 10 with fibres 11–14 incoming insert rows 34:37, which is
            ' two new blocks.
            If FibCounter > iWorkingFibreCount Then
                FibCountSearch = m_DataRow + iWorkingFibreCount * ThisWorkbook.m_Settings.NumOfWavelength
                m_LDSheet.Rows(FibCountSearch & ":" & FibCountSearch + ((FibCounter - iWorkingFibreCount) * ThisWorkbook.m_Settings.NumOfWavelength) - 1).EntireRow.Insert()
                ' The fibre count is updated before LDRebuildDataRows rebuilds the two new fibres,
                ' numbers 13 and 14 in the example.
                ThisWorkbook.m_CableDetails.FibreCount = FibCounter
                LDRebuildDataRows(iWorkingFibreCount + 1, FibCounter - iWorkingFibreCount)
            End If

            For FibCounter = 0 To FibreCount - 1
                If FibCounter Mod iScheduleRefresh = 0 Then
                    pgbFillCsvProgress.Value += 1
                    System.Windows.Forms.Application.DoEvents()
                End If
                ' The CSV index and fibre number advance together, so CSV row CsvStartIndex+i
                ' lands in fibre FibreStartIndex+i.
                MiscMessage = FillCsvDataRows(CsvStartIndex + FibCounter, FibreStartIndex + FibCounter, LoadDataSelection, LoadORLSelection, LoadMappingSwap, sRemote, dlSelection, bContinue)
                If MiscMessage <> "" Then
                    Dim MsgString As String
                    MsgString = m_LDctlToolbar.GetString("LiveDataMsg40.Text") & vbLf & MiscMessage & vbCrLf & vbCrLf & m_LDctlToolbar.GetString("LiveDataMsg6.Text")
                    ' Answering anything other than Yes stops the whole load and returns False.
                    ' Rows already written stay in the sheet.
                    If MsgBox(MsgString, MsgBoxStyle.YesNo) <> MsgBoxResult.Yes Then Exit Function
                    bContinue = False
                End If
            Next
            FillCsvData = True
        Catch ex As Exception
            GerrorMessenger(ModNum, 86, ex.Message)
        Finally
            ' The progress form is disposed on every exit path, including the early Exit Function
            ' after the user declines.
            pgbFillCsvProgress.Dispose()
        End Try
    End Function

    ' Method to fill the CSV data into Live Data Worksheets
    Private Function FillCsvDataRows(ByVal m As Integer, _
                                     ByVal k As Integer, _
                                     ByVal LoadDataSelection As Integer, _
                                     ByVal LoadORLSelection As Integer, _
                                     ByVal LoadMappingSwap As Boolean, _
                                     ByVal sRemote As String, _
                                     ByVal dl As DownloadSettings, _
                                     ByVal bFirstError As Boolean) As String
        Dim FibCounter As Integer
        Dim wlCounter As Integer
        Dim wlDay As String
        Dim ErrorString As String = ""
        FillCsvDataRows = ""
        ' m indexes CsvDataRow and k is the target fibre number; this gives the first row of that
        ' fibre's block, the same formula TestDataToLoad uses.
        FibCounter = (k - 1) * ThisWorkbook.m_Settings.NumOfWavelength + 1

        Try
            ' Check for SN Match if secure data
            If ((t_CsvType = CsvType.cSummary) Or (t_CsvType = CsvType.cRem3) Or (t_CsvType = CsvType.cRem4)) Then
                ' With secure data enabled, a Summary, Remote-3 or Remote-4 row whose remote
                ' serial number differs from sRemote is skipped entirely. The message is returned
                ' only while bFirstError is still True.
                If CsvDataRow(m).RemSN <> sRemote And ThisWorkbook.m_SecureData.bSecureData Then
                    If bFirstError Then FillCsvDataRows = "Data has different Remote S/N " & CsvDataRow(m).RemSN
                    Exit Function
                End If
            End If

            Select Case t_CsvType
                Case CsvType.cSummary, CsvType.cRem3
                    ' ErrorString is updated before each stage, so a caught exception reports
                    ' which group of columns failed.
                    ErrorString = "Error in updating Data Identification columns"
                    ' This test uses LoadDataSelection 2, where TestDataToLoad uses 1. Selection 2
                    ' without swap, or any other selection with swap, writes the A-side memory and
                    ' ID values into the A columns; otherwise they go to B.
                    If (LoadDataSelection = 2 And LoadMappingSwap = 0) Or (LoadDataSelection <> 2 And LoadMappingSwap <> 0) Then
                        UpdateTextCell(MemLocationA.Range(FibCounter, 1), CsvDataRow(m).MemA)
                        UpdateTextCell(ID_TagA.Range(FibCounter, 1), CsvDataRow(m).ID_TagA)
                    Else
                        UpdateTextCell(MemLocationB.Range(FibCounter, 1), CsvDataRow(m).MemA)
                        UpdateTextCell(ID_TagB.Range(FibCounter, 1), CsvDataRow(m).ID_TagA)
                    End If
                Case CsvType.cIndividual, CsvType.cRem4
                    ErrorString = "Error in updating Fiber Details columns"
                    ' Fibre length, splices and connectors are written only into blank cells and
                    ' only when the CSV value is non-zero, so values already entered are kept.
                    If Not AskTextExists(FibreLength.Range(FibCounter, 1).Value) Then      ' Write Fibre Length if Cell blank
                        If CsvDataRow(m).Length <> 0 Then FibreLength.Range(FibCounter, 1).Value = CsvDataRow(m).Length
                    End If
                    If Not AskTextExists(NumberSplices.Range(FibCounter, 1).Value) Then      ' Write Number of Splices if Cell blank
                        If CsvDataRow(m).NumSplices <> 0 Then
                            NumberSplices.Range(FibCounter, 1).Value = CsvDataRow(m).NumSplices
                        End If
                    End If
                    If Not AskTextExists(NumberConnectors.Range(FibCounter, 1).Value) Then      ' Write Number of Connectors if Cell blank
                        If CsvDataRow(m).NumConnectors <> 0 Then NumberConnectors.Range(FibCounter, 1).Value = CsvDataRow(m).NumConnectors
                    End If
                    ErrorString = "Error in updating Data Identification columns"
                    ' The CSV A-side identifiers go to the A columns, or to B when swapped, for
                    ' selection 0 or 2. The B-side identifiers follow the mirrored rule for
                    ' selection 0 or 1.
                    If LoadDataSelection = 0 Or LoadDataSelection = 2 Then
                        If LoadMappingSwap <> 0 Then
                            UpdateTextCell(MemLocationB.Range(FibCounter, 1), CsvDataRow(m).MemA)
                            UpdateTextCell(ID_TagB.Range(FibCounter, 1), CsvDataRow(m).ID_TagA)
                        Else
                            UpdateTextCell(MemLocationA.Range(FibCounter, 1), CsvDataRow(m).MemA)
                            UpdateTextCell(ID_TagA.Range(FibCounter, 1), CsvDataRow(m).ID_TagA)
                        End If
                    End If
                    If LoadDataSelection = 0 Or LoadDataSelection = 1 Then
                        If LoadMappingSwap <> 0 Then
                            UpdateTextCell(MemLocationA.Range(FibCounter, 1), CsvDataRow(m).MemB)
                            UpdateTextCell(ID_TagA.Range(FibCounter, 1), CsvDataRow(m).ID_TagB)
                        Else
                            UpdateTextCell(MemLocationB.Range(FibCounter, 1), CsvDataRow(m).MemB)
                            UpdateTextCell(ID_TagB.Range(FibCounter, 1), CsvDataRow(m).ID_TagB)
                        End If
                    End If
            End Select
            ' The slot index addresses the CSV wavelength, the download settings and Sheetload
            ' together. A slot whose Sheetload is -1 is not written.
            For wlCounter = 0 To 3
                If dl.Sheetload(wlCounter) <> -1 Then
                    Dim WlRowNum As Integer
                    ' For example, fibre block start 5 with Sheetload 1 writes the slot to row 6.
                    WlRowNum = FibCounter + dl.Sheetload(wlCounter)
                    ErrorString = "Error in updating Test Data columns for wavelength " & dl.Wavelength(wlCounter)
                    Select Case t_CsvType
                        Case CsvType.cSummary, CsvType.cRem3
                            'Assign Data Fields to Power1 & Reference1
                            UpdateDataCell(Power1.Range(WlRowNum, 1), CsvDataRow(m).Wl(wlCounter).PwrA)
                            UpdateDataCell(Reference1.Range(WlRowNum, 1), CsvDataRow(m).Wl(wlCounter).RefA)
                            ' Summary and Remote-3 rows stamp the test time from slot 0 onto every
                            ' loaded slot; the time is written only when GetDateTime returns a
                            ' non-empty string.
                            wlDay = GetDateTime(CsvDataRow(m).Wl(0).Dat, CsvDataRow(m).Wl(0).Tim)
                            If wlDay <> "" Then TestTime.Range(WlRowNum, 1).Value = wlDay
                        Case CsvType.cIndividual, CsvType.cRem4
                            ' Each power is paired with the other side's reference: PwrB with RefA
                            ' into the second pair and PwrA with RefB into the first pair, gated
                            ' by the same selection codes as the existence checks.
                            If LoadDataSelection = 0 Or LoadDataSelection = 1 Then
                                UpdateDataCell(Power2.Range(WlRowNum, 1), CsvDataRow(m).Wl(wlCounter).PwrB)
                                UpdateDataCell(Reference2.Range(WlRowNum, 1), CsvDataRow(m).Wl(wlCounter).RefA)
                            End If
                            If LoadDataSelection = 0 Or LoadDataSelection = 2 Then
                                UpdateDataCell(Power1.Range(WlRowNum, 1), CsvDataRow(m).Wl(wlCounter).PwrA)
                                UpdateDataCell(Reference1.Range(WlRowNum, 1), CsvDataRow(m).Wl(wlCounter).RefB)
                            End If
                            If LoadORLSelection = 3 Or LoadORLSelection = 1 Then
                                UpdateDataCell(ReturnLoss1.Range(WlRowNum, 1), CsvDataRow(m).Wl(wlCounter).OrlA)
                            End If
                            If LoadORLSelection = 3 Or LoadORLSelection = 2 Then
                                UpdateDataCell(ReturnLoss2.Range(WlRowNum, 1), CsvDataRow(m).Wl(wlCounter).OrlB)
                            End If
                            ' Individual and Remote-4 rows take each slot's own date and time, so
                            ' wavelengths tested at different times keep separate timestamps.
                            wlDay = GetDateTime(CsvDataRow(m).Wl(wlCounter).Dat, CsvDataRow(m).Wl(wlCounter).Tim)
                            If wlDay <> "" Then TestTime.Range(WlRowNum, 1).Value = wlDay
                    End Select
                End If
            Next
        Catch ex As Exception
            ' The error is reported and its stage description returned only for the first failure.
            ' Later failures return an empty string, and FillCsvData treats that as success.
            If bFirstError Then GerrorMessenger(ModNum, 81, ex.Message) : FillCsvDataRows = ErrorString
        Finally
        End Try

    End Function

#End Region

End Class
End Namespace
