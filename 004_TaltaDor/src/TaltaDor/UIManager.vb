' Shows the workbook's setup dialogs and moves values between them and the shared ThisWorkbook
' state. Each Do… method follows one pattern. It opens a theming scope, builds the form and loads
' it from m_Settings, m_CableDetails, m_Prefs or the hidden variable store. It then shows the form
' and copies values back only on an accepting result, disposing the form and the scope in Finally.
' Forms held in WithEvents fields call back while they are on screen: the startup dialog asks for
' a meter scan and for the test and pass/fail setups, the test form validates a meter end, the
' memory form asks for conversions and overwrite checks, and the meter-port form asks for a port
' search. Failures go to GerrorMessenger with this module's number and a per-method code, and
' loss-test standards are loaded once on first need and cached in the class.
Imports Microsoft.Vbe
Imports WelsaNix
Imports LanreLix
Imports Microsoft.Office.Interop

Namespace TaltaDor
Public Class UIManager
    ''' <summary>
    ''' Module number passed to every GerrorMessenger call here; each call site adds its own second
    ''' code, so a reported error can be traced to one method.
    ''' </summary>
    Const ModNum As Integer = 69
    ''' <summary>
    ''' Startup mode choices, copied from the startup dialog only when it closes with OK; StartupDlg
    ''' turns meter reading on when none of the other four is set.
    ''' </summary>
    Public bLossTesting As Boolean
    Public bDataLogging As Boolean
    Public bLabelPrinting As Boolean
    Public bMeterReading As Boolean
    Public bMeterDump As Boolean
    ''' <summary>
    ''' Standards table loaded lazily by LoadLTStandards and shared by DoPassFailSetup and
    ''' GetStandard. Both counts being zero is the only sign that it has not been loaded yet, so a
    ''' load that succeeds with a nonzero count happens once. GetStandard treats iStandardCnt2 as
    ''' the upper bound on valid indexes.
    ''' </summary>
    Private aStandardSet() As LTStandards
    Private iStandardCnt1 As Integer = 0
    Private iStandardCnt2 As Integer = 0
    ''' <summary>
    ''' Forms declared WithEvents so their events reach the Handles methods below while the form is
    ''' on screen; each field is assigned just before its form is shown.
    ''' </summary>
    Private WithEvents dlgnew As frmDlgNew
    Private WithEvents objFormTest As frmTestSetup
    Private WithEvents objMemoryForm As frmMemoryDownload
    Private WithEvents objFormPassFail As frmPassFailSetup
    Private WithEvents objMeterPort As frmMeterPort

    ''' <summary>
    ''' Forms whose events are not handled here; the fields only hold the instance for the length of
    ''' one dialog.
    ''' </summary>
    Private objSelectWL As frmSelectWL
    Private objManualEntry As frmManualEntry
    Private objAutotestWait As frmAutotestWait
    Private objNewReport As frmNewReport

    ''' <summary>
    ''' Handles the startup dialog's scan request. It tries a connection first, and only when no
    ''' port was found and the install flag is set does it consider installing the meter USB driver.
    ''' The environment tag keeps the installer from running twice: once the tag is recorded, a
    ''' failed scan just reports a port of 0 or less back to the dialog.
    ''' </summary>
    Private Sub MeterScan() Handles dlgnew.MeterScan
        ThisWorkbook.m_tester.ConnectnetMeter(True, 0, 9600)
        If ThisWorkbook.m_tester.m_MeterPort <= 0 And bInstallKI2000 Then
            'Install meter driver automatically
            If General.GetKITSEnvTag("KI2000 Driver Installed") = "TRUE" Then
                ' When the tag records an earlier install, the current port is reported and the
                ' installer is not run again.
                dlgnew.iMeterPort = ThisWorkbook.m_tester.m_MeterPort
                Exit Sub
            End If
            Try
                ' The installer is started with its own folder as the working directory, and the
                ' inner Finally puts the previous directory back even if Process.Start throws, so
                ' later relative paths in the host keep resolving as before.
                Dim sTemp As String = System.IO.Directory.GetCurrentDirectory  'save current directory
                Dim sFileName As String
                ' Picks the x86 or x64 installer from the operating system's bitness, not the
                ' process's.
                If Not System.Environment.Is64BitOperatingSystem Then
                    sFileName = "ki2000 USB x86 Driver installer.exe"
                Else
                    sFileName = "ki2000 USB x64 Driver installer.exe"
                End If
                System.IO.Directory.SetCurrentDirectory(WelsaNix.General.KITSAppKI2000Path)
                Try
                    System.Diagnostics.Process.Start(WelsaNix.General.KITSAppKI2000Path + sFileName)
                Finally
                    System.IO.Directory.SetCurrentDirectory(sTemp)  'restore current directory
                End Try
                ' The tag is written after the launch, and then the connection is retried once;
                ' any exception along the way skips both and is reported with code 21, leaving the
                ' port from the first attempt.
                General.SaveKITSEnvKey("KI2000 Driver Installed", "TRUE")
                ThisWorkbook.m_tester.ConnectnetMeter(True, 0, 9600)
            Catch ex As Exception
                GerrorMessenger(ModNum, 21, ex.Message)
            End Try
        End If
        ' Whatever port the last connection attempt left (0 or less when none) is handed back to
        ' the dialog.
        dlgnew.iMeterPort = ThisWorkbook.m_tester.m_MeterPort
    End Sub

    ''' <summary>
    ''' Memory form callback: the tester converts the start index to the text the form shows, then
    ''' the form is asked to refresh with update code 1.
    ''' </summary>
    Private Sub MemConvertToNo(ByVal MemoryStartIndex As Long) Handles objMemoryForm.MemConvertToNo
        Try
            objMemoryForm.MemoryStartText = ThisWorkbook.m_tester.MemConvertToNo(MemoryStartIndex)
            objMemoryForm.UpdateMemoryDownload(1)
        Catch ex As Exception
            GerrorMessenger(ModNum, 1, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Memory form callback that reports through the ByRef iDataExists whether the workbook already
    ''' holds data for the chosen memory and fibre range, so the form can ask about overwriting.
    ''' Exceptions are not caught here and go back to the raising form.
    ''' </summary>
    Private Sub DownloadOverwrite(ByRef iDataExists As Integer, ByVal MemoryStartIndex As Integer, ByVal FibreCount As Integer, ByVal FibreStartIndex As Integer, ByVal dlSelection As WelsaNix.DownloadSettings) Handles objMemoryForm.DownloadOverwrite
        iDataExists = ThisWorkbook.CheckDataExist(MemoryStartIndex, FibreCount, FibreStartIndex, dlSelection)
    End Sub

    ''' <summary>
    ''' Memory form callback: when the tester's inspection returns False the form is left unchanged;
    ''' otherwise the iOrgType value it found is pushed to the form, which is refreshed with update
    ''' code 2.
    ''' </summary>
    Private Sub MemInspectCell(ByVal memIdx As Long) Handles objMemoryForm.MemInspectCell
        Dim iOrgType As Integer
        Try
            If Not ThisWorkbook.m_tester.MemInspectCell(memIdx, iOrgType) Then
                Exit Sub
            End If
            objMemoryForm.MemOrgType = iOrgType
            objMemoryForm.UpdateMemoryDownload(2)
        Catch ex As Exception
            GerrorMessenger(ModNum, 2, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Meter-port form callback that maps between the form's port numbering and the tester's. A
    ''' form value of 0 or 1 runs a USB search (port 0), and any higher value n asks for COM port
    ''' n−1. The tester's m_MeterPort is then mapped back: 100 (USB) becomes 1, COM n becomes n+1,
    ''' and 0 stays 0. Example: choosing 3 connects with port 2, and if the meter answers there the
    ''' form is told 3.
    ''' </summary>
    Private Sub FindComPort(ByVal PortNo As Short) Handles objMeterPort.FindComPort
        If PortNo = 0 Then      'USB ports have been used in previous search
            ThisWorkbook.m_tester.ConnectnetMeter(False, 0, 9600) 'Default to normal USB search
        ElseIf PortNo = 1 Then
            ThisWorkbook.m_tester.ConnectnetMeter(False, 0, 9600) 'first USB, user selected
        Else
            ThisWorkbook.m_tester.ConnectnetMeter(False, PortNo - 1, 9600) 'Users select COM 2,3,4
        End If

        'Return the PortNo used
        PortNo = ThisWorkbook.m_tester.m_MeterPort  'COM port# or 100 for USB or 0 for no connection
        If PortNo = 100 Then        'if USB..
            PortNo = 1              'default to USB
        ElseIf PortNo > 0 Then
            PortNo = PortNo + 1     'this corrects the offset used in frmMeterPort
        End If

        ' When the tester has switched to offline work, the form is only flagged offline and gets
        ' no port update.
        If ThisWorkbook.m_tester.WorkOffline Then
            objMeterPort.WorkOffline = True
        Else
            objMeterPort.UpdateComFind(PortNo)
        End If

    End Sub

    ''' <summary>
    ''' Shows the startup mode dialog with the current meter port and secure tag. The mode flags and
    ''' secure settings are taken only on OK, but any result is returned. DialogResult is read after
    ''' Show and one DoEvents pass.
    ''' </summary>
    Public Function StartupDlg() As DialogResult

        dlgnew = New frmDlgNew

        dlgnew.iMeterPort = ThisWorkbook.m_tester.m_MeterPort
        dlgnew.bSecureTag = ThisWorkbook.m_SecureData.bSecureTag
        dlgnew.Show()
        Application.DoEvents()
        If dlgnew.DialogResult = DialogResult.OK Then
            bLossTesting = dlgnew.LossTesting
            bDataLogging = dlgnew.DataLogging
            bLabelPrinting = dlgnew.LabelPrinting
            bMeterReading = dlgnew.MeterReading
            bMeterDump = dlgnew.MeterDump
            ' With none of loss testing, data logging, meter dump or label printing chosen, meter
            ' reading is turned on so that at least one mode is active.
            If Not (bLossTesting Or bDataLogging Or bMeterDump Or bLabelPrinting) Then
                bMeterReading = True
            End If
            ' The secure data status is initialised from the dialog first; the environment key is
            ' then written, as TRUE or FALSE text, only when the dialog's tag differs from the tag
            ' now held.
            ThisWorkbook.m_SecureData.InitSecureStatus(dlgnew.bSecureData)
            If ThisWorkbook.m_SecureData.bSecureTag <> dlgnew.bSecureTag Then
                General.SaveKITSEnvKey("KITS Secure Data", IIf(dlgnew.bSecureTag = True, "TRUE", "FALSE"))
            End If
        End If
        ' The result is returned whatever it was, and the dialog is disposed only after all its
        ' values have been read.
        StartupDlg = dlgnew.DialogResult
        dlgnew.Dispose()
    End Function

    ''' <summary>
    ''' Edits the two terminal names and the displayed character count. Any result other than Cancel
    ''' writes them back to m_Settings; an exception is reported with code 3 and returns Cancel.
    ''' </summary>
    Public Function DoTerminalIDNames() As DialogResult
        Dim dlgTermIDName As frmTerminalIdNames = Nothing
        Dim tidTheming As EnableThemingInScope = Nothing
        'display setup dialog
        Try
            tidTheming = New EnableThemingInScope(True)
            dlgTermIDName = New frmTerminalIdNames
            dlgTermIDName.TerminalAName = ThisWorkbook.m_Settings.TerminalA.TerminalName
            dlgTermIDName.TerminalBName = ThisWorkbook.m_Settings.TerminalB.TerminalName
            dlgTermIDName.NumCharDisplay = ThisWorkbook.m_Settings.NumCharDisplay
            dlgTermIDName.Show()
            Application.DoEvents()
            If dlgTermIDName.DialogResult <> DialogResult.Cancel Then
                'get most recent data
                ThisWorkbook.m_Settings.TerminalA.TerminalName = dlgTermIDName.TerminalAName
                ThisWorkbook.m_Settings.TerminalB.TerminalName = dlgTermIDName.TerminalBName
                ThisWorkbook.m_Settings.NumCharDisplay = dlgTermIDName.NumCharDisplay
            End If
            DoTerminalIDNames = dlgTermIDName.DialogResult
        Catch ex As Exception
            GerrorMessenger(ModNum, 3, ex.Message)
            DoTerminalIDNames = DialogResult.Cancel
        Finally
            dlgTermIDName.Dispose()
            If tidTheming IsNot Nothing Then tidTheming.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Shows the connection error dialog and returns its result. Abort is set first, so an
    ''' exception (code 4) still returns Abort rather than a default value.
    ''' </summary>
    Public Function DoConnectError() As DialogResult
        Dim frmConnectErrDlg As frmConnectError = Nothing
        Dim tidTheming As EnableThemingInScope = Nothing
        DoConnectError = DialogResult.Abort
        'display setup dialog
        Try
            tidTheming = New EnableThemingInScope(True)
            frmConnectErrDlg = New frmConnectError
            frmConnectErrDlg.Show()
            Application.DoEvents()
            DoConnectError = frmConnectErrDlg.DialogResult

        Catch ex As Exception
            GerrorMessenger(ModNum, 4, ex.Message)

        Finally
            frmConnectErrDlg.Dispose()
            If tidTheming IsNot Nothing Then tidTheming.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Test form callback that checks a meter end without changing settings. ConnectedMeter holds
    ''' the candidate end while ValidMeterSNToConnect runs, and the earlier value is then put back,
    ''' so only bValid carries the outcome.
    ''' </summary>
    Private Sub ValidateMeter(ByVal iMeterEnd As Integer, ByRef bValid As Boolean) Handles objFormTest.ValidateMeter
        Dim iConnect As Integer
        iConnect = ThisWorkbook.m_Settings.ConnectedMeter
        ThisWorkbook.m_Settings.ConnectedMeter = iMeterEnd
        bValid = ThisWorkbook.ValidMeterSNToConnect()
        ThisWorkbook.m_Settings.ConnectedMeter = iConnect
    End Sub
    ''' <summary>
    ''' Runs the test setup dialog and, on acceptance, rebuilds the workbook's wavelength list and
    ''' its per-wavelength pass/fail rows. The form gets three lists: the source wavelengths, the
    ''' meter wavelengths and the sheet's current list. A progress form is shown for the whole call
    ''' and hidden in Finally. Errors are reported with code 5, the cursor is restored and Cancel is
    ''' returned.
    ''' </summary>
    Public Function DoTestSetup() As DialogResult
        Dim tsetup As New TestSetupSettings
        Dim CurrentSet As Integer
        Dim MeterWaveLen() As Double
        Dim WLCount As Integer
        Dim CopyPassFailFromSet, i, iNewSet, InitSetCount As Integer
        'Variables for copying default pass fail settings to the Calibration data.

        Dim PassFailCopy As PassFailSettingData
        ' Snapshot of the current wavelengths, taken before they are overwritten; the bound of 4
        ' gives five slots, so at most five current wavelengths can be held.
        Dim CalCvalues(4) As Double
        Dim tidTheming As EnableThemingInScope = Nothing
        'display setup dialog
        DoTestSetup = DialogResult.Cancel
        Try
            tidTheming = New EnableThemingInScope(True)
            UIFormProgress.Show()
            objFormTest = New frmTestSetup
            objFormTest.TestDirections = ThisWorkbook.m_Settings.TestDirections
            objFormTest.RefLocation = ThisWorkbook.m_Settings.RefLocation
            objFormTest.ConnectedMeter = ThisWorkbook.m_Settings.ConnectedMeter
            objFormTest.UseLossReading = ThisWorkbook.m_Settings.UseLossReading
            objFormTest.UseORLReading = ThisWorkbook.m_Settings.UseORLReading
            objFormTest.UseReference = ThisWorkbook.m_Settings.UseReference
            objFormTest.EnableRemoteHold = ThisWorkbook.m_Settings.EnableRemoteHold
            objFormTest.KeepSourceOn = ThisWorkbook.m_Settings.KeepSourceOn
            ReDim MeterWaveLen(0)
            ' With DoDlgSetup set, source wavelengths come from the meter's devices, and a device
            ' count of 0 is treated as a read failure that falls back to the workbook's list.
            ' Without DoDlgSetup the workbook's list is used.
            If DoDlgSetup Then
                WLCount = ThisWorkbook.m_tester.netMeter.DeviceCount
                If WLCount = 0 Then
                    'Handles an error reading the source wavelengths, set wavelengths to current workbook values
                    For i = 0 To ThisWorkbook.m_Settings.NumOfWavelength - 1
                        tsetup.Wavelength(i) = ThisWorkbook.m_Settings.Wavelength(i)
                    Next
                    WLCount = ThisWorkbook.m_Settings.NumOfWavelength
                Else
                    'Set setup wavelengths to device
                    For i = 0 To WLCount - 1
                        tsetup.Wavelength(i) = ThisWorkbook.m_tester.netMeter.DeviceWavelength(CByte(i))
                    Next i
                End If
            Else
                WLCount = ThisWorkbook.m_Settings.NumOfWavelength
                For i = 0 To WLCount - 1
                    tsetup.Wavelength(i) = ThisWorkbook.m_Settings.Wavelength(i)
                Next i
            End If
            objFormTest.SetSourceWavelength(WLCount, tsetup)
            'Set current wavelengths in the meter
            If ThisWorkbook.m_tester.netMeter.LinkState Then
                WLCount = ThisWorkbook.m_tester.netMeter.NumberOfWavelengths
                If WLCount >= 1 Then
                    ReDim MeterWaveLen(WLCount)
                    For i = 0 To WLCount - 1
                        MeterWaveLen(i) = ThisWorkbook.m_tester.netMeter.Wavelength(CByte(i + 1))
                    Next
                End If
            Else
                'Set default meter wavelengths
                WLCount = FillDefaultWL(MeterWaveLen)
            End If
            objFormTest.SetMeterWavelength(WLCount, MeterWaveLen)
            objFormTest.SetSheetWavelength(ThisWorkbook.m_Settings.NumOfWavelength, ThisWorkbook.m_Settings.Wavelength)
            objFormTest.Show()
            Application.DoEvents()
            If objFormTest.DialogResult <> DialogResult.Cancel Then
                'get form data
                ThisWorkbook.m_Settings.TestDirections = objFormTest.TestDirections
                ThisWorkbook.m_Settings.RefLocation = objFormTest.RefLocation
                ThisWorkbook.m_Settings.ConnectedMeter = objFormTest.ConnectedMeter
                ThisWorkbook.m_Settings.UseLossReading = objFormTest.UseLossReading
                ThisWorkbook.m_Settings.UseReference = objFormTest.UseReference
                ThisWorkbook.m_Settings.UseORLReading = objFormTest.UseORLReading
                ThisWorkbook.m_Settings.EnableRemoteHold = objFormTest.EnableRemoteHold
                ThisWorkbook.m_Settings.KeepSourceOn = objFormTest.KeepSourceOn
                ThisWorkbook.m_Settings.PassFail.WavelengthsChanged = objFormTest.WavelengthsChanged

                ' Fills tsetup with the chosen wavelengths and InitSetCount with how many were
                ' chosen.
                objFormTest.GetWavelengthSet(tsetup, InitSetCount)

                'copies the default pass fail table to later recopy into the new pass fail wavelength list

                ReDim PassFailCopy.WL(ThisWorkbook.m_Settings.NumOfWavelength)

                ' The old wavelength values and their pass/fail rows are copied first because the
                ' loop below overwrites m_Settings.Wavelength and PassFail.WL in place, possibly
                ' at indexes that are still needed for matching.
                For CurrentSet = 0 To ThisWorkbook.m_Settings.NumOfWavelength - 1
                    CalCvalues(CurrentSet) = ThisWorkbook.m_Settings.Wavelength(CurrentSet)
                    PassFailCopy.WL(CurrentSet) = ThisWorkbook.m_Settings.PassFail.WL(CurrentSet)
                Next


                'work down the new wavelength. If included in default, copy defaults to new, else set new to "new" defaults.
                For CurrentSet = 0 To InitSetCount - 1
                    ThisWorkbook.m_Settings.Wavelength(CurrentSet) = tsetup.Wavelength(CurrentSet)
                    iNewSet = -1
                    For CopyPassFailFromSet = 0 To ThisWorkbook.m_Settings.NumOfWavelength - 1
                        ' Matching is by exact Double equality with an old wavelength, and the
                        ' first match wins. Example: an old list of 1310, 1550 and a new list of
                        ' 1310, 1625 give 1310 its old row from index 0 and give 1625 a fresh row
                        ' from FillPassFailSettingWL.
                        If tsetup.Wavelength(CurrentSet) = CalCvalues(CopyPassFailFromSet) Then
                            iNewSet = CopyPassFailFromSet
                            Exit For
                        End If
                    Next

                    If iNewSet >= 0 Then
                        ThisWorkbook.m_Settings.PassFail.WL(CurrentSet) = PassFailCopy.WL(iNewSet)
                    Else
                        ThisWorkbook.m_Settings.PassFail.WL(CurrentSet) = ThisWorkbook.m_hidden.FillPassFailSettingWL(ThisWorkbook.m_Settings.Wavelength(CurrentSet))
                    End If
                Next

                ' The count is updated last because the loop above still needed the old count to
                ' scan the old values.
                ThisWorkbook.m_Settings.NumOfWavelength = InitSetCount
            End If
            DoTestSetup = objFormTest.DialogResult
        Catch ex As Exception
            GerrorMessenger(ModNum, 5, ex.Message)
            RestoreCursor()
            DoTestSetup = DialogResult.Cancel
        Finally
            tsetup = Nothing
            objFormTest.Dispose()
            If tidTheming IsNot Nothing Then tidTheming.Dispose()
            UIFormProgress.Hide()
        End Try
    End Function

    ''' <summary>
    ''' Supplies the fixed wavelength list used when the meter has no link. The array is resized to
    ''' 35 slots, and 34 ascending values from 600 to 1650 fill indexes 0 to 33; the returned 34 is
    ''' the count that callers pass on.
    ''' </summary>
    Private Function FillDefaultWL(ByRef MeterWavelen() As Double) As Integer
        FillDefaultWL = 34
        ReDim MeterWavelen(FillDefaultWL)
        MeterWavelen(0) = 600
        MeterWavelen(1) = 635
        MeterWavelen(2) = 640
        MeterWavelen(3) = 650
        MeterWavelen(4) = 660
        MeterWavelen(5) = 780
        MeterWavelen(6) = 820
        MeterWavelen(7) = 850
        MeterWavelen(8) = 980
        MeterWavelen(9) = 1270
        MeterWavelen(10) = 1280
        MeterWavelen(11) = 1290
        MeterWavelen(12) = 1300
        MeterWavelen(13) = 1310
        MeterWavelen(14) = 1330
        MeterWavelen(15) = 1350
        MeterWavelen(16) = 1370
        MeterWavelen(17) = 1380
        MeterWavelen(18) = 1390
        MeterWavelen(19) = 1410
        MeterWavelen(20) = 1430
        MeterWavelen(21) = 1450
        MeterWavelen(22) = 1470
        MeterWavelen(23) = 1480
        MeterWavelen(24) = 1490
        MeterWavelen(25) = 1510
        MeterWavelen(26) = 1530
        MeterWavelen(27) = 1550
        MeterWavelen(28) = 1570
        MeterWavelen(29) = 1590
        MeterWavelen(30) = 1610
        MeterWavelen(31) = 1620
        MeterWavelen(32) = 1625
        MeterWavelen(33) = 1650
    End Function

    ''' <summary>
    ''' Runs the cable and pass/fail dialog, loading cable details, standards and pass/fail
    ''' parameters into the form. On a non-Cancel result it copies them back, saves the form's
    ''' pass/fail parameters into m_Settings and recomputes PropagationDelay. It also saves the
    ''' wavelength settings and sets bFL_NS_NC_Check. If the standards cannot be loaded it leaves
    ''' early and returns Cancel; other failures report code 11 and return Cancel.
    ''' </summary>
    Public Function DoPassFailSetup() As DialogResult
        Dim tidTheming As EnableThemingInScope = Nothing
        Dim dExpectedDelay As Double
        'display setup dialog
        DoPassFailSetup = DialogResult.Cancel
        Try
            tidTheming = New EnableThemingInScope(True)
            objFormPassFail = New frmPassFailSetup
            objFormPassFail.FibreLengthPara = ThisWorkbook.m_CableDetails.FibreCableLength
            objFormPassFail.KLengthUnit = ThisWorkbook.m_CableDetails.KLengthUnit
            objFormPassFail.SpliceCount = ThisWorkbook.m_CableDetails.TotalSplices
            objFormPassFail.ConnectorCount = ThisWorkbook.m_CableDetails.NumberOfConnectors
            objFormPassFail.DeviceCount = ThisWorkbook.m_CableDetails.NumberOfDevices
            objFormPassFail.sFibreType = ThisWorkbook.m_CableDetails.FibreType
            objFormPassFail.sConnectorTypeA = ThisWorkbook.m_CableDetails.ConnectorTypeA
            objFormPassFail.sConnectorTypeB = ThisWorkbook.m_CableDetails.ConnectorTypeB

            ' Reference cord text is normalised to a count followed by a word: empty text becomes
            ' "1 Cord", a single space-separated field gets "1 " put in front of it, and text that
            ' already holds two or more fields is kept.
            If ThisWorkbook.m_CableDetails.ReferenceCords = "" Then
                objFormPassFail.sReferenceCords = "1 Cord"
            ElseIf NumOfFields(ThisWorkbook.m_CableDetails.ReferenceCords, " "c) = 1 Then 'Workbook from KITS version 1.5 or later
                objFormPassFail.sReferenceCords = "1 " & ThisWorkbook.m_CableDetails.ReferenceCords
            Else
                objFormPassFail.sReferenceCords = ThisWorkbook.m_CableDetails.ReferenceCords
            End If
            objFormPassFail.FibreCount = ThisWorkbook.m_CableDetails.FibreCount
            objFormPassFail.FibreIDStart1 = ThisWorkbook.m_CableDetails.FibreIDStart1
            objFormPassFail.FibreIDStart2 = ThisWorkbook.m_CableDetails.FibreIDStart2
            objFormPassFail.FibreIDConsecutive = ThisWorkbook.m_CableDetails.FibreIDConsecutive
            ' Whether the host application uses metric units, read from Excel's international
            ' settings; the same check later picks the length conversion.
            objFormPassFail.bMetric = CBool(General.KitsApplication.International(Excel.XlApplicationInternational.xlMetric))

            objFormPassFail.bFL_NS_NC_Check = ThisWorkbook.bFL_NS_NC_Check
            objFormPassFail.SetPassfailParas(ThisWorkbook.m_Settings)

            ' The standards table is loaded only on first use; a failed load exits here, and the
            ' Finally still disposes the form.
            If iStandardCnt1 = 0 And iStandardCnt2 = 0 Then
                If LoadLTStandards(aStandardSet, iStandardCnt1, iStandardCnt2) = False Then
                    Exit Function
                End If
            End If

            objFormPassFail.SetStandards(aStandardSet, iStandardCnt1, iStandardCnt2, ThisWorkbook.m_Settings.PassFail.iStandardIndex)

            ' Formula 2 appears on the form as the simple limit mode; every other formula value
            ' clears it.
            If ThisWorkbook.m_Settings.PassFail.PassFailFormula = 2 Then
                objFormPassFail.bSimpleLimit = True
            Else
                objFormPassFail.bSimpleLimit = False
            End If

            objFormPassFail.Show()
            Application.DoEvents()
            If objFormPassFail.DialogResult <> DialogResult.Cancel Then
                ThisWorkbook.m_CableDetails.FibreCableLength = objFormPassFail.FibreLengthPara
                ThisWorkbook.m_CableDetails.KLengthUnit = objFormPassFail.KLengthUnit
                ThisWorkbook.m_CableDetails.TotalSplices = objFormPassFail.SpliceCount
                ThisWorkbook.m_CableDetails.NumberOfConnectors = objFormPassFail.ConnectorCount
                ThisWorkbook.m_CableDetails.NumberOfDevices = objFormPassFail.DeviceCount
                ThisWorkbook.m_CableDetails.FibreType = objFormPassFail.sFibreType
                ThisWorkbook.m_CableDetails.ConnectorTypeA = objFormPassFail.sConnectorTypeA
                ThisWorkbook.m_CableDetails.ConnectorTypeB = objFormPassFail.sConnectorTypeB
                ThisWorkbook.m_CableDetails.ReferenceCords = objFormPassFail.sReferenceCords
                ThisWorkbook.m_CableDetails.FibreCount = objFormPassFail.FibreCount
                ThisWorkbook.m_CableDetails.FibreIDStart1 = objFormPassFail.FibreIDStart1
                ThisWorkbook.m_CableDetails.FibreIDStart2 = objFormPassFail.FibreIDStart2
                ThisWorkbook.m_CableDetails.FibreIDConsecutive = objFormPassFail.FibreIDConsecutive
                ThisWorkbook.m_CableDetails.iChangeFL_NS_NC = objFormPassFail.iChangeFL_NS_NC
                ThisWorkbook.m_CableDetails.bChangeLengthUnit = objFormPassFail.bChangeLengthUnit
                objFormPassFail.SavePassfailParas(ThisWorkbook.m_Settings)
                'Do not change workbook pass/fail settings - use as is
                'Update the expected delay in the Cable Details
                If ThisWorkbook.m_Settings.PassFail.PassFailFormula = 0 Then

                    ' Only formula 0 computes a delay. The cable length is first turned into
                    ' metres: kilometres ×1000, metres as they are, miles ×1609.344 and feet
                    ' ×0.3048. Example: a metric 2 km cable gives 2000, and with a standard whose
                    ' PropagationDelay is 5.0 the stored delay is 10000.
                    If CBool(General.KitsApplication.International(Excel.XlApplicationInternational.xlMetric)) Then
                        If ThisWorkbook.m_CableDetails.KLengthUnit Then
                            dExpectedDelay = ThisWorkbook.m_CableDetails.FibreCableLength * 1000
                        Else
                            dExpectedDelay = ThisWorkbook.m_CableDetails.FibreCableLength
                        End If
                    Else
                        If ThisWorkbook.m_CableDetails.KLengthUnit Then
                            dExpectedDelay = ThisWorkbook.m_CableDetails.FibreCableLength * 1609.344
                        Else
                            dExpectedDelay = ThisWorkbook.m_CableDetails.FibreCableLength * 0.3048
                        End If
                    End If

                    ' A negative standard index means no standard is chosen, and the previous
                    ' PropagationDelay is kept.
                    If ThisWorkbook.m_Settings.PassFail.iStandardIndex >= 0 Then
                        ThisWorkbook.m_CableDetails.PropagationDelay = aStandardSet(ThisWorkbook.m_Settings.PassFail.iStandardIndex).PropagationDelay * dExpectedDelay
                    End If
                Else
                    ' Any formula other than 0 clears the delay.
                    ThisWorkbook.m_CableDetails.PropagationDelay = 0.0#
                End If


                ' The wavelength settings are saved and the check flag is set only after an
                ' accepted dialog.
                ThisWorkbook.m_hidden.SaveWavelengthSettings()
                ThisWorkbook.bFL_NS_NC_Check = True
            End If
            DoPassFailSetup = objFormPassFail.DialogResult

        Catch ex As Exception
            GerrorMessenger(ModNum, 11, ex.Message)
            DoPassFailSetup = DialogResult.Cancel
        Finally
            objFormPassFail.Dispose()
            If tidTheming IsNot Nothing Then tidTheming.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Edits manual entry protection. The password and the protect flag are reloaded from the
    ''' hidden store into m_Prefs before the form sees them, so the form shows the saved values. On
    ''' OK they are written back, with the flag as TRUE or FALSE text; errors are reported with code
    ''' 12.
    ''' </summary>
    Public Sub DoManualEntry()
        Dim tidTheming As EnableThemingInScope = Nothing
        'display setup dialog
        Try
            tidTheming = New EnableThemingInScope(True)
            objManualEntry = New frmManualEntry
            ThisWorkbook.m_Prefs.ManualEntryPassword = ThisWorkbook.m_hidden.GetVariable("Manual Entry Password")
            ThisWorkbook.m_Prefs.ProtectManualEntry = ThisWorkbook.m_hidden.IsTrue("Protect Manual Entry")

            objManualEntry.oSettings = ThisWorkbook.m_Prefs
            objManualEntry.Show()
            Application.DoEvents()

            If objManualEntry.DialogResult = DialogResult.OK Then
                ThisWorkbook.m_Prefs.ProtectManualEntry = objManualEntry.oSettings.ProtectManualEntry
                ThisWorkbook.m_Prefs.ManualEntryPassword = objManualEntry.oSettings.ManualEntryPassword

                'Save Preference Setings to the workbook
                ThisWorkbook.m_hidden.SetVariable("Protect Manual Entry", IIf(ThisWorkbook.m_Prefs.ProtectManualEntry = True, "TRUE", "FALSE"))
                ThisWorkbook.m_hidden.SetVariable("Manual Entry Password", ThisWorkbook.m_Prefs.ManualEntryPassword)
            End If

        Catch ex As Exception
            GerrorMessenger(ModNum, 12, ex.Message)

        Finally
            objManualEntry.Dispose()
            If tidTheming IsNot Nothing Then tidTheming.Dispose()
        End Try
    End Sub


    ''' <summary>
    ''' Edits the autotest receive wait. The stored value, read with 10 passed to GetVariable0, goes
    ''' through m_Prefs to the form and is saved back as text only on OK; errors use code 13.
    ''' </summary>
    Public Sub DoSetAutotestWait()
        Dim tidTheming As EnableThemingInScope = Nothing
        'display setup dialog

        Try
            tidTheming = New EnableThemingInScope(True)
            objAutotestWait = New frmAutotestWait

            ThisWorkbook.m_Prefs.AutotestWait = _
                ThisWorkbook.m_hidden.GetVariable0("Auto Test Receive Wait", 10)
            objAutotestWait.iAutotestWait = ThisWorkbook.m_Prefs.AutotestWait
            objAutotestWait.Show()
            Application.DoEvents()
            If objAutotestWait.DialogResult = DialogResult.OK Then
                ThisWorkbook.m_Prefs.AutotestWait = objAutotestWait.iAutotestWait
                ThisWorkbook.m_hidden.SetVariable("Auto Test Receive Wait", _
                    CStr(ThisWorkbook.m_Prefs.AutotestWait))
            End If

        Catch ex As Exception
            GerrorMessenger(ModNum, 13, ex.Message)

        Finally
            objAutotestWait.Dispose()
            If tidTheming IsNot Nothing Then tidTheming.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Edits the serial port preference the same way, reading "RS232 Port" with 1 passed to
    ''' GetVariable0. While the form is shown, its FindComPort events run the port search above;
    ''' errors use code 14.
    ''' </summary>
    Public Sub DoMeterPort()
        Dim tidTheming As EnableThemingInScope = Nothing
        'display setup dialog
        Try
            tidTheming = New EnableThemingInScope(True)
            objMeterPort = New frmMeterPort
            ThisWorkbook.m_Prefs.SerialPort = _
                ThisWorkbook.m_hidden.GetVariable0("RS232 Port", 1)
            objMeterPort.iSerialPort = ThisWorkbook.m_Prefs.SerialPort

            objMeterPort.Show()
            Application.DoEvents()
            If objMeterPort.DialogResult = DialogResult.OK Then
                ThisWorkbook.m_Prefs.SerialPort = objMeterPort.iSerialPort
                ThisWorkbook.m_hidden.SetVariable("RS232 Port", CStr(ThisWorkbook.m_Prefs.SerialPort))
            End If

        Catch ex As Exception
            GerrorMessenger(ModNum, 14, ex.Message)

        Finally
            objMeterPort.Dispose()
            If tidTheming IsNot Nothing Then tidTheming.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Sets a meter reference and returns at once when the meter has no link. For each workbook
    ''' wavelength it switches the meter to that wavelength and records its power, so the dialog
    ''' shows one reading per wavelength and the meter is left on the last one. A Yes or OK result
    ''' then applies the chosen wavelength and reference to the meter; errors use code 15.
    ''' </summary>
    Public Sub DoSetReference()
        Dim tidTheming As EnableThemingInScope = Nothing
        Dim dlgRef As frmReference = Nothing
        Dim kn As Integer
        If Not ThisWorkbook.m_tester.netMeter.LinkState() Then
            Exit Sub
        End If

        Dim RefData As ReferenceSetupSettings
        'display setup dialog
        Try
            tidTheming = New EnableThemingInScope(True)
            RefData = New ReferenceSetupSettings
            'Fill displayed data from current workbook settings
            'Does not fill current meter settings
            For kn = 0 To ThisWorkbook.m_Settings.NumOfWavelength - 1
                RefData.Wavelength(kn) = ThisWorkbook.m_Settings.Wavelength(kn)
                ThisWorkbook.m_tester.netMeter.Wavelength(RefData.Wavelength(kn))
                RefData.Reading(kn) = ThisWorkbook.m_tester.netMeter.Power
            Next

            dlgRef = New frmReference
            dlgRef.SetReferenceSet(ThisWorkbook.m_Settings.NumOfWavelength, RefData)
            dlgRef.Show()
            Application.DoEvents()
            If dlgRef.DialogResult = DialogResult.Yes Or dlgRef.DialogResult = DialogResult.OK Then
                ThisWorkbook.m_tester.netMeter.Wavelength(dlgRef.Lambda)
                ThisWorkbook.m_tester.netMeter.Reference(dlgRef.Reference)
            End If

        Catch ex As Exception
            GerrorMessenger(ModNum, 15, ex.Message)

        Finally
            RefData = Nothing
            dlgRef.Dispose()
            If tidTheming IsNot Nothing Then tidTheming.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Runs the memory download dialog. Its inputs come from the meter's memory count and the cable
    ''' details, and its outputs go back through the ByRef parameters only when the result is not
    ''' Cancel. While the form is shown, its events run MemConvertToNo, MemInspectCell and
    ''' DownloadOverwrite above. Errors use code 16 and return Cancel.
    ''' </summary>
    Public Function DoMemoryDownload(ByRef MemoryStartIndex As Integer, _
    ByRef MemOrgType As Integer, ByRef FibreCount As Integer, _
    ByRef FibreStartIndex As Integer, _
    ByRef dlSelection As WelsaNix.DownloadSettings, _
    ByRef FieldOverwrite As Boolean) As DialogResult
        Dim tidTheming As EnableThemingInScope = Nothing
        Dim FibreIDOffset As Integer
        DoMemoryDownload = DialogResult.Cancel
        'display setup dialog
        Try
            UIFormProgress.Show()
            tidTheming = New EnableThemingInScope(True)
            objMemoryForm = New frmMemoryDownload
            objMemoryForm.MemoryCount = ThisWorkbook.m_tester.netMeter.MemCount
            objMemoryForm.DefaultFibreCount = ThisWorkbook.m_CableDetails.FibreCount
            ' The first fibre ID is reduced by NumFilter to the offset the form counts from; a
            ' result of 0 is replaced by 1, so the form never starts below 1.
            FibreIDOffset = NumFilter(ThisWorkbook.m_CableDetails.FibreIDStart1)
            If FibreIDOffset = 0 Then FibreIDOffset = 1
            objMemoryForm.FibreStartIndex = FibreIDOffset
            objMemoryForm.FirmwareVersion = ThisWorkbook.m_hidden.GetVariable("Firmware Version")
            objMemoryForm.SetWavelengthSet(ThisWorkbook.m_Settings)

            objMemoryForm.Show()
            Application.DoEvents()
            If objMemoryForm.DialogResult <> DialogResult.Cancel Then
                MemoryStartIndex = objMemoryForm.MemoryStartIndex
                MemOrgType = objMemoryForm.MemOrgType
                FibreCount = objMemoryForm.FibreCount
                ' Turns the form's fibre number back into a 1-based position from the first fibre:
                ' with an offset of 5 and a form value of 7, the caller gets 3.
                FibreStartIndex = objMemoryForm.FibreStartIndex - FibreIDOffset + 1
                FieldOverwrite = objMemoryForm.FieldOverwrite
                objMemoryForm.GetWavelengthSet(dlSelection)
            End If
            DoMemoryDownload = objMemoryForm.DialogResult
        Catch ex As Exception
            GerrorMessenger(ModNum, 16, ex.Message)
            DoMemoryDownload = DialogResult.Cancel
        Finally
            objMemoryForm.Dispose()
            If tidTheming IsNot Nothing Then tidTheming.Dispose()
            RestoreCursor()
        End Try
    End Function

    ''' <summary>
    ''' Runs the new report dialog, giving it the current wavelengths and the workbook's sheet
    ''' names. NRParas is filled from the form only on OK; errors use code 17 and return Cancel.
    ''' </summary>
    Public Function DoNewReport(ByRef NRParas As NRConfigData, ByVal iWhere As Integer) As DialogResult
        Dim tidTheming As EnableThemingInScope = Nothing
        Dim sh As Excel.Worksheet
        ' Sized below with room for at least 31 sheet names.
        Dim shName() As String
        Dim Scnt As Integer = 0
        'display setup dialog
        Try
            tidTheming = New EnableThemingInScope(True)
            objNewReport = New frmNewReport
            ' An empty schema path is replaced by the default schema in the document folder before
            ' the form sees it.
            If NRParas.sXSDPath = "" Then
                NRParas.sXSDPath = KITSAppDocPath & "KitsXml40.xsd"
            End If
            objNewReport.SetParas(NRParas, ThisWorkbook.m_Settings.NumOfWavelength, ThisWorkbook.m_Settings.Wavelength)
            ReDim shName(Math.Max(30, General.KitsWorkbook.Worksheets.Count - 1))
            For Each sh In General.KitsWorkbook.Worksheets
                ' When iWhere is 2, the sheet named in NRParas.sShtName is left out of the list;
                ' Scnt counts only the names actually added and tells the form how many slots are
                ' in use.
                If Not (sh.Name = NRParas.sShtName And iWhere = 2) Then
                    shName(Scnt) = sh.Name
                    Scnt += 1
                End If
            Next
            objNewReport.SetShtNames(shName, Scnt)
            objNewReport.Show()
            Application.DoEvents()
            If objNewReport.DialogResult = DialogResult.OK Then
                objNewReport.GetParas(NRParas)
            End If
            DoNewReport = objNewReport.DialogResult
        Catch ex As Exception
            GerrorMessenger(ModNum, 17, ex.Message)
            DoNewReport = DialogResult.Cancel
        Finally
            objNewReport.Dispose()
            If tidTheming IsNot Nothing Then tidTheming.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Lets the user choose two wavelengths from the workbook settings. The ByRef values go in as
    ''' the current choice and change only on OK; errors use code 18 and return Cancel.
    ''' </summary>
    Public Function DoLTSelectWLSetup(ByRef iWavelen1 As Integer, ByRef iWavelen2 As Integer) As DialogResult
        Dim tidTheming As EnableThemingInScope = Nothing
        'display setup dialog
        Try
            tidTheming = New EnableThemingInScope(True)
            objSelectWL = New frmSelectWL
            objSelectWL.Wavelength1 = iWavelen1
            objSelectWL.Wavelength2 = iWavelen2
            objSelectWL.SetWavelengths(ThisWorkbook.m_Settings)

            objSelectWL.Show()
            Application.DoEvents()
            If objSelectWL.DialogResult = DialogResult.OK Then
                iWavelen1 = objSelectWL.Wavelength1
                iWavelen2 = objSelectWL.Wavelength2
            End If
            DoLTSelectWLSetup = objSelectWL.DialogResult
        Catch ex As Exception
            GerrorMessenger(ModNum, 18, ex.Message)
            DoLTSelectWLSetup = DialogResult.Cancel
        Finally
            objSelectWL.Dispose()
            If tidTheming IsNot Nothing Then tidTheming.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Asks how to merge a stored report into the current one. The form sees the current and stored
    ''' job number, date and terminal names, plus the test directions and CSV type. The six ByRef
    ''' merge options are set only when the result is not Cancel, so on Cancel the caller's values
    ''' stay as passed; errors use code 19.
    ''' </summary>
    Public Function DoMergeReport(ByVal CurrentJobNo As String, _
    ByVal CurrentDate As String, ByVal StoredJobNo As String, _
    ByVal StoredDate As String, _
    ByVal StoredATerminalName As String, _
    ByVal StoredBTerminalName As String, _
    ByRef MergeJobDetails As Boolean, _
    ByRef MergeParameters As Boolean, _
    ByRef MergeMappingDirect As Boolean, _
    ByRef MergeDataSelection As Integer, _
    ByRef MergeORLSelection As Integer, _
    ByRef MergeOverwrite As Boolean) As DialogResult
        Dim tidTheming As EnableThemingInScope = Nothing
        Dim dlgReport As frmReportMerge = Nothing
        'display setup dialog
        Try
            tidTheming = New EnableThemingInScope(True)
            dlgReport = New frmReportMerge
            dlgReport.CurrentJobNo = CurrentJobNo
            dlgReport.CurrentDate = CurrentDate
            dlgReport.CurrentATerminalName = ThisWorkbook.m_Settings.TerminalA.TerminalName
            dlgReport.CurrentBTerminalName = ThisWorkbook.m_Settings.TerminalB.TerminalName
            dlgReport.StoredJobNo = StoredJobNo
            dlgReport.StoredDate = StoredDate
            dlgReport.StoredATerminalName = StoredATerminalName
            dlgReport.StoredBTerminalName = StoredBTerminalName
            dlgReport.TestDirections = ThisWorkbook.m_Settings.TestDirections
            dlgReport.iCSVFileType = t_CsvType
            dlgReport.Show()
            Application.DoEvents()
            If dlgReport.DialogResult <> DialogResult.Cancel Then
                'get most recent data
                MergeJobDetails = dlgReport.MergeJobDetails
                MergeParameters = dlgReport.MergeParameters
                MergeOverwrite = dlgReport.MergeOverwrite
                MergeMappingDirect = dlgReport.MergeMappingDirect
                MergeDataSelection = dlgReport.MergeDataSelection
                MergeORLSelection = dlgReport.MergeORLSelection
            End If
            DoMergeReport = dlgReport.DialogResult
        Catch ex As Exception
            GerrorMessenger(ModNum, 19, ex.Message)
            DoMergeReport = DialogResult.Cancel
        Finally
            dlgReport.Dispose()
            If tidTheming IsNot Nothing Then tidTheming.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Startup dialog callback that chains test setup and pass/fail setup as a small state machine
    ''' starting at state 2. A test setup OK moves to state 3, and any other result ends the loop. A
    ''' pass/fail OK or Cancel ends it, setting bUseDlgPara for a new workbook; Retry goes back to
    ''' test setup, and anything else ends it. Result carries the last dialog's result back to the
    ''' raising form.
    ''' </summary>
    Private Sub StartupSetups(ByRef Result As System.Windows.Forms.DialogResult) Handles dlgnew.StartupSetups
        Dim State As Integer = 2

        Do
            Select Case State
                Case 2
                    Result = DoTestSetup()
                    Select Case Result
                        Case DialogResult.Cancel
                            Exit Do
                        Case DialogResult.OK
                            State = 3
                        Case Else
                            Exit Do
                    End Select

                Case 3
                    Result = DoPassFailSetup()
                    Select Case Result
                        Case DialogResult.OK, DialogResult.Cancel
                            If ThisWorkbook.bIsNewKITS = True Then
                                ThisWorkbook.bUseDlgPara = True
                            End If
                            Exit Do
                        Case DialogResult.Retry
                            State = 2
                        Case DialogResult.Abort
                            Exit Do
                        Case Else
                            Exit Do
                    End Select


                Case Else
                    Exit Do
            End Select


        Loop
    End Sub

    ''' <summary>
    ''' Pass/fail form callback that fills a built-in fallback standard: connector losses of 0.3, a
    ''' splice loss of 0.1, no ORL loss, a maximum length of 1000 and a PropagationDelay of 5.0. It
    ''' sets one wavelength entry of 1300 with 3.0 loss per km and no maximum loss. Only entry 0 of
    ''' WavelengLoss is written, so that array must already hold at least one element.
    ''' </summary>
    Friend Sub getdefaultstandard(ByRef stnd As LTStandards) Handles objFormPassFail.GetDefaultStandard
        Dim kn As Integer
        With stnd
            .Num = 1
            .StandardName = "KITS Default Setting"
            .IssueNo = "1000"
            .AvePassFailIL = False
            .ConnectorLoss1 = 0.3
            .ConnectorLossOther = 0.3
            .SpliceLoss = 0.1
            .ORLLoss = 0.0#
            .Uncertainty = ""
            .MaxLength = 1000.0#
            .PropagationDelay = 5.0#
            kn = 0
            .WavelengLoss(kn).Wavelength = 1300
            .WavelengLoss(kn).LossPerKm = 3.0#
            .WavelengLoss(kn).MaxLoss = 0.0#
        End With
    End Sub

    ''' <summary>
    ''' Returns a standard by index, or a new empty LTStandards when the index is negative, when the
    ''' table can't be loaded, or when the index is not below iStandardCnt2. The table is loaded on
    ''' first use, as in DoPassFailSetup.
    ''' </summary>
    Public Function GetStandard(ByVal iIndex As Integer) As LTStandards
        GetStandard = New LTStandards
        If iIndex < 0 Then Exit Function
        If iStandardCnt1 = 0 And iStandardCnt2 = 0 Then
            If Not LoadLTStandards(aStandardSet, iStandardCnt1, iStandardCnt2) Then
                Exit Function
            End If
        End If
        If iIndex >= iStandardCnt2 Then Exit Function
        GetStandard = aStandardSet(iIndex)
    End Function

    ''' <summary>
    ''' Maps exactly 850 or 1300 to "MM" and every other value, including near values such as 1310,
    ''' to "SM".
    ''' </summary>
    Private Function GetFibreMode(ByVal dWave As Double) As String
        'Function to change a wavelength value to fibre type for standard library access.
        Select Case dWave
            Case 850.0#, 1300.0#
                GetFibreMode = "MM"
            Case Else
                GetFibreMode = "SM"
        End Select
    End Function

End Class
End Namespace
