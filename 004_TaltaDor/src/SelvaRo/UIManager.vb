' Drives the add-in's setup and data-transfer dialogs, and every dialog follows the same pattern.
' It opens a theming scope, builds the form and loads it from the shared m_Settings,
' m_CableDetails or m_Prefs state or from the connected meter. It then shows the form and copies
' values back only when the result allows it. Forms that raise events are held in WithEvents
' fields, so while they are open their requests for meter access reach the private handlers here,
' which forward them to m_tester. The startup form chains test setup and pass/fail setup through
' the StartupSetups handler, and the loss-test standards are loaded on first use and then shared
' by DoPassFailSetup and GetStandard. Errors go to GerrorMessenger with this module's number and a
' per-method code, and most functions then answer Cancel.
Option Explicit On 

Imports Extensibility

Imports Microsoft.Office.Interop
Imports Microsoft.Office.Core
Imports Microsoft.Vbe.Interop

Imports LanreLix

Imports LorraTra
Imports LorraTra.My.Resources

Namespace SelvaRo
''' <summary>
''' Holds the startup mode flags and a lazily loaded table of loss-test standards; each dialog
''' method disposes its form and theming scope in Finally, so an error does not leave them open.
''' </summary>
Public Class UIManager

    '------------------------------------------------------------------------
    '------module constants
    Private Const ModNum As Int32 = 69

    '------ wavelen groups
    Dim aStandardSet() As LorraTra.LTStandards
    ''' <summary>
    ''' aStandardSet and these two counts form a cache filled by LoadLTStandards; both counts at
    ''' zero is the test for "still has to be loaded", which DoPassFailSetup and GetStandard both
    ''' use.
    ''' </summary>
    Dim iStandardCnt1 As Int32 = 0
    Dim iStandardCnt2 As Int32 = 0

    '------------------------------------------------------------------------
    '------ Form objects 
    Public bLossTesting As Boolean
    ''' <summary>
    ''' Mode flags filled by StartupDlg from the startup form after OK; they keep their previous
    ''' values when that form is not accepted.
    ''' </summary>
    Public bDataLogging As Boolean
    Public bLabelPrinting As Boolean
    Public bMeterReading As Boolean
    Public bMeterDump As Boolean

    ''' <summary>
    ''' These four forms raise events, so they are held WithEvents and the Handles clauses below
    ''' fire for whichever form the field currently holds; each Do method reassigns its field when
    ''' it opens a dialog.
    ''' </summary>
    Private WithEvents dlgnew As frmDlgNew
    Private WithEvents objMemoryForm As frmMemoryDownload
    Private WithEvents objFormPassFail As frmPassFailSetup
    Private WithEvents objMeterPort As frmMeterPort
    ''' <summary>
    ''' Forms whose events are not handled here are kept in plain fields.
    ''' </summary>
    Dim objSelectWL As frmSelectWL
    Dim objManualEntry As frmManualEntry
    Dim objAutotestWait As frmAutotestWait
    Dim objNewReport As frmNewReport


    ''' <summary>
    ''' Answers the startup form's request to scan for the meter: m_tester connects with True, 0 and
    ''' 9600 as arguments, and the port it settled on is handed back to the form.
    ''' </summary>
    Private Sub MeterScan() Handles dlgnew.MeterScan
        m_tester.ConnectnetMeter(True, 0, 9600)
        dlgnew.iMeterPort = m_tester.m_MeterPort
    End Sub

    ''' <summary>
    ''' Converts a memory index into display text through m_tester and asks the memory form to
    ''' refresh with mode 1; a failure is reported here rather than passed back to the form.
    ''' </summary>
    Private Sub MemConvertToNo(ByVal MemoryStartIndex As Long) Handles objMemoryForm.MemConvertToNo
        Try
            objMemoryForm.MemoryStartText = m_tester.MemConvertToNo(MemoryStartIndex)
            objMemoryForm.UpdateMemoryDownload(1)
        Catch ex As Exception
            GerrorMessenger(ModNum, 1, ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Lets the memory form ask whether data already exists in the target range; the answer goes
    ''' back through the ByRef iDataExists argument, which the form reads after raising the event.
    ''' </summary>
    Private Sub DownloadOverwrite(ByRef iDataExists As Int32, ByVal MemoryStartIndex As Int32, ByVal FibreCount As Int32, ByVal FibreStartIndex As Int32, ByVal dlSelection As LorraTra.DownloadSettings) Handles objMemoryForm.DownloadOverwrite
        iDataExists = CheckDataExist(MemoryStartIndex, FibreCount, FibreStartIndex, dlSelection)
    End Sub


    Private Sub MemInspectCell(ByVal memIdx As Long) Handles objMemoryForm.MemInspectCell
        ' Filled by m_tester.MemInspectCell through its second argument.
        Dim iMemOrgType As Int32

        Try
            ' When the inspection returns False the form is left unchanged and no refresh is
            ' requested; otherwise the organisation type is passed over and the form refreshes
            ' with mode 2.
            If m_tester.MemInspectCell(memIdx, iMemOrgType) = False Then
                Exit Sub
            Else
                objMemoryForm.MemOrgType = iMemOrgType
                objMemoryForm.UpdateMemoryDownload(2)
            End If
        Catch ex As Exception
            GerrorMessenger(ModNum, 2, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Maps the port number shown in the meter-port form to the value m_tester takes: 0 and 1 both
    ''' map to 0, and higher values drop by one, so 4 becomes 3.
    ''' </summary>
    Private Sub FindComPort(ByVal PortNo As Int16) Handles objMeterPort.FindComPort
        If PortNo = 0 Then
            m_tester.ConnectnetMeter(False, 0, 9600)
        ElseIf PortNo = 1 Then
            m_tester.ConnectnetMeter(False, 0, 9600)
        Else
            m_tester.ConnectnetMeter(False, PortNo - 1S, 9600)
        End If

        ' PortNo is reused for the reverse mapping: a reported 100 shows as 1, any positive value
        ' rises by one (3 shows as 4), and 0 or below is passed on unchanged.
        PortNo = m_tester.m_MeterPort
        If PortNo = 100S Then
            PortNo = 1
        ElseIf PortNo > 0S Then
            PortNo = PortNo + 1S
        End If
        ' When m_tester has switched to offline working, the form is told so instead of being
        ' given a port.
        If m_tester.WorkOffline = True Then
            objMeterPort.WorkOffline = True
        Else
            objMeterPort.UpdateComFind(CInt(PortNo))
        End If
    End Sub

    '------------------------------------------------------------------------
    '------changes handled by this sub
    '------1. assign test ON/OFF modes
    Public Function StartupDlg() As DialogResult
        ' The startup form is seeded with the current meter port, so MeterScan and the form start
        ' from the same value.
        dlgnew = New frmDlgNew
        dlgnew.iMeterPort = m_tester.m_MeterPort

        If dlgnew.ShowDialog() = Windows.Forms.DialogResult.OK Then

            bLossTesting = dlgnew.LossTesting
            bDataLogging = dlgnew.DataLogging
            bLabelPrinting = dlgnew.LabelPrinting
            bMeterReading = dlgnew.MeterReading
            bMeterDump = dlgnew.MeterDump

            ' If none of loss testing, data logging, meter dump or label printing was chosen,
            ' meter reading is switched on, so accepting with nothing ticked still leaves one mode
            ' active.
            If bLossTesting = False And bDataLogging = False And bMeterDump = False And bLabelPrinting = False Then
                bMeterReading = True
            End If
        End If

        ' The result is read before Dispose releases the form.
        StartupDlg = dlgnew.DialogResult
        dlgnew.Dispose()

    End Function

    ''' <summary>
    ''' Edits the two terminal names and the displayed character count kept in m_Settings.
    ''' </summary>
    Public Function DoTerminalIDNames() As DialogResult
        '-----------------------------------------------------------------------
        '----- get the various set-ups

        Dim frmTerminalIdNames1 As frmTerminalIdNames = Nothing
        Dim theming As EnableThemingInScope = Nothing
        ' Every dialog is shown inside an EnableThemingInScope, which the Finally block disposes
        ' together with the form.
        Try
            theming = New EnableThemingInScope(True)
            frmTerminalIdNames1 = New frmTerminalIdNames

            frmTerminalIdNames1.TerminalAName = m_Settings.TerminalA.TerminalName
            frmTerminalIdNames1.TerminalBName = m_Settings.TerminalB.TerminalName
            frmTerminalIdNames1.NumCharDisplay = m_Settings.NumCharDisplay

            ' DialogResult is read as soon as Show and DoEvents return; any result other than
            ' Cancel commits the names and the character count.
            frmTerminalIdNames1.Show()
            Application.DoEvents()

            If Not frmTerminalIdNames1.DialogResult = Windows.Forms.DialogResult.Cancel Then
                m_Settings.TerminalA.TerminalName = frmTerminalIdNames1.TerminalAName
                m_Settings.TerminalB.TerminalName = frmTerminalIdNames1.TerminalBName

                m_Settings.NumCharDisplay = frmTerminalIdNames1.NumCharDisplay


            End If
            DoTerminalIDNames = frmTerminalIdNames1.DialogResult

        Catch ex As Exception
            ' On an error the caller sees Cancel, even if some settings were already written.
            GerrorMessenger(ModNum, 3, ex.Message)
            DoTerminalIDNames = Windows.Forms.DialogResult.Cancel
        Finally
            'Important to dispose
            frmTerminalIdNames1.Dispose()
            If theming IsNot Nothing Then
                theming.Dispose()
            End If
        End Try
    End Function

    Public Function DoConnectError() As DialogResult
        '-----------------------------------------------------------------------
        '----- get the various set-ups

        Dim frmConnectError1 As frmConnectError = Nothing
        Dim theming As EnableThemingInScope = Nothing
        ' Preset to Abort so that an exception, whose handler only reports it, still returns
        ' Abort.
        DoConnectError = Windows.Forms.DialogResult.Abort
        Try
            theming = New EnableThemingInScope(True)
            frmConnectError1 = New frmConnectError

            frmConnectError1.Show()
            Application.DoEvents()

            DoConnectError = frmConnectError1.DialogResult


        Catch ex As Exception
            GerrorMessenger(ModNum, 4, ex.Message)
        Finally
            'Important to dispose
            frmConnectError1.Dispose()
            If theming IsNot Nothing Then
                theming.Dispose()
            End If
        End Try
    End Function


    ''' <summary>
    ''' Shows the test setup form with source, meter and sheet wavelengths. Unless the user cancels,
    ''' it writes the chosen options and wavelength set into m_Settings and carries pass/fail
    ''' entries across for wavelengths that stay.
    ''' </summary>
    Public Function DoTestSetup() As DialogResult
        Dim ND As TestSetupSettings
        Dim theming As EnableThemingInScope = Nothing

        ' i, j and k index wavelength lists; UB receives the number of wavelengths the form
        ' returns.
        Dim i, j, k As Int32
        Dim UB As Int32

        Dim MeterWavelen() As Double
        Dim cntWavelen As Int32

        ' Snapshot of the sheet's wavelengths taken before they are overwritten; it assumes no
        ' more than five are configured.
        Const MAX_ALLOWED_WL As Int32 = 5
        Dim TestSetupSheet(MAX_ALLOWED_WL - 1) As Double
        Dim SavedPassFail As PassFailSettingData

        Dim frmTestSetup1 As frmTestSetup = Nothing

        ND = New TestSetupSettings

        DoTestSetup = Windows.Forms.DialogResult.Cancel
        Try
            theming = New EnableThemingInScope(True)
            ' A progress form stays visible while the meter is queried and is hidden in Finally.
            UIFormProgress.Show()

            frmTestSetup1 = New frmTestSetup

            frmTestSetup1.TestDirections = m_Settings.TestDirections
            frmTestSetup1.RefLocation = m_Settings.RefLocation
            frmTestSetup1.ConnectedMeter = m_Settings.ConnectedMeter
            frmTestSetup1.UseLossReading = m_Settings.UseLossReading
            frmTestSetup1.UseORLReading = m_Settings.UseORLReading
            frmTestSetup1.UseReference = m_Settings.UseReference
            frmTestSetup1.EnableRemoteHold = m_Settings.EnableRemoteHold
            frmTestSetup1.KeepSourceOn = m_Settings.KeepSourceOn

            ' Starting with a one-element array means MeterWavelen is never Nothing when the meter
            ' reports no wavelengths.
            ReDim MeterWavelen(0)

            ' Source wavelengths come from the meter's devices when DoDlgSetup is True and from
            ' the saved sheet settings otherwise; cntWavelen tells the form how many ND.Wavelength
            ' entries are valid.
            If LorraTra.General.DoDlgSetup = True Then

                cntWavelen = m_tester.netMeter.DeviceCount
                For i = 0 To cntWavelen - 1
                    ND.Wavelength(i) = CInt(m_tester.netMeter.DeviceWavelength(CByte(i)))
                Next
            Else
                cntWavelen = m_Settings.NumOfWavelength
                For i = 0 To cntWavelen - 1
                    ND.Wavelength(i) = m_Settings.Wavelength(i)
                Next
            End If

            frmTestSetup1.SetSourceWavelength(cntWavelen, ND)  ' transfer saved source wavelengths 


            'Use netMeter procedures to obtain Meter's wavelength settings

            If m_tester.netMeter.LinkState Then
                ' The meter's wavelength list is 1-based, so entry i+1 is stored at index i; a
                ' count of 0 keeps the one-element array from above.
                cntWavelen = m_tester.netMeter.NumberOfWavelengths()
                If cntWavelen >= 1 Then

                    ReDim MeterWavelen(cntWavelen)
                    For i = 0 To cntWavelen - 1
                        MeterWavelen(i) = m_tester.netMeter.Wavelength(CByte(i + 1))
                    Next
                End If

            Else
                ' Without a meter link the form is offered a fixed list of wavelengths instead.
                cntWavelen = FillDefaultWL(MeterWavelen)
            End If

            frmTestSetup1.SetMeterWavelength(cntWavelen, MeterWavelen)
            ' The form now holds three lists: source wavelengths, meter wavelengths and the
            ' sheet's current wavelengths.
            frmTestSetup1.SetSheetWavelength(m_Settings.NumOfWavelength, m_Settings.Wavelength)

            frmTestSetup1.Show()
            Application.DoEvents()

            If Not frmTestSetup1.DialogResult = Windows.Forms.DialogResult.Cancel Then
                m_Settings.TestDirections = frmTestSetup1.TestDirections
                m_Settings.RefLocation = frmTestSetup1.RefLocation
                m_Settings.ConnectedMeter = frmTestSetup1.ConnectedMeter
                m_Settings.UseLossReading = frmTestSetup1.UseLossReading
                m_Settings.UseReference = frmTestSetup1.UseReference
                m_Settings.UseORLReading = frmTestSetup1.UseORLReading
                m_Settings.EnableRemoteHold = frmTestSetup1.EnableRemoteHold
                m_Settings.KeepSourceOn = frmTestSetup1.KeepSourceOn

                m_Settings.PassFail.WavelengthsChanged = frmTestSetup1.WavelengthsChanged

                ' ND now holds the chosen wavelengths and UB their count.
                frmTestSetup1.GetWavelengthSet(ND, UB)
                ' The old wavelengths and their pass/fail entries are copied first, because the
                ' loop below overwrites m_Settings.Wavelength and PassFail.WL in place while it
                ' still searches the old values.
                ReDim SavedPassFail.WL(m_Settings.NumOfWavelength)

                For k = 0 To m_Settings.NumOfWavelength - 1
                    TestSetupSheet(k) = m_Settings.Wavelength(k)
                    SavedPassFail.WL(k) = m_Settings.PassFail.WL(k)
                Next

                ' Each new wavelength keeps its old pass/fail entry if it was already configured
                ' and otherwise gets a fresh one. For example, with old 850,1300 and new
                ' 1300,1550, 1300 is found at old index 1 and its entry moves to index 0, while
                ' 1550 is not found, so m_hidden.FillPassFailSettingWL builds its entry.
                For i = 0 To UB - 1
                    m_Settings.Wavelength(i) = ND.Wavelength(i)
                    j = -1
                    For k = 0 To m_Settings.NumOfWavelength - 1
                        If ND.Wavelength(i) = TestSetupSheet(k) Then
                            j = k
                            Exit For
                        End If
                    Next k

                    If j >= 0 Then
                        m_Settings.PassFail.WL(i) = SavedPassFail.WL(j)
                    Else
                        m_Settings.PassFail.WL(i) = m_hidden.FillPassFailSettingWL(m_Settings.Wavelength(i))
                    End If
                Next i
                ' The count is updated last because the inner loop above still searches the old
                ' NumOfWavelength entries.
                m_Settings.NumOfWavelength = UB
            End If


            DoTestSetup = frmTestSetup1.DialogResult

        Catch ex As Exception
            GerrorMessenger(ModNum, 5, ex.Message)
            ' On the error path the cursor is restored before the caller is told Cancel.
            Call RestoreCursor()
            DoTestSetup = Windows.Forms.DialogResult.Cancel
        Finally
            'Important to dispose
            ND = Nothing
            frmTestSetup1.Dispose()
            If theming IsNot Nothing Then
                theming.Dispose()
            End If
            UIFormProgress.Hide()
        End Try
    End Function


    ''' <summary>
    ''' Fills MeterWavelen with a fixed list of 34 wavelengths at indices 0 to 33 and returns 34 as
    ''' the count; ReDim with UB 34 allocates 35 slots, so the last slot stays 0 and lies outside
    ''' the returned count.
    ''' </summary>
    Private Function FillDefaultWL(ByRef MeterWavelen() As Double) As Integer

        Dim UB As Int32 = 34
        ReDim MeterWavelen(UB)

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

        FillDefaultWL = UB

    End Function

    '------------------------------------------------------------------------
    '------changes handled by this sub
    '------1. display new low/high limits to passfail boxes
    'iTab = default tab, from 0
    Public Function DoPassFailSetup(ByVal iTab As Int32) As DialogResult
        ' Cable length converted to metres, used only for the propagation delay.
        Dim fvalCableLength As Double
        Dim theming As EnableThemingInScope = Nothing

        Try
            theming = New EnableThemingInScope(True)
            ' Every cable detail is copied into the form here and copied back only after a result
            ' other than Cancel.
            objFormPassFail = New frmPassFailSetup

            objFormPassFail.FibreLength = m_CableDetails.FibreCableLength
            objFormPassFail.LengthUnit = m_CableDetails.LengthUnit
            objFormPassFail.SpliceCount = m_CableDetails.TotalSplices
            objFormPassFail.ConnectorCount = m_CableDetails.NumberOfConnectors
            objFormPassFail.DeviceCount = m_CableDetails.NumberOfDevices

            objFormPassFail.sFibreType = m_CableDetails.FibreType
            objFormPassFail.sConnectorTypeA = m_CableDetails.ConnectorTypeA
            objFormPassFail.sConnectorTypeB = m_CableDetails.ConnectorTypeB
            objFormPassFail.sReferenceMethod = m_CableDetails.ReferenceMethod

            objFormPassFail.FibreCount = m_CableDetails.FibreCount
            objFormPassFail.FibreIDStart1 = m_CableDetails.FibreIDStart1
            objFormPassFail.FibreIDStart2 = m_CableDetails.FibreIDStart2
            objFormPassFail.FibreIDConsecutive = m_CableDetails.FibreIDConsecutive

            ' Tells the form whether the host Excel uses metric units, from
            ' Application.International(xlMetric).
            objFormPassFail.bMetric = KitsApplication.International(Excel.XlApplicationInternational.xlMetric)
            objFormPassFail.SetPassfailParas(m_Settings)

            ' from newest KITS
            If iStandardCnt1 = 0 And iStandardCnt2 = 0 Then
                ' The standards are loaded only while neither count is set. If loading fails the
                ' function leaves early, the Finally block still disposes the form and theming
                ' scope, and the caller gets DialogResult's default value None rather than Cancel.
                If LoadLTStandards(aStandardSet, iStandardCnt1, iStandardCnt2) = False Then
                    Exit Function
                End If
            End If

            ' The form receives the cached standards and the standard index currently held in the
            ' pass/fail settings.
            objFormPassFail.SetStandards(aStandardSet, iStandardCnt1, iStandardCnt2, m_Settings.PassFail.iStandardIndex)
            ' iTab picks the tab shown first; StartupSetups passes 1.
            objFormPassFail.Show(iTab)
            Application.DoEvents()

            If Not objFormPassFail.DialogResult = Windows.Forms.DialogResult.Cancel Then

                m_CableDetails.FibreCableLength = objFormPassFail.FibreLength
                m_CableDetails.LengthUnit = objFormPassFail.LengthUnit

                m_CableDetails.TotalSplices = objFormPassFail.SpliceCount
                m_CableDetails.NumberOfConnectors = objFormPassFail.ConnectorCount
                m_CableDetails.NumberOfDevices = objFormPassFail.DeviceCount

                m_CableDetails.FibreType = objFormPassFail.sFibreType
                m_CableDetails.ConnectorTypeA = objFormPassFail.sConnectorTypeA
                m_CableDetails.ConnectorTypeB = objFormPassFail.sConnectorTypeB
                m_CableDetails.ReferenceMethod = objFormPassFail.sReferenceMethod

                m_CableDetails.FibreCount = objFormPassFail.FibreCount
                m_CableDetails.FibreIDStart1 = objFormPassFail.FibreIDStart1
                m_CableDetails.FibreIDStart2 = objFormPassFail.FibreIDStart2
                m_CableDetails.FibreIDConsecutive = objFormPassFail.FibreIDConsecutive
                objFormPassFail.SavePassfailParas(m_Settings)

                ' Only the APIDelay formula keeps a propagation delay; any other formula resets it
                ' to 0.
                If m_Settings.PassFail.PassFailFormula = Formula.APIDelay Then
                    ' The length is brought to metres. In metric units it is multiplied by 1000
                    ' when LengthUnit is True (2.5 becomes 2500) and used as is otherwise. In
                    ' other units it is multiplied by 1609.344 (metres per mile) when LengthUnit
                    ' is True and by 0.3048 (metres per foot) otherwise.
                    If KitsApplication.International(Excel.XlApplicationInternational.xlMetric) = True Then
                        If m_CableDetails.LengthUnit = True Then
                            fvalCableLength = m_CableDetails.FibreCableLength * 1000  '1000m
                        Else
                            fvalCableLength = m_CableDetails.FibreCableLength
                        End If
                    Else
                        If m_CableDetails.LengthUnit = True Then
                            fvalCableLength = m_CableDetails.FibreCableLength * 1609.344
                        Else
                            fvalCableLength = m_CableDetails.FibreCableLength * 0.3048
                        End If
                    End If

                    ' With a negative standard index the previous delay is kept; otherwise the
                    ' delay is the standard's PropagationDelay times the length, so 5 times 2500
                    ' gives 12500.
                    If m_Settings.PassFail.iStandardIndex >= 0 Then
                        m_CableDetails.PropagationDelay = aStandardSet(m_Settings.PassFail.iStandardIndex).PropagationDelay * fvalCableLength
                    End If
                Else
                    m_CableDetails.PropagationDelay = 0.0
                End If


                ' Persists the wavelength settings after SavePassfailParas has written the
                ' pass/fail values into m_Settings.
                Call m_hidden.SaveWavelengthSettings()
            End If

            DoPassFailSetup = objFormPassFail.DialogResult

        Catch ex As Exception
            GerrorMessenger(ModNum, 11, ex.Message)
            DoPassFailSetup = Windows.Forms.DialogResult.Cancel
        Finally
            'Important to dispose
            objFormPassFail.Dispose()
            If theming IsNot Nothing Then
                theming.Dispose()
            End If
        End Try
    End Function

    Public Sub DoManualEntry()

        Dim theming As EnableThemingInScope = Nothing
        Try
            theming = New EnableThemingInScope(True)
            ' The password and protection flag are reloaded from m_hidden each time, so the form
            ' starts from the persisted values.
            objManualEntry = New frmManualEntry

            m_Prefs.ManualEntryPassword = m_hidden.GetVariable("Manual Entry Password")
            m_Prefs.ProtectManualEntry = m_hidden.IsTrue("Protect Manual Entry")

            ' The form is given m_Prefs as oSettings; only an OK result copies its values back and
            ' writes them to m_hidden, with the flag stored as the text "TRUE" or "FALSE".
            objManualEntry.oSettings = m_Prefs
            objManualEntry.Show()
            Application.DoEvents()

            If objManualEntry.DialogResult = Windows.Forms.DialogResult.OK Then
                m_Prefs.ProtectManualEntry = objManualEntry.oSettings.ProtectManualEntry
                m_Prefs.ManualEntryPassword = objManualEntry.oSettings.ManualEntryPassword

                Call m_hidden.SetVariable("Protect Manual Entry", IIf(m_Prefs.ProtectManualEntry, "TRUE", "FALSE"))
                Call m_hidden.SetVariable("Manual Entry Password", m_Prefs.ManualEntryPassword)
            End If
        Catch ex As Exception
            GerrorMessenger(ModNum, 12, ex.Message)
        Finally
            'Important to dispose
            objManualEntry.Dispose()
            If theming IsNot Nothing Then
                theming.Dispose()
            End If
        End Try
    End Sub

    Public Sub DoSetAutotestWait()
        Dim theming As EnableThemingInScope = Nothing
        Try
            theming = New EnableThemingInScope(True)
            objAutotestWait = New frmAutotestWait

            ' The wait is reread from the "Auto Test Receive Wait" variable, with 10 as the second
            ' argument of GetVariable0, and converted with CInt; only OK saves the edited value
            ' back as text.
            m_Prefs.AutotestWait = CInt(m_hidden.GetVariable0("Auto Test Receive Wait", 10))
            objAutotestWait.iAutotestWait = m_Prefs.AutotestWait
            objAutotestWait.Show()
            Application.DoEvents()

            If objAutotestWait.DialogResult = Windows.Forms.DialogResult.OK Then
                m_Prefs.AutotestWait = objAutotestWait.iAutotestWait

                m_hidden.SetVariable("Auto Test Receive Wait", CStr(m_Prefs.AutotestWait))
            End If
        Catch ex As Exception
            GerrorMessenger(ModNum, 13, ex.Message)
        Finally
            'Important to dispose
            objAutotestWait.Dispose()
            If theming IsNot Nothing Then
                theming.Dispose()
            End If
        End Try
    End Sub

    Public Sub DoMeterPort()
        Dim theming As EnableThemingInScope = Nothing
        Try
            theming = New EnableThemingInScope(True)
            ' While this form is open, its FindComPort event is handled by FindComPort above,
            ' which probes the meter through m_tester.
            objMeterPort = New frmMeterPort

            ' The saved port comes from the "RS232 Port" variable, with 1 as the second argument
            ' of GetVariable0, and is written back as text only on OK.
            m_Prefs.SerialPort = CShort(m_hidden.GetVariable0("RS232 Port", 1))
            objMeterPort.iSerialPort = m_Prefs.SerialPort
            objMeterPort.Show()
            Application.DoEvents()

            If objMeterPort.DialogResult = Windows.Forms.DialogResult.OK Then
                m_Prefs.SerialPort = objMeterPort.iSerialPort
                m_hidden.SetVariable("RS232 Port", CStr(m_Prefs.SerialPort))
            End If
        Catch ex As Exception
            GerrorMessenger(ModNum, 14, ex.Message)
        Finally
            'Important to dispose
            objMeterPort.Dispose()
            If theming IsNot Nothing Then
                theming.Dispose()
            End If
        End Try
    End Sub


    Public Sub DoSetReference()
        Dim ND As ReferenceSetupSettings
        Dim theming As EnableThemingInScope = Nothing

        Dim j As Int32

        Dim frmReference1 As frmReference = Nothing

        ' Without a meter link no reference form is shown at all.
        If m_tester.netMeter.LinkState = False Then Exit Sub

        Try
            theming = New EnableThemingInScope(True)

            ND = New ReferenceSetupSettings

            ' For each configured wavelength, the meter's Wavelength is called with that value and
            ' Power is read straight after, so ND pairs each wavelength with the reading taken for
            ' it.
            For j = 0 To m_Settings.NumOfWavelength - 1
                ND.Wavelength(j) = m_Settings.Wavelength(j)
                m_tester.netMeter.Wavelength(ND.Wavelength(j))
                ND.Reading(j) = m_tester.netMeter.Power()
            Next

            frmReference1 = New frmReference
            frmReference1.SetReferenceSet(m_Settings.NumOfWavelength, ND)
            frmReference1.Show()
            Application.DoEvents()

            ' Both Yes and OK apply the chosen wavelength and reference value to the meter; other
            ' results change nothing.
            If frmReference1.DialogResult = Windows.Forms.DialogResult.Yes Or frmReference1.DialogResult = Windows.Forms.DialogResult.OK Then
                m_tester.netMeter.Wavelength(frmReference1.Lambda)
                m_tester.netMeter.Reference(frmReference1.Reference)
            End If
        Catch ex As Exception
            GerrorMessenger(ModNum, 15, ex.Message)
        Finally
            'Important to dispose
            ND = Nothing
            frmReference1.Dispose()
            If theming IsNot Nothing Then
                theming.Dispose()
            End If
        End Try
    End Sub

    Public Function DoMemoryDownload(ByRef MemoryStartIndex As Int32, ByRef MemOrgType As Int32, ByRef FibreCount As Int32, ByRef FibreStartIndex As Int32, ByRef dlSelection As LorraTra.DownloadSettings) As DialogResult
        Dim theming As EnableThemingInScope = Nothing
        ' Preset to Cancel so the early exit for a missing meter link returns Cancel and leaves
        ' the ByRef arguments unchanged.
        DoMemoryDownload = Windows.Forms.DialogResult.Cancel
        If m_tester.netMeter.LinkState() = False Then
            Exit Function
        End If
        Try
            UIFormProgress.Show()
            theming = New EnableThemingInScope(True)
            ' While open, this form raises MemConvertToNo, MemInspectCell and DownloadOverwrite,
            ' which the handlers above answer through m_tester.
            objMemoryForm = New frmMemoryDownload


            objMemoryForm.MemoryCount = CInt(m_tester.netMeter.MemCount)
            objMemoryForm.DefaultFibreCount = m_CableDetails.FibreCount
            ' The fibre numbering offset is NumFilter's result for FibreIDStart1, with 0 replaced
            ' by 1.
            Dim FibreStartIndexAdd As Int32 = CInt(NumFilter(m_CableDetails.FibreIDStart1))
            If FibreStartIndexAdd = 0 Then FibreStartIndexAdd = 1
            objMemoryForm.FibreStartIndex = FibreStartIndexAdd

            objMemoryForm.SetWavelengthSet(m_Settings)

            objMemoryForm.Show()
            Application.DoEvents()

            If Not objMemoryForm.DialogResult = Windows.Forms.DialogResult.Cancel Then
                MemoryStartIndex = objMemoryForm.MemoryStartIndex
                MemOrgType = objMemoryForm.MemOrgType

                FibreCount = objMemoryForm.FibreCount
                ' The chosen start becomes a 1-based position relative to the offset: with offset
                ' 12 and a pick of 15 the caller gets 4, and picking the offset itself gives 1.
                FibreStartIndex = objMemoryForm.FibreStartIndex - FibreStartIndexAdd + 1

                objMemoryForm.GetWavelengthSet(dlSelection)
            End If

            DoMemoryDownload = objMemoryForm.DialogResult
        Catch ex As Exception
            GerrorMessenger(ModNum, 16, ex.Message)
            DoMemoryDownload = Windows.Forms.DialogResult.Cancel
        Finally
            'Important to dispose
            objMemoryForm.Dispose()
            If theming IsNot Nothing Then
                theming.Dispose()
            End If
            ' The cursor is restored and the progress form hidden on every path, errors included.
            Call RestoreCursor()
            UIFormProgress.Hide()
        End Try
    End Function

    Public Function DoNewReport(ByRef NRParas As LorraTra.NRConfigData, ByVal iWhere As Int32) As DialogResult
        Dim theming As EnableThemingInScope = Nothing
        ' Room for 31 sheet names (indices 0 to 30); the workbook is assumed not to have more.
        Dim sFName(30) As String


        Dim sht As Excel.Worksheet
        Dim i As Int32 = 0

        Try
            theming = New EnableThemingInScope(True)
            objNewReport = New frmNewReport

            ' An empty schema path falls back to KitsXml40.xsd in KITSAppDocPath, and this default
            ' stays in NRParas whatever the dialog result.
            If NRParas.sXSDPath = "" Then
                NRParas.sXSDPath = KITSAppDocPath + "KitsXml40.xsd"
            End If

            objNewReport.SetParas(NRParas, m_Settings.NumOfWavelength, m_Settings.Wavelength)
            ' Collects the workbook's sheet names, leaving out the report's own sheet
            ' NRParas.sShtName when iWhere is 2; i ends as the number collected and tells the form
            ' how many entries are filled.
            For Each sht In KitsWorkbook.Worksheets
                If sht.Name = NRParas.sShtName And iWhere = 2 Then Continue For

                sFName(i) = sht.Name
                i = i + 1
            Next

            objNewReport.SetShtNames(sFName, i)
            objNewReport.Show()
            Application.DoEvents()

            ' GetParas overwrites NRParas only on OK; other results leave the caller's values as
            ' passed in, apart from the schema default above.
            If objNewReport.DialogResult = Windows.Forms.DialogResult.OK Then
                objNewReport.GetParas(NRParas)
            End If

            DoNewReport = objNewReport.DialogResult
        Catch ex As Exception
            GerrorMessenger(ModNum, 17, ex.Message)
            DoNewReport = Windows.Forms.DialogResult.Cancel
        Finally
            'Important to dispose
            objNewReport.Dispose()
            If theming IsNot Nothing Then
                theming.Dispose()
            End If
        End Try
    End Function

    '------end of dialogs

    Public Function DoLTSelectWLSetup(ByRef iWavelen1 As Int32, ByRef iWavelen2 As Int32) As DialogResult
        Dim theming As EnableThemingInScope = Nothing
        Try
            theming = New EnableThemingInScope(True)
            objSelectWL = New frmSelectWL

            ' The current pair is passed in, and the ByRef arguments change only on OK, so a
            ' cancelled selection keeps the caller's wavelengths.
            objSelectWL.Wavelength1 = CInt(iWavelen1)
            objSelectWL.Wavelength2 = CInt(iWavelen2)
            objSelectWL.SetWavelengths(m_Settings)
            objSelectWL.Show()
            Application.DoEvents()

            If objSelectWL.DialogResult = Windows.Forms.DialogResult.OK Then
                iWavelen1 = objSelectWL.Wavelength1
                iWavelen2 = objSelectWL.Wavelength2
            End If

            DoLTSelectWLSetup = objSelectWL.DialogResult
        Catch ex As Exception
            GerrorMessenger(ModNum, 18, ex.Message)
            DoLTSelectWLSetup = Windows.Forms.DialogResult.Cancel
        Finally
            'Important to dispose
            objSelectWL.Dispose()
            If theming IsNot Nothing Then
                theming.Dispose()
            End If
        End Try
    End Function

    Public Function DoMergeReport(ByVal CurrentJobNo As String, ByVal CurrentDate As String, _
        ByVal StoredJobNo As String, ByVal StoredDate As String, ByVal StoredATerminalName As String, _
        ByVal StoredBTerminalName As String, ByRef MergeJobDetails As Boolean, ByRef MergeParameters As Boolean, _
        ByRef MergeMappingDirect As Boolean, ByRef MergeDataSelection As Integer, ByRef MergeORLSelection As Integer, ByRef MergeOverwrite As Boolean) As DialogResult


        Dim frmReportMerge1 As frmReportMerge = Nothing
        Dim theming As EnableThemingInScope = Nothing
        Try

            theming = New EnableThemingInScope(True)
            frmReportMerge1 = New frmReportMerge

            ' The form shows the current job and terminals beside the stored ones; the current
            ' terminal names come from m_Settings rather than from arguments.
            frmReportMerge1.CurrentJobNo = CurrentJobNo
            frmReportMerge1.CurrentDate = CurrentDate
            frmReportMerge1.CurrentATerminalName = m_Settings.TerminalA.TerminalName
            frmReportMerge1.CurrentBTerminalName = m_Settings.TerminalB.TerminalName

            frmReportMerge1.StoredJobNo = StoredJobNo
            frmReportMerge1.StoredDate = StoredDate
            frmReportMerge1.StoredATerminalName = StoredATerminalName
            frmReportMerge1.StoredBTerminalName = StoredBTerminalName

            frmReportMerge1.TestDirections = m_Settings.TestDirections

            frmReportMerge1.Show()
            Application.DoEvents()

            ' Any result other than Cancel sets all six ByRef merge choices; on Cancel they keep
            ' the caller's values.
            If frmReportMerge1.DialogResult <> Windows.Forms.DialogResult.Cancel Then
                MergeJobDetails = frmReportMerge1.MergeJobDetails
                MergeParameters = frmReportMerge1.MergeParameters
                MergeOverwrite = frmReportMerge1.MergeOverwrite
                MergeMappingDirect = frmReportMerge1.MergeMappingDirect

                MergeDataSelection = frmReportMerge1.MergeDataSelection
                MergeORLSelection = frmReportMerge1.MergeORLSelection
            End If

            DoMergeReport = frmReportMerge1.DialogResult
        Catch ex As Exception
            GerrorMessenger(ModNum, 19, ex.Message)
            DoMergeReport = Windows.Forms.DialogResult.Cancel
        Finally
            'Important to dispose
            frmReportMerge1.Dispose()
            If theming IsNot Nothing Then
                theming.Dispose()
            End If
        End Try

    End Function


    ''' <summary>
    ''' Runs the startup setups in sequence when the startup form asks: test setup first, then
    ''' pass/fail setup opened on tab 1. Result carries the last dialog's answer back to the form
    ''' through its ByRef argument.
    ''' </summary>
    Private Sub StartupSetups(ByRef Result As DialogResult) Handles dlgnew.StartupSetups
        ' 2 selects test setup and 3 selects pass/fail setup; the loop ends only through Exit Sub.
        Dim iToDo As Int32 = 2

        While True
            Select Case iToDo
                Case 2
                    Result = DoTestSetup()

                    ' Only OK from test setup moves on; any other result stops the sequence and is
                    ' returned as it is.
                    Select Case Result
                        Case Windows.Forms.DialogResult.OK
                            iToDo = 3
                        Case Windows.Forms.DialogResult.Cancel
                            Exit Sub
                        Case Else
                            Exit Sub
                    End Select
                Case 3
                    Result = DoPassFailSetup(1)
                    Select Case Result
                        Case Windows.Forms.DialogResult.OK
                            Exit Sub
                        Case Windows.Forms.DialogResult.Cancel
                            Exit Sub
                        ' Retry from pass/fail setup goes back to test setup, so the sequence Test
                        ' OK, Pass/fail Retry, Test OK, Pass/fail OK ends with Result OK.
                        Case Windows.Forms.DialogResult.Retry
                            iToDo = 2
                        Case Windows.Forms.DialogResult.Abort
                            Exit Sub
                        Case Else
                            Exit Sub
                    End Select

                Case Else
                    Exit Sub
            End Select
        End While

    End Sub

    ''' <summary>
    ''' Supplies fixed values when the pass/fail form raises GetDefaultStandard; only
    ''' WavelengLoss(0) is filled, so that array must already exist and any later entries keep what
    ''' they held.
    ''' </summary>
    Friend Sub getdefaultstandard(ByRef stnd As LorraTra.LTStandards) Handles objFormPassFail.GetDefaultStandard
        stnd.Num = 1
        stnd.StandardName = "KITS Default Setting"
        stnd.IssueNo = "1000"
        stnd.AvePassFailIL = False
        stnd.ConnectorLoss1 = 0.3
        stnd.ConnectorLossOther = 0.3
        stnd.SpliceLoss = 0.1
        stnd.ORLLoss = 0
        stnd.Uncertainty = ""
        stnd.MaxLength = 1000
        stnd.PropagationDelay = 5
        With stnd.WavelengLoss(0)
            .Wavelength = 1300
            .LossPerKm = 3
            .MaxLoss = 0
        End With
    End Sub

    ''' <summary>
    ''' Returns a standard from the shared cache by index and loads the cache first if neither count
    ''' is set; a negative index or a failed load yields a freshly created LTStandards.
    ''' </summary>
    Public Function GetStandard(ByVal iIndex As Int32) As LTStandards
        Dim stnd As LTStandards

        stnd = New LTStandards
        If iIndex >= 0 Then
            ' from newset KITS-32
            If iStandardCnt1 = 0 And iStandardCnt2 = 0 Then
                If LoadLTStandards(aStandardSet, iStandardCnt1, iStandardCnt2) = False Then
                    Return stnd
                End If
            End If

            ' Only indices below iStandardCnt2 are served; a larger index leaves through Exit
            ' Function, so the caller gets the function's default value rather than the fresh
            ' stnd.
            If iIndex < iStandardCnt2 Then
                stnd = aStandardSet(iIndex)
            Else
                Exit Function
            End If
        End If
        Return stnd
    End Function

    ''' <summary>
    ''' Classifies a wavelength: exactly 850 or 1300 gives "MM", and anything else, such as 1310 or
    ''' 1550, gives "SM".
    ''' </summary>
    Private Function GetFibreMode(ByVal dWave As Double) As String
        Select Case dWave
            Case 850, 1300
                Return "MM"
            Case Else
                Return "SM"

        End Select
    End Function
End Class
End Namespace
