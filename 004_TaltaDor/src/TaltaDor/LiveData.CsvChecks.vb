' Compares the parameters of a loaded test log or CSV file (ReportLogParas, CsvDataRow) with the
' workbook's current settings, asks the user whether to accept the differences, and copies
' accepted values into ThisWorkbook. DoCsvLoad collects the user's load choices from a dialog.
' CheckCsvParas and CheckReportParas each build one message from the mismatches they find, drawing
' on TwowayCheckSN, CheckMixedWL and m_LiveDataCells.CheckKITSCsvParas. Each of the two returns
' True either when nothing differs or when the user answers Yes. UpdateReportParameters then
' writes the log's job, cable and pass/fail values into ThisWorkbook.m_Settings and m_CableDetails
' and refreshes the sheet through m_LiveDataCells. All of them read the shared t_CsvType,
' ReportLogParas and ThisWorkbook state rather than taking it as arguments.
Option Explicit On
Imports Microsoft.Office.Interop
Imports LanreLix.General
Imports LanreLix.Drvsys
Imports KI_General
Imports WelsaNix
Imports WelsaNix.General
Namespace TaltaDor
Partial Public Class LiveData
    ''' <summary>
    ''' Applies the log's parameters in four independent Try blocks, so a failure in one section
    ''' does not stop the later ones. Each failure appends a section name to MsgErr, and all
    ''' failures are reported together in one error (code 37) at the end. bParameters controls
    ''' whether cable and pass/fail settings are copied, and bMappingDirect controls whether the A
    ''' and B fibre start IDs keep their sides.
    ''' </summary>
    Private Sub UpdateReportParameters(bJobDetails As Boolean, bParameters As Boolean, bMappingDirect As Boolean)
        Dim MsgErr As String = ""
        Dim iTmp As Integer
        Dim i As Integer
        ' Only logs from the KiTestSystem CSV type carry these parameters; every other type
        ' returns without touching the workbook.
        If t_CsvType <> CsvType.KiTestSystem Then
            Exit Sub
        End If
        Try
            If bJobDetails Then
                ThisWorkbook.JobDetailInfo = ReportLogParas.JobDetail
                MsgBox("Currently not used")
                If bMappingDirect Then
                End If
                m_LiveDataCells.LoadJobDetails()
            End If
        Catch ex As Exception
            MsgErr = MsgErr & "Job Dertails, "
        End Try
        Try
            ' A larger fibre count in the log is always taken, but a smaller one is only taken
            ' when bParameters is set. For example, with the workbook at 12 and the log at 24, the
            ' count becomes 24 and LDFibreCntChanged gets the old value 12. With the workbook at
            ' 24, the log at 12 and bParameters False, the count stays 24.
            If ThisWorkbook.m_CableDetails.FibreCount < ReportLogParas.CableDetail.FibreCount Then
                iTmp = ThisWorkbook.m_CableDetails.FibreCount
                ThisWorkbook.m_CableDetails.FibreCount = ReportLogParas.CableDetail.FibreCount
                LDFibreCntChanged(iTmp)
            ElseIf ThisWorkbook.m_CableDetails.FibreCount > ReportLogParas.CableDetail.FibreCount Then
                If bParameters Then
                    iTmp = ThisWorkbook.m_CableDetails.FibreCount
                    ThisWorkbook.m_CableDetails.FibreCount = ReportLogParas.CableDetail.FibreCount
                    LDFibreCntChanged(iTmp)
                End If
            End If
        Catch ex As Exception
            MsgErr = MsgErr & "Fibre Count, "
        End Try
        Try
            If bParameters Then
                With ReportLogParas
                    ' The whole CableDetail is replaced here, so the fibre count set above is
                    ' written again from the same source.
                    ThisWorkbook.m_CableDetails = .CableDetail
                    ' Without direct mapping the two start IDs change sides. For example, a log
                    ' with A = 1 and B = 13 leaves the workbook with A = 13 and B = 1.
                    If Not bMappingDirect Then
                        ThisWorkbook.m_CableDetails.FibreIDStart1 = .CableDetail.FibreIDStart2
                        ThisWorkbook.m_CableDetails.FibreIDStart2 = .CableDetail.FibreIDStart1
                    End If
                    ' Read before NumOfWavelength is overwritten below, so TestWavelengthCount
                    ' holds the previous wavelength count.
                    TestWavelengthCount = ThisWorkbook.m_Settings.NumOfWavelength
                    ' Saved before PassFail is replaced on the next line, because the comparison
                    ' further down needs the earlier test type.
                    Dim OldChanLinkTest As LossTestType = ThisWorkbook.m_Settings.PassFail.ChanLinkTest
                    ' The log's PassFail block brings its own WavelengthsChanged value with it.
                    ' The checks below can only raise that flag to True; they never clear it.
                    ThisWorkbook.m_Settings.PassFail = .PassFail
                    ' Only the first .NumOfWavelength slots are compared, so workbook slots beyond
                    ' the log's count keep their old values.
                    For i = 0 To .NumOfWavelength - 1
                        If ThisWorkbook.m_Settings.Wavelength(i) <> .Wavelength(i) Then
                            ThisWorkbook.m_Settings.PassFail.WavelengthsChanged = True
                            ThisWorkbook.m_Settings.Wavelength(i) = .Wavelength(i)
                        End If
                    Next
                    If ThisWorkbook.m_Settings.NumOfWavelength <> .NumOfWavelength Then
                        ThisWorkbook.m_Settings.NumOfWavelength = .NumOfWavelength
                        ThisWorkbook.m_Settings.PassFail.WavelengthsChanged = True
                    End If

                    ' FormulaChanged is set only when the test type moves to or from LinkLoss.
                    ' Switching between two other types leaves it False.
                    ThisWorkbook.m_Settings.PassFail.FormulaChanged = False
                    If (.PassFail.ChanLinkTest <> OldChanLinkTest) _
                            AndAlso (.PassFail.ChanLinkTest = LossTestType.LinkLoss _
                            Or OldChanLinkTest = LossTestType.LinkLoss) Then
                        ThisWorkbook.m_Settings.PassFail.FormulaChanged = True
                    End If
                    ' LDNumWavelenChanged runs once, whether the wavelengths, the formula or both
                    ' changed.
                    If ThisWorkbook.m_Settings.PassFail.WavelengthsChanged Or _
                                            ThisWorkbook.m_Settings.PassFail.FormulaChanged Then
                        LDNumWavelenChanged()
                    End If
                    ThisWorkbook.m_Settings.TestDirections = .TestDirections
                    ThisWorkbook.m_Settings.NumCharDisplay = .NumCharDisplay
                End With
            End If
        Catch ex As Exception
            MsgErr = MsgErr & "Update Parameters, "

        End Try
        ' The sheet refresh runs on every call that gets past the type check, even when
        ' bParameters is False.
        Try
            m_LiveDataCells.UpdateTerminals()
            m_LiveDataCells.SettingsChanged()
            m_LiveDataCells.FillCableDetailsRange()
            m_LiveDataCells.FillPassFailMinMaxRange()
            m_LiveDataCells.UpdateDiagram()
        Catch ex As Exception
            MsgErr = MsgErr & "Update Sheet, "
        End Try
        ' MsgErr then holds the failed section names in order, for example "Fibre Count, Update
        ' Sheet, ".
        If MsgErr <> "" Then
            GerrorMessenger(ModNum, 37, MsgErr)
        End If
    End Sub
    ''' <summary>
    ''' Builds one message that lists every difference between the log and the workbook. It returns
    ''' True without asking when there are none; otherwise it shows the message and returns True
    ''' only on Yes. On an exception it reports code 38 and returns False.
    ''' </summary>
    Private Function CheckReportParas(ByVal bLoadNotMerge As Boolean) As Boolean
        Dim bReportPuaraChanged As Boolean
        CheckReportParas = False
        Try
            Dim msg As String
            Dim MsgInfoL As Integer
            msg = ctlToolbar.GetString("LiveDataMsg10.Text") + vbLf + vbLf
            ' The header length is recorded so that, at the end, an unchanged length means no
            ' difference line was added.
            MsgInfoL = Len(msg)
            bReportPuaraChanged = False
            If ThisWorkbook.m_Settings.NumOfWavelength <> ReportLogParas.NumOfWavelength Then
                bReportPuaraChanged = True
            End If
            Dim i As Integer
            ' Wavelengths are compared slot by slot for the log's count, so a differing count and
            ' a differing value both set the same flag.
            For i = 0 To ReportLogParas.NumOfWavelength - 1
                If ThisWorkbook.m_Settings.Wavelength(i) <> ReportLogParas.Wavelength(i) Then
                    bReportPuaraChanged = True
                End If
            Next
            ' Lists the log's wavelengths in one line. For example, a log with two wavelengths
            ' 1310 and 1550 yields "* 2<text>1310, 1550" followed by a line feed.
            If bReportPuaraChanged Then
                msg = msg & "* " & ReportLogParas.NumOfWavelength & ctlToolbar.GetString("LiveDataMsg13.Text")
                For i = 0 To ReportLogParas.NumOfWavelength - 1
                    msg = msg & ReportLogParas.Wavelength(i)
                    If i < ReportLogParas.NumOfWavelength - 1 Then
                        msg = msg & ", "
                    Else
                        msg = msg & vbLf
                    End If
                Next
            End If
            ' Written whether or not the user later accepts, so the flag reflects this comparison
            ' afterwards.
            ThisWorkbook.m_Settings.PassFail.WavelengthsChanged = bReportPuaraChanged
            ' The channel/link setting is compared as text, using ChanLinkText to turn the
            ' workbook's test type into the same form as the log's field.
            If ReportLogParas.JobDetail.ChannLink <> m_LiveDataCells.ChanLinkText(ThisWorkbook.m_Settings.PassFail.ChanLinkTest) Then
                msg = msg & "* " & ctlToolbar.GetString("LiveDataMsg22.Text") & ReportLogParas.JobDetail.ChannLink & vbLf
            End If
            If ReportLogParas.CableDetail.FibreCount <> ThisWorkbook.m_CableDetails.FibreCount Then
                msg = msg & "* " & ctlToolbar.GetString("LiveDataMsg14.Text") & ReportLogParas.CableDetail.FibreCount & vbLf
            End If
            ' A difference in either start ID produces one line showing both of the log's values.
            If Not (ThisWorkbook.m_CableDetails.FibreIDStart1 = ReportLogParas.CableDetail.FibreIDStart1) Or Not (ThisWorkbook.m_CableDetails.FibreIDStart2 = ReportLogParas.CableDetail.FibreIDStart2) Then
                msg = msg & "* " & ctlToolbar.GetString("LiveDataMsg15.Text") & " A = " & ReportLogParas.CableDetail.FibreIDStart1 & ", B = " & ReportLogParas.CableDetail.FibreIDStart2 & vbLf
            End If
            If ThisWorkbook.m_CableDetails.FibreIDConsecutive <> ReportLogParas.CableDetail.FibreIDConsecutive Then
                msg = msg & "* " & ctlToolbar.GetString("LiveDataMsg23.Text") & " = " & ReportLogParas.CableDetail.FibreIDConsecutive & vbLf
            End If
            ' This test works because every difference appends non-empty text after the header.
            If Len(msg) = MsgInfoL Then
                CheckReportParas = True
                Exit Function
            End If
            Dim msg1 As String
            ' An extra notice comes before the question when the wavelength set changed or the log
            ' has more fibres than the workbook; otherwise the question stands alone.
            If bReportPuaraChanged And bLoadNotMerge Then
                msg1 = ctlToolbar.GetString("LiveDataMsgxxx.Text")
            ElseIf bReportPuaraChanged Or ReportLogParas.CableDetail.FibreCount > ThisWorkbook.m_CableDetails.FibreCount Then
                msg1 = ctlToolbar.GetString("LiveDataMsgxxx.Text")
            Else
                msg1 = ""
            End If
            msg = msg & vbLf + vbLf & msg1 + " " + ctlToolbar.GetString("LiveDataMsg11.Text")
            If MsgBox(msg, MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                CheckReportParas = True
            End If
        Catch ex As Exception
            GerrorMessenger(ModNum, 38, ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Shows the CSV load dialog, pre-filled from the workbook, and returns its DialogResult. The
    ''' ByRef outputs are written only when the dialog was not cancelled; on Cancel they keep the
    ''' caller's values. Any exception is reported as code 55 and returns Cancel.
    ''' </summary>
    Private Function DoCsvLoad(ByRef CsvStartIndex As Integer, ByRef FibreCount As Integer, _
                    ByRef FibreStartIndex As Integer, ByRef LoadDataSelection As Integer, _
                        ByRef LoadORLSelection As Integer, ByRef LoadMappingSwap As Boolean, _
                            ByRef dlSelection As DownloadSettings, ByRef FieldOverwrite As Boolean) As System.Windows.Forms.DialogResult
        Dim CsvLdFrom As WelsaNix.frmCsvLoad = Nothing
        Dim bEnTheme As EnableThemingInScope = Nothing
        DoCsvLoad = Windows.Forms.DialogResult.Cancel
        Try
            UIFormProgress.Show()
            bEnTheme = New EnableThemingInScope(True)
            CsvLdFrom = New WelsaNix.frmCsvLoad
            CsvLdFrom.CsvDataCount = iCsvDataCnt
            CsvLdFrom.DefaultFibreCount = ThisWorkbook.m_CableDetails.FibreCount
            ' The workbook's A start ID is reduced to a number by NumFilter, and 0 is turned into
            ' 1 so the dialog always starts at an index of at least 1.
            Dim Tmp As Integer = NumFilter(ThisWorkbook.m_CableDetails.FibreIDStart1)
            If Tmp = 0 Then
                Tmp = 1
            End If
            CsvLdFrom.FibreStartIndex = Tmp
            CsvLdFrom.CsvFileType = t_CsvType
            CsvLdFrom.TestDirections = ThisWorkbook.m_Settings.TestDirections
            CsvLdFrom.ConnectedMeter = ThisWorkbook.m_Settings.ConnectedMeter
            CsvLdFrom.bSecureData = ThisWorkbook.m_SecureData.bSecureData And ThisWorkbook.m_SecureData.bDataIsSecure
            CsvLdFrom.SetWavelengthSet(ThisWorkbook.m_Settings)
            CsvLdFrom.Show()
            System.Windows.Forms.Application.DoEvents()
            If CsvLdFrom.DialogResult <> System.Windows.Forms.DialogResult.Cancel Then
                ' The dialog counts CSV rows from 1, while callers index CsvDataRow from 0.
                CsvStartIndex = CsvLdFrom.CsvStartIndex - 1
                FibreCount = CsvLdFrom.FibreCount
                ' The chosen start fibre is made relative to the workbook's start ID. For example,
                ' with Tmp = 5 and the user picking 7, FibreStartIndex becomes 3.
                FibreStartIndex = CsvLdFrom.FibreStartIndex - Tmp + 1
                FieldOverwrite = CsvLdFrom.FieldOverwrite
                LoadDataSelection = CsvLdFrom.LoadDataSelection
                LoadORLSelection = CsvLdFrom.LoadORLSelection
                LoadMappingSwap = CsvLdFrom.LoadMappingSwap
                ' The form fills dlSelection with the wavelength and download choices that
                ' CheckCsvParas later reads.
                CsvLdFrom.GetWavelengthSet(dlSelection)
            End If
            Return CsvLdFrom.DialogResult
        Catch ex As Exception
            GerrorMessenger(ModNum, 55, ex.Message)
            Return Windows.Forms.DialogResult.Cancel
        Finally
            ' The form, the theming scope and the cursor are released on every path, including the
            ' Cancel return and the exception path.
            CsvLdFrom.Dispose()
            If bEnTheme IsNot Nothing Then
                bEnTheme.Dispose()
            End If
            RestoreCursor()
        End Try
    End Function

    ''' <summary>
    ''' Checks CSV data against the workbook before loading, according to t_CsvType. Mismatches go
    ''' into msg1; secondary notes go into msg2, which is shown only when msg1 has entries. It
    ''' returns True when msg1 stayed empty or the user answers Yes. In secure mode the message is
    ''' only shown and the result stays False. sRemote passes the remote serial found in the rows
    ''' back to the caller.
    ''' </summary>
    Private Function CheckCsvParas(ByVal CsvStartIndex As Integer, ByVal FibreCount As Integer, _
                                    ByVal LoadDataSelection As Integer, ByVal LoadORLSelection As Integer, _
                                    ByVal LoadMappingSwap As Boolean, ByRef sRemote As String, _
                                        ByVal dlSelection As DownloadSettings) As Boolean
        CheckCsvParas = False
        Dim CheckDataSelection As Integer
        Dim TmpInFileSetupTybe As String = ""
        Dim bSameRef As Boolean
        Dim sMeter As String = ""
        ' All four Sheetload slots start at -1, so any log wavelength that is not matched below
        ' stays marked as not loaded.
        For i As Integer = 0 To 3
            dlSelection.Sheetload(i) = -1
        Next
        Try
            Dim msg1, msg2, msg As String
            Dim MsgInfoL1, MsgInfoL2 As Integer
            Dim i, j, k As Integer
            msg1 = ctlToolbar.GetString("LiveDataMsg10.Text") + vbLf + vbLf
            MsgInfoL1 = Len(msg1)
            msg2 = vbLf & ctlToolbar.GetString("LiveDataMsg36.Text") & vbLf
            MsgInfoL2 = Len(msg2)
            Select Case t_CsvType
                Case CsvType.KiTestSystem
                    ' bSameRef is True when the reference is at terminal B; it decides which
                    ' terminal's source serial is expected below.
                    If ThisWorkbook.m_Settings.RefLocation = TerminalType.TerminalB Then
                        bSameRef = True
                    Else
                        bSameRef = False
                    End If
                    msg = TwowayCheckSN(LoadDataSelection, bSameRef, LoadMappingSwap)
                    If msg <> "" Then
                        msg1 = msg1 & "* " & msg & vbLf
                    End If
                    ' A channel/link mismatch is only a secondary note, and it is skipped when the
                    ' workbook has no channel/link text.
                    sMeter = m_LiveDataCells.ChanLinkText(ThisWorkbook.m_Settings.PassFail.ChanLinkTest)
                    If sMeter <> "" Then
                        If sMeter <> ReportLogParas.JobDetail.ChannLink Then
                            msg2 = msg2 & "* " & ctlToolbar.GetString("LiveDataMsg22.Text") & ReportLogParas.JobDetail.ChannLink & vbLf
                        End If
                    End If
                    If Not (ThisWorkbook.m_CableDetails.FibreIDStart1 = ReportLogParas.CableDetail.FibreIDStart1) Or Not (ThisWorkbook.m_CableDetails.FibreIDStart2 = ReportLogParas.CableDetail.FibreIDStart2) Then
                    End If
                    If ThisWorkbook.m_CableDetails.FibreIDConsecutive <> ReportLogParas.CableDetail.FibreIDConsecutive Then
                    End If

                    ' Each log wavelength j is mapped to the first selected wavelength i that is
                    ' less than 5 away. For example, with log wavelength 1 = 1550 and dlSelection
                    ' wavelengths 1310 and 1548, Sheetload(1) = 1 if Download(1) is set. If
                    ' Download(1) is not set, Sheetload(1) stays -1 and no later i is tried.
                    For j = 0 To ReportLogParas.NumOfWavelength - 1
                        For i = 0 To ThisWorkbook.m_Settings.NumOfWavelength - 1
                            If Math.Abs(dlSelection.Wavelength(i) - ReportLogParas.Wavelength(j)) < 5 Then
                                If dlSelection.Download(i) Then
                                    dlSelection.Sheetload(j) = i
                                Else : Exit For
                                End If
                                Exit For
                            End If
                        Next
                    Next

                Case CsvType.KiTestMeter, CsvType.KiTestSource, CsvType.PowerMeter
                    TmpInFileSetupTybe = ""
                    sRemote = ""
                    ' Takes the first non-empty remote serial in the selected row range; rows
                    ' after it are not compared with it.
                    For j = CsvStartIndex To CsvStartIndex + FibreCount - 1
                        If CsvDataRow(j).RemSN <> "" Then
                            sRemote = CsvDataRow(j).RemSN
                            Exit For
                        End If
                    Next
                    If ThisWorkbook.m_Settings.RefLocation = TerminalType.TerminalB Then
                        bSameRef = True
                    Else
                        bSameRef = False
                    End If
                    ' The remote serial is flagged when, with bSameRef, it differs from the log's
                    ' meter serial, or, without bSameRef, it equals the meter serial.
                    If (sRemote <> "") AndAlso ((bSameRef And (sRemote <> ReportLogParas.MeterSN)) Or (Not bSameRef And (sRemote = ReportLogParas.MeterSN))) Then
                        TmpInFileSetupTybe = ctlToolbar.GetString("LiveDataMsg39.Text") & ": "
                        msg1 = msg1 & "* " & ctlToolbar.GetString("LiveDataMsg29.Text") & _
                                     TmpInFileSetupTybe & "Meter S/N " & ReportLogParas.MeterSN & _
                                                                     ", Remote S/N " & sRemote & vbLf
                    End If
                    ' For a source file with selection 0, the side is inferred from
                    ' ConnectedMeter: 1 gives 2, anything else gives 1. Any other selection for a
                    ' source file leaves CheckDataSelection at 0. Meter and power meter files use
                    ' the selection as given.
                    If t_CsvType = CsvType.KiTestSource Then
                        If LoadDataSelection = 0 Then
                            CheckDataSelection = If(ThisWorkbook.m_Settings.ConnectedMeter = 1, 2, 1)
                        End If
                    Else
                        CheckDataSelection = LoadDataSelection
                    End If
                    ' The swap exchanges 1 and 2; any other value, including 0, becomes 1.
                    If LoadMappingSwap Then
                        If CheckDataSelection = 1 Then
                            CheckDataSelection = 2
                        Else
                            CheckDataSelection = 1
                        End If
                    End If
                    TmpInFileSetupTybe = ""
                    Dim SnJobCsv As String
                    ' Side 2 is checked against terminal A's meter serial and side 1 against
                    ' terminal B's. Any other value is labelled as an unknown setup and compared
                    ' with the text "None".
                    If CheckDataSelection = 2 Then
                        SnJobCsv = ThisWorkbook.m_Settings.TerminalA.MeterSN
                        sMeter = ctlToolbar.GetString("LiveDataMsg25.Text")
                    ElseIf CheckDataSelection = 1 Then
                        SnJobCsv = ThisWorkbook.m_Settings.TerminalB.MeterSN
                        sMeter = ctlToolbar.GetString("LiveDataMsg27.Text")
                    Else
                        SnJobCsv = "None"
                        sMeter = "Unknown Test Setup condition: " & CheckDataSelection & _
                                            ", S/N "
                    End If
                    ' An empty meter serial in the log is reported with an empty quoted value.
                    ' Otherwise a mismatch is reported only when the workbook has a serial to
                    ' compare with.
                    If ReportLogParas.MeterSN = "" Then
                        TmpInFileSetupTybe = sMeter & """ "", "
                    ElseIf SnJobCsv <> "" Then
                        If SnJobCsv <> ReportLogParas.MeterSN Then
                            TmpInFileSetupTybe = sMeter & ReportLogParas.MeterSN & ", "
                        End If
                    End If
                    ' The expected source is terminal A's when side 2 is used with the reference
                    ' at B, or side 1 with it elsewhere; in every other case it is terminal B's.
                    ' And binds before Or here.
                    If ((CheckDataSelection = 2) And bSameRef) Or (CheckDataSelection = 1) And Not bSameRef Then
                        SnJobCsv = ThisWorkbook.m_Settings.TerminalA.SourceSN
                        sMeter = ctlToolbar.GetString("LiveDataMsg26.Text")
                    Else
                        SnJobCsv = ThisWorkbook.m_Settings.TerminalB.SourceSN
                        sMeter = ctlToolbar.GetString("LiveDataMsg28.Text")
                    End If
                    ' The remote serial from the rows is compared with the source serial chosen
                    ' above, and only when both are present.
                    If (sRemote <> "") AndAlso (SnJobCsv <> "") AndAlso (SnJobCsv <> sRemote) Then
                        TmpInFileSetupTybe = TmpInFileSetupTybe & sMeter & sRemote & ", "
                    End If
                    If TmpInFileSetupTybe <> "" Then
                        msg1 = msg1 & "* " & TmpInFileSetupTybe & vbLf
                    End If
                    ' Row-level findings are prefixed with the label of the source side chosen
                    ' above.
                    msg = m_LiveDataCells.CheckKITSCsvParas(CsvStartIndex, FibreCount, sRemote, dlSelection)
                    If msg <> "" Then
                        msg1 = msg1 & "* " & sMeter & msg & vbLf
                    End If

                    msg = CheckMixedWL(CsvStartIndex, FibreCount)
                    If msg <> "" Then
                        msg1 = msg1 & "* " & ctlToolbar.GetString("LiveDataMsg38.Text") & vbCrLf & msg & vbLf
                    End If
                ' An unrecognised CSV type shows a notice and returns False without prompting.
                Case Else
                    MsgBox("Unknow csv data file format: " & CInt(t_CsvType), MsgBoxStyle.Information)
                    Exit Function
            End Select

            ' With no mismatch lines, the load is accepted without a prompt, even if msg2 holds
            ' notes.
            If Len(msg1) = MsgInfoL1 Then
                CheckCsvParas = True
                Exit Function
            End If
            If Len(msg2) > MsgInfoL2 Then
                msg1 = msg1 & msg2
            End If
            ' For secure data the message is only shown, so the function returns False and the
            ' load cannot be accepted here.
            If ThisWorkbook.m_SecureData.bSecureData And ThisWorkbook.m_SecureData.bDataIsSecure Then
                msg1 = msg1 + vbLf & vbLf & ctlToolbar.GetString("LiveDataMsg16.Text")
                MsgBox(msg1)
            Else
                msg1 = msg1 & vbLf + vbLf & ctlToolbar.GetString("LiveDataMsg11.Text")
                If MsgBox(msg1, MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                    CheckCsvParas = True
                End If
            End If
        Catch ex As Exception
            GerrorMessenger(ModNum, 51, ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Returns a string of ", "-terminated fragments, one for each serial in the log's job detail
    ''' that differs from the workbook's, or an empty string. LoadDataSelection 0 checks both sides,
    ''' 1 only the B side and 2 only the A side. A workbook serial that is empty skips its check.
    ''' With bSameRef each side's source is checked on its own terminal; without it the sources are
    ''' crossed. For example, selection 1 without bSameRef checks B's meter and A's source.
    ''' </summary>
    Public Function TwowayCheckSN(ByVal LoadDataSelection As Integer, ByVal bSameRef As Boolean, ByVal LoadMappingSwap As Boolean) As String
        TwowayCheckSN = ""
        Dim msg As String = ""
        Dim sCompare As String
        Dim SourceReference As String
        Dim TmpTermSetting As TerminalSettingData
        Dim NewTerminalB As TerminalSettingData
        Dim sCheckKitSN As String
        Try
            ' With the mapping swapped, the workbook's terminal B stands in for the A side and
            ' terminal A for the B side.
            If LoadMappingSwap Then
                TmpTermSetting = ThisWorkbook.m_Settings.TerminalB
                NewTerminalB = ThisWorkbook.m_Settings.TerminalA
            Else
                TmpTermSetting = ThisWorkbook.m_Settings.TerminalA
                NewTerminalB = ThisWorkbook.m_Settings.TerminalB
            End If
            If (LoadDataSelection = 0) Or (LoadDataSelection = 1) Then
                sCheckKitSN = NewTerminalB.MeterSN
                If sCheckKitSN <> "" Then
                    If ReportLogParas.JobDetail.TerminalB.MeterSN = "" Then
                        msg = msg & ctlToolbar.GetString("LiveDataMsg27.Text") & """ "", "
                    Else
                        If sCheckKitSN <> ReportLogParas.JobDetail.TerminalB.MeterSN Then
                            msg = msg & ctlToolbar.GetString("LiveDataMsg27.Text") & ReportLogParas.JobDetail.TerminalB.MeterSN & ", "
                        End If
                    End If
                End If
                If bSameRef Then
                    sCompare = ctlToolbar.GetString("LiveDataMsg28.Text")
                    sCheckKitSN = NewTerminalB.SourceSN
                    If (sCheckKitSN <> "") AndAlso (sCheckKitSN <> ReportLogParas.JobDetail.TerminalB.SourceSN) Then
                        SourceReference = ReportLogParas.JobDetail.TerminalB.SourceSN
                        msg = msg & sCompare & SourceReference & ", "
                    End If
                Else
                    sCompare = ctlToolbar.GetString("LiveDataMsg26.Text")
                    sCheckKitSN = TmpTermSetting.SourceSN
                    If (sCheckKitSN <> "") AndAlso (sCheckKitSN <> ReportLogParas.JobDetail.TerminalA.SourceSN) Then
                        SourceReference = ReportLogParas.JobDetail.TerminalA.SourceSN
                        msg = msg & sCompare & SourceReference & ", "
                    End If
                End If
            End If
            If (LoadDataSelection = 0) Or (LoadDataSelection = 2) Then
                sCheckKitSN = TmpTermSetting.MeterSN
                If sCheckKitSN <> "" Then
                    If ReportLogParas.JobDetail.TerminalA.MeterSN = "" Then
                        msg = msg & ctlToolbar.GetString("LiveDataMsg25.Text") & """ "", "
                    Else
                        If sCheckKitSN <> ReportLogParas.JobDetail.TerminalA.MeterSN Then
                            msg = msg & ctlToolbar.GetString("LiveDataMsg25.Text") & ReportLogParas.JobDetail.TerminalA.MeterSN & ", "
                        End If
                    End If
                End If

                If bSameRef Then
                    sCompare = ctlToolbar.GetString("LiveDataMsg26.Text")
                    sCheckKitSN = TmpTermSetting.SourceSN
                    If (sCheckKitSN <> "") AndAlso (sCheckKitSN <> ReportLogParas.JobDetail.TerminalA.SourceSN) Then
                        SourceReference = ReportLogParas.JobDetail.TerminalA.SourceSN
                        msg = msg & sCompare & SourceReference & ", "
                    End If
                Else
                    sCompare = ctlToolbar.GetString("LiveDataMsg28.Text")
                    sCheckKitSN = NewTerminalB.SourceSN
                    If (sCheckKitSN <> "") AndAlso (sCheckKitSN <> ReportLogParas.JobDetail.TerminalB.SourceSN) Then
                        SourceReference = ReportLogParas.JobDetail.TerminalB.SourceSN
                        msg = msg & sCompare & SourceReference & ", "
                    End If
                End If
            End If
            TwowayCheckSN = msg
        Catch ex As Exception
            GerrorMessenger(ModNum, 61, ex.Message)
        Finally
            TmpTermSetting = Nothing
            NewTerminalB = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Lists the distinct four-wavelength combinations found in rows m to m+n-1 of CsvDataRow. It
    ''' returns an empty string when every row has the same combination, so a non-empty result means
    ''' the file mixes wavelength sets. Exceptions are reported as code 59.
    ''' </summary>
    Public Function CheckMixedWL(ByVal m As Integer, ByVal n As Integer) As String
        Const sep = vbTab
        CheckMixedWL = ""
        Dim sRetMsg As String = ""
        Dim iWaveLength() As CsvDataColumn
        ' The list holds at most n entries, because no more combinations can exist than rows
        ' scanned; the first row seeds entry 0.
        ReDim iWaveLength(n)
        For iCol As Integer = 0 To n - 1
            ReDim iWaveLength(iCol).Wl(4)
        Next
        Dim fib, ifib, i, j, k As Integer
        Try
            iWaveLength(0).Wl(0).Wav = CsvDataRow(m).Wl(0).Wav
            iWaveLength(0).Wl(1).Wav = CsvDataRow(m).Wl(1).Wav
            iWaveLength(0).Wl(2).Wav = CsvDataRow(m).Wl(2).Wav
            iWaveLength(0).Wl(3).Wav = CsvDataRow(m).Wl(3).Wav
            fib = 0
            For i = m + 1 To m + n - 1
                ifib = -1
                ' A row's combination counts as known only if all four values match an entry
                ' exactly; otherwise it is added as a new entry.
                For j = 0 To fib
                    If (iWaveLength(j).Wl(0).Wav = CsvDataRow(i).Wl(0).Wav) And _
                        (iWaveLength(j).Wl(1).Wav = CsvDataRow(i).Wl(1).Wav) And _
                        (iWaveLength(j).Wl(2).Wav = CsvDataRow(i).Wl(2).Wav) And _
                        (iWaveLength(j).Wl(3).Wav = CsvDataRow(i).Wl(3).Wav) Then
                        ifib = j
                        Exit For
                    End If
                Next
                If (ifib < 0) Then
                    fib = fib + 1
                    iWaveLength(fib).Wl(0).Wav = CsvDataRow(i).Wl(0).Wav
                    iWaveLength(fib).Wl(1).Wav = CsvDataRow(i).Wl(1).Wav
                    iWaveLength(fib).Wl(2).Wav = CsvDataRow(i).Wl(2).Wav
                    iWaveLength(fib).Wl(3).Wav = CsvDataRow(i).Wl(3).Wav
                End If
            Next i
            ' Each combination becomes one line, with a tab before every value. Values of -1000
            ' are printed as empty, so a set 1310, 1550, -1000, -1000 becomes tab 1310 tab 1550
            ' tab tab, then CR LF.
            If fib > 0 Then
                For j = 0 To fib
                    sRetMsg = sRetMsg & sep
                    With iWaveLength(j)
                        sRetMsg = sRetMsg & CStr(IIf(.Wl(0).Wav <> -1000, .Wl(0).Wav, "")) & sep
                        sRetMsg = sRetMsg & CStr(IIf(.Wl(1).Wav <> -1000, .Wl(1).Wav, "")) & sep
                        sRetMsg = sRetMsg & CStr(IIf(.Wl(2).Wav <> -1000, .Wl(2).Wav, "")) & sep
                        sRetMsg = sRetMsg & CStr(IIf(.Wl(3).Wav <> -1000, .Wl(3).Wav, "")) & vbCrLf
                    End With
                Next j
                CheckMixedWL = sRetMsg
            End If
        Catch ex As Exception
            GerrorMessenger(ModNum, 59, ex.Message)
        Finally
            ' The working array is shrunk on every exit path, including after an exception.
            ReDim iWaveLength(0)
        End Try
    End Function

End Class
End Namespace
