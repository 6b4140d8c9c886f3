' Loads a CSV report chosen by the user into the Live Data sheet, then refreshes the meter and
' source serial numbers shown for each terminal. SetLoadCsvReport drives the flow. It picks the
' file, checks the file's authentication when secure mode is on, and opens it. It then reads and
' validates the report, asks for load options, tests that the data fits and fills the sheet.
' Finally it hands the chosen selection and mapping to updateMeterSource. Every exit, including a
' cancelled file prompt, passes through the Finally block, which closes the file and calls
' ReleaseDataStorage to clear the CSV rows and ReportLogParas built up during the load.
Option Explicit On

Imports KIDriver
Imports System.Windows.Forms
Imports Microsoft.Office.Interop
Imports System.Drawing.Printing
Imports System.Reflection

Namespace TaltaDor
Partial Public Class LiveData

    ''' <summary>
    ''' bLoadNotMerge picks the path: False takes the merge branch, which still runs after showing a
    ''' deprecation notice. The selection locals are passed in turn to DoCsvLoad, CheckCsvParas,
    ''' TestDataToLoad and FillCsvData, so each step works on the same choices.
    ''' </summary>
    Public Sub SetLoadCsvReport(bLoadNotMerge As Boolean)
        Dim stmpString As String = ""
        Dim FibreCount As Integer
        Dim CsvStartIndex As Integer
        Dim FibreStartIndex As Integer
        Dim iFileNum As Integer
        Dim LoadORLSelection As Integer
        Dim LoadMappingSwap As Boolean
        Dim LoadDataSelection As Integer
        Dim MeterInfoChkResult As Integer
        Dim SaveFileName As String
        Dim CsvSettings As New WelsaNix.DownloadSettings  'get mapping info
        Dim ChkResult As Integer
        Dim FieldOverwrite As Boolean

        Try
            ' GetOpenFilename returns the chosen path as a String, or False when the user cancels,
            ' so the VarType test is what detects cancellation; that Exit Sub still runs the
            ' Finally block.
            Dim input = KitsApplication.GetOpenFilename("Report- (*.csv),*.csv", Missing.Value, Missing.Value, Missing.Value, Missing.Value)
            If VarType(input) <> vbString Then Exit Sub

            SaveFileName = input
            ' Authentication runs only when secure mode is enabled and the sheet data is still
            ' marked secure; a result of 1 means the file passed.
            If m_SecureData.bSecureData And m_SecureData.bDataIsSecure Then
                ChkResult = m_SecureData.FileAuthenticate(SaveFileName)
                If ChkResult <> 1 Then
                    ' On Cancel, loading stops before the report file is opened and the secure
                    ' flags are left as they were.
                    If MsgBox("The input file " + SaveFileName + " cannot pass authentification check." + vbCrLf +
                              "It you load this file, the Live Data sheet will become UNSECURE." + vbCrLf + vbCrLf +
                              "Press OK to continue, or Cancel to exit loading.", MsgBoxStyle.OkCancel) = vbCancel Then
                        FileClose(iFileNum)
                        Exit Sub
                    Else
                        ' Choosing OK downgrades the sheet: the data is marked unsecure, and a
                        ' check result of 4 also switches secure mode off entirely. The status
                        ' display and toolbar bars are then rebuilt to match.
                        m_SecureData.bDataIsSecure = False
                        If ChkResult = 4 Then
                            m_SecureData.bSecureData = False
                        End If
                        SetSecureStatus()
                        m_tbMan.RemoveSollemexBars()
                        ReloadSollemexbar()
                    End If
                End If
            End If

            Try
                ' FreeFile supplies the next unused file number; if opening fails, the user sees a
                ' message and the sub leaves through Finally.
                iFileNum = FreeFile()
                FileOpen(iFileNum, SaveFileName, OpenMode.Input, OpenAccess.Read)
            Catch ex As Exception
                MsgBox(SaveFileName + ": " + ctlToolbar.GetString("LiveDataMsg8.Text"))
                FileClose(iFileNum)
                Exit Sub
            End Try

            'read and verify the report data
            If bLoadNotMerge = True Then
                ' ReadCsvReportData returns an empty string on success and an error description
                ' otherwise; that description is shown before aborting.
                stmpString = ReadCsvReportData(iFileNum)
                If stmpString <> "" Then
                    MsgBox(SaveFileName + ": " + ctlToolbar.GetString("LiveDataMsg9.Text") + vbLf + vbLf + stmpString)
                    Exit Sub
                End If

                'Determine meter selection to load
                If DoCsvLoad(CsvStartIndex, FibreCount, FibreStartIndex, LoadDataSelection, LoadORLSelection, LoadMappingSwap, CsvSettings, FieldOverwrite) <> System.Windows.Forms.DialogResult.OK Then
                    Exit Sub
                End If

                'Check report settings
                If Not CheckCsvParas(CsvStartIndex, FibreCount, LoadDataSelection, LoadORLSelection, LoadMappingSwap, stmpString, CsvSettings) Then Exit Sub

                'Check if memory is available
                MeterInfoChkResult = m_LiveDataCells.TestDataToLoad(CsvStartIndex, FibreCount, FibreStartIndex, LoadDataSelection, LoadORLSelection, LoadMappingSwap, CsvSettings, FieldOverwrite)

                ' TestDataToLoad returns 0 when the selected data can be loaded; 2 and 1 each show
                ' their own message, and any non-zero value stops the load.
                If MeterInfoChkResult = 2 Then
                    MsgBox(ctlToolbar.GetString("LiveDataMsg17.Text"))
                ElseIf MeterInfoChkResult = 1 Then
                    MsgBox(ctlToolbar.GetString("LiveDataMsg37.Text"))
                End If
                If MeterInfoChkResult <> 0 Then
                    Exit Sub
                End If

                'load csv data to LiveData sheet
                If Not m_LiveDataCells.FillCsvData(CsvStartIndex, FibreCount, FibreStartIndex, LoadDataSelection, LoadORLSelection, LoadMappingSwap, stmpString, CsvSettings, FieldOverwrite) Then Exit Sub
                ' stmpString is empty after the read check and then goes through CheckCsvParas and
                ' FillCsvData before arriving here as the remote source serial. Serial updates
                ' therefore happen only after a successful fill.
                updateMeterSource(LoadDataSelection, stmpString, LoadMappingSwap)
                ThisWorkbook.bFL_NS_NC_Check = True
            Else
                MsgBox("The Merge report function has been deprecated in KITS4.15", MsgBoxStyle.Information)
                ' The merge path reads the file and merges it by the report's meter serial. It
                ' also recalculates loss limits and cell colours, folding an error from that step
                ' into stmpString instead of throwing.
                stmpString = ReadCsvReportData(iFileNum)
                If stmpString <> "" Then
                    MsgBox(SaveFileName + ": " + ctlToolbar.GetString("LiveDataMsg9.Text") + vbLf + vbLf + stmpString)
                    Exit Sub
                End If

                If bLoadNotMerge = True Then
                    UpdateReportParameters(True, True, True)
                    stmpString = m_LiveDataCells.LoadCsvReportData(ReportLogParas.MeterSN)
                Else
                    stmpString = MergeCsvReportData(ReportLogParas.MeterSN)
                End If
                If stmpString <> "" Then
                    MsgBox(SaveFileName + ": " + ctlToolbar.GetString("LiveDataMsg12.Text") + vbLf + vbLf + stmpString)
                    Exit Sub
                End If
                'recalculate min and max loss values
                Try
                    m_LiveDataCells.RecalcMinMaxLoss()

                    'update tested cell color
                    m_LiveDataCells.UpdateTestedCellColor()
                Catch ex As Exception
                    stmpString = stmpString + "Error in RecalcMinMaxLoss and UpdateTestedCellColor"
                End Try

            End If

            'recalculate min and max loss values
            m_LiveDataCells.RecalcMinMaxLoss()

            'update tested cell color
            m_LiveDataCells.UpdateTestedCellColor()


        Catch ex As Exception
            ' Unexpected exceptions are reported through the shared error messenger with this
            ' module's number and code 45 rather than passed to the caller.
            WelsaNix.General.GerrorMessenger(ModNum, 45, ex.Message)
        Finally
            ' Runs on every exit from the Try, including the early Exit Sub paths, so the file
            ' number and the temporary CSV storage are released each time.
            FileClose(iFileNum)
            CsvSettings = Nothing
            ReleaseDataStorage()
        End Try

    End Sub

    ''' <summary>
    ''' Copies meter and source serials from the loaded report into four sheet slots and the
    ''' matching terminal settings. Every branch keeps the same pairing: slot 1 with the meter-side
    ''' MeterSN, 2 with the sensor-side MeterSN, 3 with the meter-side SourceSN and 4 with the
    ''' sensor-side SourceSN. Empty serials are skipped, so existing values stay.
    ''' </summary>
    Public Sub updateMeterSource(LoadDataSelection As Integer, sRemote As String, LoadMappingSwap As Boolean)
        Dim MeterSettingData As WelsaNix.TerminalSettingData
        Dim SensorSettingData As WelsaNix.TerminalSettingData

        Dim UseDet1 As Boolean
        Try

            'update meter and sensor settings
            'If it is to swap Detectors while loading a new csv mapping file. 
            'all code within this if-else block is to swap terminalA and B values 
            If (LoadMappingSwap = True) Then
                ' With LoadMappingSwap set, the meter side becomes TerminalB and the sensor side
                ' TerminalA, so each settings write below lands on the swapped terminal; the same
                ' flag goes to UpdateSNonSheet for the sheet.
                MeterSettingData = m_Settings.TerminalB
                SensorSettingData = m_Settings.TerminalA
            Else
                MeterSettingData = m_Settings.TerminalA
                SensorSettingData = m_Settings.TerminalB
            End If

            ' UseDet1 decides which side a source serial is written to; RefLocation 2 is the only
            ' value that sets it.
            If m_Settings.RefLocation = 2 Then
                UseDet1 = True
            Else
                UseDet1 = False
            End If

            'update meter and sensor SN #
            Select Case t_CsvType
                ' Day-to-month reports carry a separate serial per terminal in JobDetail.
                ' TerminalA's MeterSN feeds the meter side for selection 0 or 2, and TerminalB's
                ' feeds the sensor side for selection 0 or 1.
                Case WelsaNix.CsvType.Day_to_month
                    If ReportLogParas.JobDetail.TerminalA.MeterSN <> "" And (LoadDataSelection = 0 Or LoadDataSelection = 2) Then
                        m_LiveDataCells.UpdateSNonSheet(1, ReportLogParas.JobDetail.TerminalA.MeterSN, LoadMappingSwap)
                        MeterSettingData.MeterSN = ReportLogParas.JobDetail.TerminalA.MeterSN
                    End If
                    If ReportLogParas.JobDetail.TerminalB.MeterSN <> "" And (LoadDataSelection = 0 Or LoadDataSelection = 1) Then
                        m_LiveDataCells.UpdateSNonSheet(2, ReportLogParas.JobDetail.TerminalB.MeterSN, LoadMappingSwap)
                        SensorSettingData.MeterSN = ReportLogParas.JobDetail.TerminalB.MeterSN
                    End If


                    ' For selection 1, UseDet1 writes TerminalB's source to slot 4, otherwise
                    ' TerminalA's source to slot 3; the block for selection 2 mirrors this. With
                    ' selection 0 both blocks run, so slot 3 gets TerminalA's source and slot 4
                    ' gets TerminalB's either way, and UseDet1 matters only for a single-side
                    ' load.
                    If LoadDataSelection = 0 Or LoadDataSelection = 1 Then
                        If UseDet1 = True Then
                            If ReportLogParas.JobDetail.TerminalB.SourceSN <> "" Then
                                m_LiveDataCells.UpdateSNonSheet(4, ReportLogParas.JobDetail.TerminalB.SourceSN, LoadMappingSwap)
                                SensorSettingData.SourceSN = ReportLogParas.JobDetail.TerminalB.SourceSN
                            End If
                        Else
                            If ReportLogParas.JobDetail.TerminalA.SourceSN <> "" Then
                                m_LiveDataCells.UpdateSNonSheet(3, ReportLogParas.JobDetail.TerminalA.SourceSN, LoadMappingSwap)
                                MeterSettingData.SourceSN = ReportLogParas.JobDetail.TerminalA.SourceSN
                            End If
                        End If
                    End If

                    If LoadDataSelection = 0 Or LoadDataSelection = 2 Then
                        If UseDet1 = True Then
                            If ReportLogParas.JobDetail.TerminalA.SourceSN <> "" Then
                                m_LiveDataCells.UpdateSNonSheet(3, ReportLogParas.JobDetail.TerminalA.SourceSN, LoadMappingSwap)
                                MeterSettingData.SourceSN = ReportLogParas.JobDetail.TerminalA.SourceSN
                            End If
                        Else
                            If ReportLogParas.JobDetail.TerminalB.SourceSN <> "" Then
                                m_LiveDataCells.UpdateSNonSheet(4, ReportLogParas.JobDetail.TerminalB.SourceSN, LoadMappingSwap)
                                SensorSettingData.SourceSN = ReportLogParas.JobDetail.TerminalB.SourceSN
                            End If
                        End If
                    End If
                ' Detail-to-detail ignores LoadDataSelection: ConnectedMeter 1 puts the report's
                ' meter serial on the meter side, and any other value puts it on the sensor side.
                Case WelsaNix.CsvType.Detail_to_detail
                    If ReportLogParas.MeterSN <> "" Then
                        If m_Settings.ConnectedMeter = 1 Then
                            m_LiveDataCells.UpdateSNonSheet(1, ReportLogParas.MeterSN, LoadMappingSwap)
                            MeterSettingData.MeterSN = ReportLogParas.MeterSN
                        Else ' meter connected to sensor channel
                            m_LiveDataCells.UpdateSNonSheet(2, ReportLogParas.MeterSN, LoadMappingSwap)
                            SensorSettingData.MeterSN = ReportLogParas.MeterSN
                        End If
                    End If

                    ' The remote serial goes to the same side as the meter when UseDet1 is set,
                    ' and to the opposite side otherwise. For example, ConnectedMeter 1 with
                    ' RefLocation 2 writes slot 3, and ConnectedMeter 2 with RefLocation 1 also
                    ' writes slot 3.
                    If sRemote <> "" Then
                        If m_Settings.ConnectedMeter = 1 Then
                            If UseDet1 = True Then
                                m_LiveDataCells.UpdateSNonSheet(3, sRemote, LoadMappingSwap)
                                MeterSettingData.SourceSN = sRemote
                            Else
                                m_LiveDataCells.UpdateSNonSheet(4, sRemote, LoadMappingSwap)
                                SensorSettingData.SourceSN = sRemote
                            End If
                        Else
                            If UseDet1 = True Then
                                m_LiveDataCells.UpdateSNonSheet(4, sRemote, LoadMappingSwap)
                                SensorSettingData.SourceSN = sRemote
                            Else
                                m_LiveDataCells.UpdateSNonSheet(3, sRemote, LoadMappingSwap)
                                MeterSettingData.SourceSN = sRemote
                            End If
                        End If
                    End If
                ' Here selection 0 writes no serials at all. Selection 2 uses the meter side and 1
                ' the sensor side, and the remote serial follows the same UseDet1 rule as
                ' detail-to-detail.
                Case WelsaNix.CsvType.Standard_live, WelsaNix.CsvType.Day_detail
                    If ReportLogParas.MeterSN <> "" Then


                        If LoadDataSelection = 2 Then
                            m_LiveDataCells.UpdateSNonSheet(1, ReportLogParas.MeterSN, LoadMappingSwap)
                            MeterSettingData.MeterSN = ReportLogParas.MeterSN
                        ElseIf LoadDataSelection = 1 Then
                            m_LiveDataCells.UpdateSNonSheet(2, ReportLogParas.MeterSN, LoadMappingSwap)
                            SensorSettingData.MeterSN = ReportLogParas.MeterSN
                        End If
                    End If
                    If sRemote <> "" Then

                        If LoadDataSelection = 1 Then
                            If UseDet1 = True Then
                                m_LiveDataCells.UpdateSNonSheet(4, sRemote, LoadMappingSwap)
                                SensorSettingData.SourceSN = sRemote
                            Else
                                m_LiveDataCells.UpdateSNonSheet(3, sRemote, LoadMappingSwap)
                                MeterSettingData.SourceSN = sRemote
                            End If
                        End If
                        If LoadDataSelection = 2 Then
                            If UseDet1 = True Then
                                m_LiveDataCells.UpdateSNonSheet(3, sRemote, LoadMappingSwap)
                                MeterSettingData.SourceSN = sRemote
                            Else
                                m_LiveDataCells.UpdateSNonSheet(4, sRemote, LoadMappingSwap)
                                SensorSettingData.SourceSN = sRemote
                            End If
                        End If
                    End If
            End Select
        Catch ex As Exception
            ' Errors are reported with code 60 and not rethrown, so any serials already written
            ' before the failure stay in place.
            WelsaNix.General.GerrorMessenger(ModNum, 60, ex.Message)
        Finally
            MeterSettingData = Nothing
            SensorSettingData = Nothing
        End Try
    End Sub

    'release memory used
    Public Sub ReleaseDataStorage()
        ' ReDim without Preserve discards the CSV rows and leaves a one-element array; the row
        ' count is reset to match.
        ReDim CsvDataRow(0)
        iCsvDataCnt = 0
        ReDim ReportLogParas.Wavelength(0)
        ReDim ReportLogParas.PassFail.WL(0)
        ' The wavelength and pass/fail arrays are shrunk while still reachable through
        ' ReportLogParas, before ReportLogParas itself is cleared; the sheet's temporary column is
        ' released last.
        ReportLogParas = Nothing
        m_LiveDataCells.ReleaseTempDataColumn()

    End Sub

End Class
End Namespace
