' Turns one Excel worksheet into the front panel of a meter reached through m_tester.netMeter,
' with on-sheet Forms controls for connect, hold, relative, reference, return-loss and wavelength
' stepping. Construction finds the sheet and builds or rebinds the controls. Each activation
' re-acquires the LanreLix event source, and each deactivation drops it again. While linked, a
' meter timer raises DataReadyEvent, which picks a MeterStatus, rebuilds the layout through
' PrepareMRDisplay only when the status changes, and then routes to one of the New*Data writers.
' Every button handler stops that timer around its meter calls and restarts it in Finally, so
' polling never runs during a command.
Option Strict Off
Option Explicit On
Imports Excel = Microsoft.Office.Interop.Excel
Imports Office = Microsoft.Office.Core
Namespace TaltaDor
Public Class MeterReading
    ''' <summary>
    ''' Passed as the first argument of every GerrorMessenger call in this class; the second
    ''' argument is a distinct number for each call site, so a reported pair points to one handler.
    ''' </summary>
    Const ModNum As Integer = 63
    Const RefDisplayCell As String = "E3"
    Const LambdaDisplaycell As String = "H3"
    Const DisplayCell As String = "D4"
    Const ErrMsgCell As String = "D14"
    Const UnitCell As String = "I7"
    Const ConnectMsgCell As String = "D9"
    Const HoldMsgCell As String = "G9"
    Const AutoTestMsgCell As String = "I9"
    ''' <summary>
    ''' The auto-test table's header row. Data rows are reached as offsets from it (+1 to +6, rows
    ''' 18 to 23). Data columns start at ATDDataColumn and are reached by adding 0 to 3 to its
    ''' character code, giving G to J.
    ''' </summary>
    Const ATDStartRow As Integer = 17
    ''' <summary>
    ''' The whole table including the header row, cleared as values. ATDataArea2 below leaves out
    ''' the header so that only the data rows get the numeric format.
    ''' </summary>
    Const ATDataArea As String = "G17:J23"
    Const ATDataArea2 As String = "G18:J23"
    Const ATUnitArea As String = "F17:F23"
    Const LocalSNCell As String = "H25"
    Const RemoteSNCell As String = "H26"
    Const ATDHeadColumn As String = "C"
    Const ATDUnitColumn As String = "F"
    Const ATDDataColumn As String = "G"
    Const SollemexURL As String = "E29"
    ''' <summary>
    ''' Derived on each data event from the meter's state; tone detection takes precedence over the
    ''' two auto-test modes, and power reading is the fallback.
    ''' </summary>
    Enum MeterStatus
        PowerReading = 1
        AutoTesting = 2
        Autotest2Way = 3
        ToneDetect = 4
    End Enum

    ''' <summary>
    ''' The status the sheet layout was last built for. InitialiseMe sets it to 0, which matches no
    ''' member, so the first data event always counts as a change and runs PrepareMRDisplay.
    ''' </summary>
    Dim MeterLastStatus As MeterStatus
    Dim m_Initialised As Boolean
    ''' <summary>
    ''' True once AddOnSheetButtons has run, even if it failed part way through; RemoveControls
    ''' resets it so that DoActivate creates the controls again.
    ''' </summary>
    Dim bButtonsOn As Boolean = False
    ''' <summary>
    ''' Supplies every localized caption and cell text, looked up by key from the toolbar control's
    ''' resources.
    ''' </summary>
    Dim ctlToolbar As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(WelsaNix.ctlMeterReadingToolbar))

    Private WithEvents mysheet As Microsoft.Office.Interop.Excel.Worksheet

    Private WithEvents cmdHold As Microsoft.Vbe.Interop.Forms.CommandButton
    Private WithEvents cmdRelative As Microsoft.Vbe.Interop.Forms.CommandButton
    Private WithEvents cmdConnect As Microsoft.Vbe.Interop.Forms.CommandButton
    Private WithEvents cmdDefineRef As Microsoft.Vbe.Interop.Forms.CommandButton
    Private WithEvents cmdSetRef As Microsoft.Vbe.Interop.Forms.CommandButton
    Private WithEvents cmdReturnLoss As Microsoft.Vbe.Interop.Forms.CommandButton
    Private WithEvents spbUpDown As Microsoft.Vbe.Interop.Forms.SpinButton
    Private txtRefValue As Microsoft.Vbe.Interop.Forms.TextBox

    ''' <summary>
    ''' Assigning Nothing to this WithEvents field detaches the DataReady and Disconnect handlers,
    ''' and assigning the device's event object attaches them. The class uses this pair to start and
    ''' stop polling per activation.
    ''' </summary>
    Private WithEvents GetUpdate As LanreLix.kits.CEvents

    ''' <summary>
    ''' Reads the current hold state before writing its inverse, so the message cell matches the new
    ''' state: the text is shown when hold turns on and cleared when it turns off.
    ''' </summary>
    Private Sub cmdHold_Click() Handles cmdHold.Click
        'Change the Hold state of the meter

        If m_tester.netMeter.LinkState() = False Then
            Exit Sub
        End If

        Try

            m_tester.netMeter.TimerOn(False)
            WelsaNix.General.SetWaitCursor()

            Dim oldHold As Boolean
            oldHold = m_tester.netMeter.Hold()
            m_tester.netMeter.Hold(Not oldHold)

            If oldHold Then
                mysheet.Range(HoldMsgCell).Value = ""
            Else
                mysheet.Range(HoldMsgCell).Value = ctlToolbar.GetString("MeterReadingDisplay5.Text")
            End If

        Catch ex As Exception

            WelsaNix.General.GerrorMessenger(ModNum, 1, ex.Message())

        Finally
            m_tester.netMeter.TimerOn(True)
            WelsaNix.General.RestoreCursor()
        End Try

    End Sub
    ''' <summary>
    ''' Toggles the link. The timer is stopped before the Try and is only restarted on the connect
    ''' path, so after a disconnect it stays off until a later connect or activation.
    ''' </summary>
    Private Sub cmdConnect_Click() Handles cmdConnect.Click
        'Open and close the connection to the customer meter
        m_tester.netMeter.TimerOn(False) 'Disable the timer

        Try
            WelsaNix.General.SetWaitCursor()
            If m_tester.netMeter.LinkState() Then
                'Disconnect the meter

                m_tester.netMeter.Unlink()
                ' Return-loss mode is switched off on disconnect, so the next refresh and the next
                ' connection start in plain power mode.
                m_tester.netMeter.ReturnLossMode(False)
                MeterReadingUpdateDiaplay()
            Else
                'Re-connect the meter
                m_tester.ConnectnetMeter(False, m_tester.m_MeterPort, 9600)

                MeterReadingUpdateDiaplay()

                ' The event object is only taken when none is held, so a reconnect within the same
                ' activation does not replace an existing subscription.
                If GetUpdate Is Nothing Then GetUpdate = LanreLix.kiDevice.pEvents

                'Enable the timer
                m_tester.netMeter.TimerOn(True)
            End If

        Catch ex As Exception
            WelsaNix.General.GerrorMessenger(ModNum, 2, ex.Message())
        Finally
            WelsaNix.General.RestoreCursor()
        End Try


    End Sub

    ''' <summary>
    ''' Sets the reference from a number typed into txtRefValue.
    ''' </summary>
    Private Sub cmdDefineRef_Click() Handles cmdDefineRef.Click
        If m_tester.netMeter.LinkState() = False Then
            Exit Sub
        End If

        Try
            m_tester.netMeter.TimerOn(False) 'Disable the timer
            ' Non-numeric text shows a message and leaves. Exit Sub inside the Try still runs
            ' Finally, so the timer restarts and the cursor is restored even though the wait
            ' cursor was never set.
            If Not IsNumeric(txtRefValue.Text) Then
                MsgBox(ctlToolbar.GetString("MeterReadingDiag4.Text"))
                Exit Sub
            End If

            WelsaNix.General.SetWaitCursor()

            m_tester.netMeter.Reference(CDbl(txtRefValue.Text))
            ' Reads the reference back from the meter rather than echoing the typed text, so the
            ' cell shows the value the meter accepted. For example, 1.5 is shown as "1.50".
            mysheet.Range(RefDisplayCell).Value = Format(m_tester.netMeter.Reference(), "#0.00")
            txtRefValue.Text = ""
        Catch ex As Exception
            WelsaNix.General.GerrorMessenger(ModNum, 3, ex.Message())
        Finally
            m_tester.netMeter.TimerOn(True) 'Enable the timer
            WelsaNix.General.RestoreCursor()
        End Try

    End Sub
    ''' <summary>
    ''' The new state is derived from the meter's current state, so the meter stays the source of
    ''' truth for relative mode.
    ''' </summary>
    Private Sub cmdRelative_Click() Handles cmdRelative.Click
        'Set or Clear the RelativeMode
        'These are off by default at meter powerup
        If m_tester.netMeter.LinkState() = False Then
            Exit Sub
        End If

        m_tester.netMeter.TimerOn(False) 'Disable the timer

        Try
            WelsaNix.General.SetWaitCursor()

            Dim newVal As Boolean
            newVal = Not (m_tester.netMeter.RelativeMode())
            m_tester.netMeter.RelativeMode(newVal)

            UpdateRelativeStatus(newVal)
        Catch ex As Exception
            WelsaNix.General.GerrorMessenger(ModNum, 4, ex.Message())

        Finally
            m_tester.netMeter.TimerOn(True) 'Enable the timer
            WelsaNix.General.RestoreCursor()
        End Try

    End Sub

    ''' <summary>
    ''' Flips return-loss mode and updates the unit, message and caption through setReturnLossKey.
    ''' </summary>
    Private Sub cmdReturnLoss_Click() Handles cmdReturnLoss.Click
        'Set or Clear the ReturnLossMode
        'These are off by default at meter powerup

        If m_tester.netMeter.LinkState() = False Then
            Exit Sub
        End If

        m_tester.netMeter.TimerOn(False) 'Disable the timer

        WelsaNix.General.SetWaitCursor()

        Try
            Dim newVal As Boolean
            newVal = Not (m_tester.netMeter.ReturnLossMode())
            m_tester.netMeter.ReturnLossMode(newVal)

            setReturnLossKey(newVal)
            ' Clears the reading so that a value in the old unit is not left on screen until the
            ' next data event fills it.
            mysheet.Range(DisplayCell).Value = ""

        Catch ex As Exception
            WelsaNix.General.GerrorMessenger(ModNum, 5, ex.Message())

        Finally
            m_tester.netMeter.TimerOn(True) 'Enable the timer
            WelsaNix.General.RestoreCursor()
        End Try


    End Sub
    ''' <summary>
    ''' Takes the meter's present power as the new reference, then shows the reference the meter
    ''' reports back, to two decimals.
    ''' </summary>
    Private Sub cmdSetRef_Click() Handles cmdSetRef.Click
        If m_tester.netMeter.LinkState() = False Then
            Exit Sub
        End If

        m_tester.netMeter.TimerOn(False) 'Disable the timer

        Try
            WelsaNix.General.SetWaitCursor()


            m_tester.netMeter.Reference(m_tester.netMeter.Power())
            mysheet.Range(RefDisplayCell).Value = Format(m_tester.netMeter.Reference(), "#0.00")
        Catch ex As Exception
            WelsaNix.General.GerrorMessenger(ModNum, 6, ex.Message())
        Finally
            m_tester.netMeter.TimerOn(True) 'Enable the timer
            WelsaNix.General.RestoreCursor()
        End Try


    End Sub
    ''' <summary>
    ''' Raised by the device event object when the link drops. Unlinking here and refreshing shows
    ''' the disconnected placeholders. bDisconnectEvent is a shared flag that is set for code
    ''' elsewhere to read.
    ''' </summary>
    Private Sub GetUpdate_DisconnectEvent(ByVal nValue As Double) Handles GetUpdate.DisconnectEvent
        m_tester.netMeter.Unlink()
        MeterReadingUpdateDiaplay()
        bDisconnectEvent = True
    End Sub

    ''' <summary>
    ''' Detaches both event handlers without touching the controls or the sheet.
    ''' </summary>
    Public Sub DisposeOfCEvents()
        GetUpdate = Nothing
    End Sub

    ''' <summary>
    ''' Rebuilds the sheet layout for the current mode, choosing by the meter's own mode flags
    ''' (two-way, then one-way auto-test, then power mode). It clears the table, writes the row
    ''' labels and unit labels, and turns controls on or off.
    ''' </summary>
    Private Sub PrepareMRDisplay()
        Dim j As Integer

        Dim aadWavelength(24) As Double

        ' Clears the unit column and the table and reapplies the number format before any mode
        ' branch runs, so no labels or values from the previous mode survive.
        mysheet.Range(ATUnitArea).Value = ""

        mysheet.Range(ATDataArea).Value = ""
        mysheet.Range(ATDataArea2).NumberFormat = f.Num(0, 2)
        mysheet.Range(ATDHeadColumn & ATDStartRow).Value = ctlToolbar.GetString("MeterReadingSheetText3.Text")
        mysheet.Range(ATDUnitColumn & ATDStartRow).Value = ctlToolbar.GetString("MeterReadingSheetText5.Text")
        mysheet.Range(DisplayCell).Value = ""
        mysheet.Range(DisplayCell).NumberFormat = f.Num(0, 2)


        If m_tester.netMeter.AutoTestTwoWayMode() Then
            mysheet.Range(UnitCell).Value = ctlToolbar.GetString("MeterReadingSheetText11.Text")
            mysheet.Range(AutoTestMsgCell).Value = ctlToolbar.GetString("MeterReadingDisplay7.Text")
            cmdSetRef.Enabled = True
            cmdDefineRef.Enabled = False
            txtRefValue.Enabled = False
            spbUpDown.Enabled = False
            cmdReturnLoss.Enabled = False

            'setup 2 way AutoTest Display
            For j = 1 To 6
                mysheet.Range(ATDHeadColumn & ATDStartRow + j).Value = ctlToolbar.GetString("MeterReadingATData" & CStr(j) & ".Text")
            Next
            mysheet.Range(ATDUnitColumn & 18, ATDUnitColumn & 21).Value = ctlToolbar.GetString("MeterReadingSheetText7.Text")
            mysheet.Range(ATDUnitColumn & 22, ATDUnitColumn & 23).Value = ctlToolbar.GetString("MeterReadingSheetText11.Text")

            Dim i As Integer
            Dim cel As Integer
            Dim col As Integer
            i = m_tester.netMeter.DeviceCount()
            ' Copies each device wavelength into a local array of 25 slots (indexes 0 to 24).
            For j = 0 To i - 1
                aadWavelength(j) = m_tester.netMeter.DeviceWavelength(j)
            Next

            ' For each configured wavelength, the first device wavelength within 5 of it is
            ' written as the next column header, so the headers follow the order of the settings.
            ' Example: settings 1310 and 1550 with devices at 1550 and 1311 give G17 = 1311 and
            ' H17 = 1550. A setting with no close device takes no column.
            col = 0
            For j = 0 To m_Settings.NumOfWavelength - 1
                For cel = 0 To CByte(i - 1)
                    If Math.Abs(m_Settings.Wavelength(j) - aadWavelength(cel)) < 5 Then
                        mysheet.Range(CStr(ChrW(Asc(ATDDataColumn) + col)) & ATDStartRow).Value = aadWavelength(cel)
                        col += 1
                        Exit For
                    End If
                Next
            Next

        ElseIf m_tester.netMeter.AutoTestMode() Then
            mysheet.Range(UnitCell).Value = ctlToolbar.GetString("MeterReadingSheetText11.Text")
            mysheet.Range(AutoTestMsgCell).Value = ctlToolbar.GetString("MeterReadingDisplay1.Text")
            cmdSetRef.Enabled = True
            cmdDefineRef.Enabled = False
            txtRefValue.Enabled = False
            spbUpDown.Enabled = False
            cmdReturnLoss.Enabled = False

            'Setup the (remote) Auto Test FIBER display
            m_tester.netMeter.TimerInterval(1800)
            mysheet.Range(ATDHeadColumn & 18).Value = ctlToolbar.GetString("MeterReadingDisplay6.Text")
            mysheet.Range(ATDHeadColumn & 19).Value = ctlToolbar.GetString("MeterReadingDisplay8.Text")
            mysheet.Range(ATDHeadColumn & 20).Value = ctlToolbar.GetString("MeterReadingDisplay9.Text")
            mysheet.Range(ATDHeadColumn & 21, ATDUnitColumn & 23).Value = ""
            mysheet.Range(ATDUnitColumn & 18, ATDUnitColumn & 20).Value = ctlToolbar.GetString("MeterReadingSheetText7.Text")
            mysheet.Range(ATDUnitColumn & 21, ATDUnitColumn & 23).Value = ""

            mysheet.Range(RemoteSNCell).Value = ""

            ' Clears the four header cells G17 to J17. MeterNewATData then fills them with
            ' wavelengths as readings arrive.
            For j = 0 To 3
                mysheet.Range(ChrW(Asc(ATDDataColumn) + j) & ATDStartRow).Value = ""
            Next
        Else
            'in Power Meter mode

            mysheet.Range(UnitCell).Value = ctlToolbar.GetString("MeterReadingSheetText11.Text")
            mysheet.Range(AutoTestMsgCell).Value = ctlToolbar.GetString("MeterReadingDisplay10.Text")
            cmdDefineRef.Enabled = True
            cmdSetRef.Enabled = True
            txtRefValue.Enabled = True
            spbUpDown.Enabled = True
            cmdReturnLoss.Enabled = m_tester.netMeter.SupportReturnLoss()

            'Setup the (local) Auto FIBER display space
            m_tester.netMeter.TimerInterval(2000)
            mysheet.Range(ATDHeadColumn & 18).Value = ctlToolbar.GetString("MeterReadingDisplay6.Text")
            mysheet.Range(ATDHeadColumn & 19).Value = ctlToolbar.GetString("MeterReadingDisplay8.Text")
            mysheet.Range(ATDHeadColumn & 20).Value = ctlToolbar.GetString("MeterReadingDisplay9.Text")
            mysheet.Range(ATDHeadColumn & 21, ATDUnitColumn & 23).Value = ""
            mysheet.Range(ATDUnitColumn & 18, ATDUnitColumn & 20).Value = ctlToolbar.GetString("MeterReadingSheetText7.Text")
            mysheet.Range(ATDUnitColumn & 21, ATDUnitColumn & 23).Value = ""

            mysheet.Range(RemoteSNCell).Value = ""

            For j = 0 To 3
                mysheet.Range(ChrW(Asc(ATDDataColumn) + j) & ATDStartRow).Value = ""
            Next
            ' In tone-detect status the display is shown as a whole number with a different unit
            ' label. This branch is reached because tone detection reports neither auto-test mode.
            If MeterLastStatus = MeterStatus.ToneDetect Then
                mysheet.Range(DisplayCell).NumberFormat = "0"
                mysheet.Range(UnitCell).Value = ctlToolbar.GetString("MeterReadingSheetText9.Text")

            End If

        End If

    End Sub

    ''' <summary>
    ''' Handles each timer-driven data event: chooses the status, rebuilds the layout on a change,
    ''' and then routes to the writer for that status.
    ''' </summary>
    Private Sub GetUpdate_DataReadyEvent(ByVal Para1 As Double) Handles GetUpdate.DataReadyEvent
        'New data from the meter is available
        Dim ATDInfo1 As LanreLix.kits.netATData = Nothing
        Dim ATDInfo2 As LanreLix.kits.netATData = Nothing
        Dim lToneDetect As Double
        Dim lastStatus As MeterStatus

        'stop the timer
        m_tester.netMeter.TimerOn(False)

        Try
            ' Any positive tone value takes precedence over the auto-test flags.
            lToneDetect = m_tester.netMeter.ToneDetect()
            If lToneDetect > 0 Then
                lastStatus = MeterStatus.ToneDetect
            ElseIf m_tester.netMeter.AutoTestTwoWayMode() Then
                lastStatus = MeterStatus.Autotest2Way
            ElseIf m_tester.netMeter.AutoTestMode() Then
                lastStatus = MeterStatus.AutoTesting
            Else
                lastStatus = MeterStatus.PowerReading
            End If

            If lastStatus <> MeterLastStatus Then
                MeterLastStatus = lastStatus
                PrepareMRDisplay()
                ' On the first event after switching to two-way, only the layout is built and no
                ' data is read. The next event, once the headers from PrepareMRDisplay exist, is
                ' the first one to write values.
                If lastStatus = MeterStatus.Autotest2Way Then
                    'data for this status comes every 3 seconds (where we are "on" 2 seconds and "off" 5 seconds. Therefore we need to reenable the timer
                    m_tester.netMeter.TimerOn(True)
                    Exit Sub
                End If
            End If
            Select Case MeterLastStatus
                Case MeterStatus.ToneDetect

                    ' The "###" format shows the tone value with no decimals.
                    mysheet.Range(DisplayCell).Value = Format(lToneDetect, "###")

                    Exit Sub
                Case MeterStatus.PowerReading

                    MeterNewPowerData()

                    Exit Sub

                Case MeterStatus.AutoTesting

                    MeterNewATData()

                    Exit Sub

                Case MeterStatus.Autotest2Way

                    MeterNew2WayATData()

                    Exit Sub
                Case Else

            End Select


        Catch ex As Exception

        Finally
            'Need to re-enable the timer
            m_tester.netMeter.TimerOn(True)
        End Try

    End Sub
    ''' <summary>
    ''' Steps the meter's wavelength down one position and shows the new wavelength and reference.
    ''' </summary>
    Private Sub spbUpDown_SpinDown() Handles spbUpDown.SpinDown
        'Decrement the Wavelength
        If m_tester.netMeter.LinkState() = False Then
            Exit Sub
        End If

        m_tester.netMeter.TimerOn(False) 'Disable the timer

        Try
            ' Resets the spinner's own value each time; the meter, not the control, holds the
            ' wavelength.
            spbUpDown.Value = 0
            WelsaNix.General.SetWaitCursor()
            m_tester.netMeter.WavelengthDown()

            ReadWavelength()

        Catch ex As Exception
            WelsaNix.General.GerrorMessenger(ModNum, 8, ex.Message())
        Finally
            m_tester.netMeter.TimerOn(True) 'Enable the timer
            WelsaNix.General.RestoreCursor()
        End Try

    End Sub
    ''' <summary>
    ''' Steps the wavelength up, in the same way as SpinDown.
    ''' </summary>
    Private Sub spbUpDown_SpinUp() Handles spbUpDown.SpinUp
        'Increment the Wavelength
        If m_tester.netMeter.LinkState() = False Then
            Exit Sub
        End If

        m_tester.netMeter.TimerOn(False) 'Disable the timer

        Try
            spbUpDown.Value = 0
            WelsaNix.General.SetWaitCursor()
            m_tester.netMeter.WavelengthUp()
            ReadWavelength()

        Catch ex As Exception
            WelsaNix.General.GerrorMessenger(ModNum, 9, ex.Message())
        Finally
            m_tester.netMeter.TimerOn(True) 'Enable the timer
            WelsaNix.General.RestoreCursor()
        End Try


    End Sub
    ''' <summary>
    ''' Does nothing when the workbook version check fails. Otherwise it runs the shared activation
    ''' and sets the flag recording that activation has completed.
    ''' </summary>
    Private Sub mysheet_Activate() Handles mysheet.Activate
        If Not m_hidden.CheckWorkbookVersion() Then Exit Sub
        DoActivate()
        bDoActivateIsDone = True
    End Sub
    ''' <summary>
    ''' Public so that other code can run activation without an Activate event. It returns at once
    ''' while bSheetExclusive is set.
    ''' </summary>
    Public Sub DoActivate()

        If bSheetExclusive Then Exit Sub

        ' The first activation protects the sheet with drawing objects, contents, scenarios and
        ' user-interface-only all set. The last flag is Excel's setting that still lets code write
        ' to a protected sheet.
        If Not m_Initialised Then
            'protect the sheet
            mysheet.Protect(, True, True, True, True)
            InitialiseMe()
            m_Initialised = True

        End If

        Try
            ' The timer is stopped while events are re-acquired and the display is rebuilt. It is
            ' restarted at the end only if the link is up.
            If (m_tester.netMeter.LinkState()) Then
                m_tester.netMeter.TimerOn(False)
            End If

            'RE-Aquire the events
            GetUpdate = LanreLix.kiDevice.pEvents

            RecordCurrentSheet(mysheet, -1)
            CreateSollemexBar()

            ' Controls are only created when none were made during this session, or when
            ' RemoveControls has run since.
            If Not bButtonsOn Then
                AddOnSheetButtons()
            End If

            MeterReadingUpdateDiaplay()
            ShowButtons()

            If m_tester.netMeter.LinkState() Then
                m_tester.netMeter.TimerInterval(2000)
                m_tester.netMeter.TimerOn(True) 'Enable the timer
            End If

        Catch ex As Exception
            WelsaNix.General.GerrorMessenger(ModNum, 10, ex.Message())
        End Try

    End Sub
    ''' <summary>
    ''' Skipped while bSheetExclusive or bOpenKitsTemplate is set, or when the version check fails.
    ''' Otherwise it records the sheet name, stops polling and detaches events, so no data is
    ''' written while another sheet is shown.
    ''' </summary>
    Private Sub mysheet_Deactivate() Handles mysheet.Deactivate
        If bSheetExclusive Then Exit Sub
        If bOpenKitsTemplate Then Exit Sub
        If Not m_hidden.CheckWorkbookVersion() Then Exit Sub
        UpdateSheetName(mysheet.Name, KitsSheet.SheetId.MeterReading)

        'stop the timer
        m_tester.netMeter.TimerOn(False)
        'Disables events
        GetUpdate = Nothing

    End Sub
    ''' <summary>
    ''' AddOnSheetButtons creates the six command buttons hidden; this makes them visible by
    ''' matching control names. The spinner and text box are not touched here.
    ''' </summary>
    Private Sub ShowButtons()
        Dim i As Integer
        Dim Obj As Excel.OLEObject
        Dim sName As String
        'Show the buttons
        Try
            For i = 1 To mysheet.OLEObjects.count
                Obj = mysheet.OLEObjects(i)
                sName = Obj.Object.Name
                If sName = "cmdConnect" Then
                    Obj.Visible = True
                ElseIf sName = "cmdHold" Then
                    Obj.Visible = True
                ElseIf sName = "cmdRelative" Then
                    Obj.Visible = True
                ElseIf sName = "cmdReturnLoss" Then
                    Obj.Visible = True
                ElseIf sName = "cmdSetRef" Then
                    Obj.Visible = True
                ElseIf sName = "cmdDefineRef" Then
                    Obj.Visible = True
                End If
            Next

        Catch ex As Exception

            WelsaNix.General.GerrorMessenger(ModNum, 11, ex.Message())
        End Try


    End Sub

    ''' <summary>
    ''' Called after each wavelength step. The reference is re-read and shown together with the
    ''' wavelength.
    ''' </summary>
    Private Sub ReadWavelength()

        Try
            mysheet.Range(LambdaDisplaycell).Value = CStr(m_tester.netMeter.Wavelength)
            mysheet.Range(RefDisplayCell).Value = Format(m_tester.netMeter.Reference(), "#0.00")

        Catch ex As Exception
            WelsaNix.General.GerrorMessenger(ModNum, 12, ex.Message())
        End Try

    End Sub

    ''' <summary>
    ''' Writes one two-way auto-test reading into the table column whose header matches the
    ''' reading's wavelength.
    ''' </summary>
    Private Sub MeterNew2WayATData()
        Dim ATDInfo1 As LanreLix.kits.netATData = Nothing
        Dim ATDInfo2 As LanreLix.kits.netATData = Nothing
        Dim k As Integer
        Dim PRow As Integer
        Dim pw1 As Double
        Dim pw2 As Double
        Dim Prw2 As Double
        Dim Prw1 As Double
        Dim rel As Double

        mysheet.Range(RefDisplayCell).Value = ""

        mysheet.Range(UnitCell).Value = ctlToolbar.GetString("MeterReadingSheetText11.Text")
        ' A short interval is used while two-way data is arriving, so the next reading is picked
        ' up quickly.
        m_tester.netMeter.TimerInterval(50)
        ATDInfo1 = m_tester.netMeter.AutoTest2WayInfo(0)
        ATDInfo2 = m_tester.netMeter.AutoTest2WayData(0)

        ' Uses Or, not OrElse, so both sides are evaluated. Each side is only a Nothing test, so
        ' nothing is dereferenced before the Exit.
        If ATDInfo1 Is Nothing Or ATDInfo2 Is Nothing Then Exit Sub
        If ATDInfo1.Wavelength <= 0 Then
            Exit Sub
        End If

        Try
            mysheet.Range(RemoteSNCell).Value = ATDInfo1.RemoteSerialNo

            PRow = -1
            ' Searches the headers PrepareMRDisplay wrote. A wavelength with no header column is
            ' ignored, so unlike the one-way writer this one never adds columns.
            For k = 0 To m_Settings.NumOfWavelength - 1
                If ATDInfo1.Wavelength() = mysheet.Range(CStr(ChrW(Asc(ATDDataColumn) + k)) & ATDStartRow).Value() Then
                    PRow = k
                    Exit For
                End If
            Next
            If PRow = -1 Then Exit Sub

            pw1 = ATDInfo2.PowerReading
            ' A local reading below -70 shows the resource text in the main display and leaves the
            ' table column unchanged.
            If pw1 < -70 Then
                mysheet.Range(DisplayCell).Value = ctlToolbar.GetString("MeterReadingDisplay3.Text")
                Exit Sub
            End If


            pw2 = ATDInfo2.RemotePowerReading

            mysheet.Range(LambdaDisplaycell).Value = ATDInfo1.Wavelength
            ' Rows 20 and 21 hold the local and remote references. Rows 18 and 19 hold the two
            ' power readings, either raw or relative.
            mysheet.Range(CStr(ChrW(Asc(ATDDataColumn) + PRow)) & ATDStartRow + 3).Value = ATDInfo1.Reference
            mysheet.Range(CStr(ChrW(Asc(ATDDataColumn) + PRow)) & ATDStartRow + 4).Value = ATDInfo1.RemoteReference

            ' Each relative value subtracts the other end's reference: the local power minus the
            ' remote reference, and the remote power minus the local reference.
            Prw1 = pw1 - ATDInfo1.RemoteReference
            Prw2 = pw2 - ATDInfo1.Reference
            If m_tester.netMeter.RelativeMode Then
                mysheet.Range(CStr(ChrW(Asc(ATDDataColumn) + PRow)) & ATDStartRow + 1).Value = Prw1
                mysheet.Range(CStr(ChrW(Asc(ATDDataColumn) + PRow)) & ATDStartRow + 2).Value = Prw2
                mysheet.Range(ATDUnitColumn & ATDStartRow + 1).Value = ctlToolbar.GetString("MeterReadingSheetText8.Text")
                mysheet.Range(ATDUnitColumn & ATDStartRow + 2).Value = ctlToolbar.GetString("MeterReadingSheetText8.Text")
            Else
                mysheet.Range(CStr(ChrW(Asc(ATDDataColumn) + PRow)) & ATDStartRow + 1).Value = pw1
                mysheet.Range(CStr(ChrW(Asc(ATDDataColumn) + PRow)) & ATDStartRow + 2).Value = pw2
                mysheet.Range(ATDUnitColumn & ATDStartRow + 1).Value = ctlToolbar.GetString("MeterReadingSheetText7.Text")
                mysheet.Range(ATDUnitColumn & ATDStartRow + 2).Value = ctlToolbar.GetString("MeterReadingSheetText7.Text")
            End If

            rel = ATDInfo2.LocalReturnLoss()
            ' Return-loss values below -99 are shown as blank cells in rows 22 and 23.
            If rel < -99 Then
                mysheet.Range(CStr(ChrW(Asc(ATDDataColumn) + PRow)) & (ATDStartRow + 5)).Value = ""
            Else
                mysheet.Range(CStr(ChrW(Asc(ATDDataColumn) + PRow)) & (ATDStartRow + 5)).Value = rel
            End If
            rel = ATDInfo2.RemoteReturnLoss()
            If rel < -99 Then
                mysheet.Range(CStr(ChrW(Asc(ATDDataColumn) + PRow)) & (ATDStartRow + 6)).Value() = ""
            Else
                mysheet.Range(CStr(ChrW(Asc(ATDDataColumn) + PRow)) & (ATDStartRow + 6)).Value() = rel
            End If

            Dim diffLoss As Double
            ' Converts both relative values to linear power, adds them, converts the sum back and
            ' adds 3.01, which gives the loss averaged in linear terms with its sign flipped.
            ' Example: Prw1 = -2 and Prw2 = -4 give 0.631 + 0.398 = 1.029, then -10 × 0.0124 +
            ' 3.01 ≈ 2.89. Equal inputs of -3 give about 3.00. This always uses the relative
            ' values, whatever the relative-mode setting.
            diffLoss = -10 * General.Log10(10 ^ (Prw1 / 10) + 10 ^ (Prw2 / 10)) + 3.01
            mysheet.Range(DisplayCell).Value = Format(diffLoss, "#0.00")

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Writes a one-way auto-test reading into the column for its wavelength, adding a column when
    ''' the wavelength is new.
    ''' </summary>
    Private Sub MeterNewATData()

        Dim ATDInfo As LanreLix.kits.netATData = Nothing

        ' The reference cell is cleared first, so if the reading is missing or invalid the cell
        ' stays blank.
        mysheet.Range(RefDisplayCell).Value = ""
        ATDInfo = m_tester.netMeter.AutoTestData()

        If ATDInfo Is Nothing Then Exit Sub
        If ATDInfo.Wavelength <= 0 Then
            Exit Sub
        End If


        Try
            mysheet.Range(RemoteSNCell).Value = ATDInfo.RemoteSerialNo

            Dim j As Integer
            Dim PRow As Integer

            PRow = -1
            ' Scans G17 to J17. It stops at the first header equal to the reading's wavelength, or
            ' at the first non-numeric header, which it takes over for this wavelength. Example:
            ' G17 = 1310 and H17 blank, with a reading at 1550, put 1550 in H17 and use column H.
            ' When all four columns hold other wavelengths, the reading is dropped.
            For j = 0 To 3
                If ATDInfo.Wavelength() = mysheet.Range(ChrW(Asc(ATDDataColumn) + j) & ATDStartRow).Value() Then
                    PRow = j
                    Exit For
                Else
                    If IsNumeric(mysheet.Range(ChrW(Asc(ATDDataColumn) + j) & ATDStartRow).Value) = False Then
                        PRow = j
                        mysheet.Range(ChrW(Asc(ATDDataColumn) + PRow) & ATDStartRow).Value = ATDInfo.Wavelength()
                        Exit For
                    End If
                End If
            Next
            If PRow = -1 Then Exit Sub

            ' Rows 18, 19 and 20 hold the received power, the source power and the reference. Row
            ' 18 always gets the raw value; only the main display below is shown relative.
            mysheet.Range(ChrW(Asc(ATDDataColumn) + PRow) & (ATDStartRow + 1)).Value() = ATDInfo.PowerReading
            mysheet.Range(ChrW(Asc(ATDDataColumn) + PRow) & (ATDStartRow + 2)).Value() = ATDInfo.SourcePower
            mysheet.Range(ChrW(Asc(ATDDataColumn) + PRow) & (ATDStartRow + 3)).Value() = ATDInfo.Reference

            Dim PRW As Double
            PRW = ATDInfo.PowerReading
            ' In relative mode the main display shows the power minus the reference. Example:
            ' -12.3 with reference -10 gives "-2.30".
            If m_tester.netMeter.RelativeMode Then
                PRW = PRW - ATDInfo.Reference
                mysheet.Range(UnitCell).Value = ctlToolbar.GetString("MeterReadingSheetText8.Text")
                mysheet.Range(ATDUnitColumn & ATDStartRow + 1).Value = ctlToolbar.GetString("MeterReadingSheetText8.Text")
            Else
                mysheet.Range(UnitCell).Value = ctlToolbar.GetString("MeterReadingSheetText7.Text")
                mysheet.Range(ATDUnitColumn & ATDStartRow + 1).Value = ctlToolbar.GetString("MeterReadingSheetText7.Text")
            End If
            mysheet.Range(LambdaDisplaycell).Value = CStr(ATDInfo.Wavelength)
            mysheet.Range(RefDisplayCell).Value = Format(ATDInfo.Reference(), "#0.00")

            mysheet.Range(DisplayCell).Value = SetDisplayCell(CStr(PRW))


        Catch ex As Exception
        End Try


    End Sub
    ''' <summary>
    ''' Fills the main display in power-reading status. Return-loss mode shows the meter's
    ''' return-loss value to two decimals with no range check; otherwise the power goes through
    ''' SetDisplayCell.
    ''' </summary>
    Private Sub MeterNewPowerData()
        Dim PRW As Double

        Try
            If m_tester.netMeter.ReturnLossMode Then
                PRW = m_tester.netMeter.ReturnLoss
                mysheet.Range(DisplayCell).Value = Format(PRW, "#0.00")

            Else
                PRW = m_tester.netMeter.Power
                mysheet.Range(AutoTestMsgCell).Value = ctlToolbar.GetString("MeterReadingDisplay10.Text")
                If m_tester.netMeter.RelativeMode Then
                    mysheet.Range(UnitCell).Value = ctlToolbar.GetString("MeterReadingSheetText8.Text")
                    ' Relative mode subtracts the meter's current reference before range checking,
                    ' so the -70 and 25 limits apply to the relative value.
                    PRW = PRW - m_tester.netMeter.Reference()
                Else
                    mysheet.Range(UnitCell).Value = ctlToolbar.GetString("MeterReadingSheetText7.Text")
                End If

                mysheet.Range(DisplayCell).Value = SetDisplayCell(CType(PRW, String))
            End If
        Catch ex As Exception
        End Try

    End Sub


    ''' <summary>
    ''' Runs once, on the first activation, to reset the status and show the disconnected
    ''' placeholders.
    ''' </summary>
    Private Sub InitialiseMe()
        ' 0 is not a MeterStatus member, so the first data event always rebuilds the layout.
        MeterLastStatus = CType(0, MeterStatus)

        Try
            mysheet.Range(ATDataArea).Value = ""
            mysheet.Range(LambdaDisplaycell).Value = ""
            mysheet.Range(RefDisplayCell).Value = ""
            mysheet.Range(ConnectMsgCell).Value = ctlToolbar.GetString("MeterReadingDisplay13.Text")
            mysheet.Range(HoldMsgCell).Value = ""
            ' The same placeholder that the disconnected branch of MeterReadingUpdateDiaplay
            ' shows.
            mysheet.Range(DisplayCell).Value = Format(88.88, "#0.00")
        Catch ex As Exception
            WelsaNix.General.GerrorMessenger(ModNum, 16, ex.Message())
        End Try


    End Sub
    ''' <summary>
    ''' Public entry point that rebuilds this sheet's toolbar.
    ''' </summary>
    Public Sub ReloadSollemexbar()
        CreateSollemexBar()
    End Sub
    ''' <summary>
    ''' Makes sure the shared toolbar exists for this sheet's index, then clears it and adds a
    ''' single button with a tip and description from m_tbMan.
    ''' </summary>
    Private Sub CreateSollemexBar()


        Dim sToolTop As String = ""
        Dim sDescription As String = ""
        Dim shtId As Integer = m_sheets.IndexOf(KitsSheet.SheetId.MeterReading, -1)

        Try
            'Create the TOOLBAR_NAME with JUMPTO on it if it doesn't already exists
            Try
                m_tbMan.AddSollemexBars(shtId)
            Catch ex As ArgumentOutOfRangeException
                WelsaNix.General.GerrorMessenger(ModNum, 17, ex.Message())
            End Try


            Dim SollemexBar As Office.CommandBar = General.KitsApplication.CommandBars(General.TOOLBAR_NAME)
            ' A missing bar ends the method without adding anything.
            If SollemexBar Is Nothing Then Exit Sub
            m_tbMan.ClearSollemexbar()

            'Add The SolleMex Button
            Try
                m_tbMan.GetJumpNameTip(sToolTop, sDescription)
                m_tbMan.AddButtonToBar(SollemexBar, sToolTop, 1, sDescription, 983, shtId)
                ' Lets Office process pending messages so the new button is drawn.
                System.Windows.Forms.Application.DoEvents()
            Catch ex As Exception
                WelsaNix.General.GerrorMessenger(ModNum, 18, ex.Message())
            End Try
        Catch ex As Exception
            WelsaNix.General.GerrorMessenger(ModNum, 19, ex.Message())

        End Try


    End Sub
    ''' <summary>
    ''' Used after relative mode is toggled and on each connected refresh. The reference cell is
    ''' only rewritten when relative is on; the unit label follows the mode; the reading is blanked
    ''' until the next data event.
    ''' </summary>
    Private Sub UpdateRelativeStatus(ByVal bRel As Boolean)
        'Update Unit and Value Display and Reference Value display


        Try
            ' Protection is reapplied with contents unlocked before the cell writes, and relocked
            ' with user-interface-only in Finally, so the sheet always ends protected.
            mysheet.Protect(, , False)

            If bRel Then
                mysheet.Range(RefDisplayCell).Value = Format(m_tester.netMeter.Reference(), "#0.00")
                mysheet.Range(UnitCell).Value = ctlToolbar.GetString("MeterReadingSheetText8.Text")
            Else
                mysheet.Range(UnitCell).Value = ctlToolbar.GetString("MeterReadingSheetText7.Text")
            End If
            mysheet.Range(DisplayCell).Value = ""

        Catch ex As Exception

            WelsaNix.General.GerrorMessenger(ModNum, 20, ex.Message())
        Finally
            mysheet.Protect(, , True, True, True)

        End Try

    End Sub

    ''' <summary>
    ''' Refreshes the whole panel from the link state. When linked, it fills the live values,
    ''' rebuilds the layout and reapplies the relative and return-loss display. When not linked, it
    ''' restores the placeholders and clears the table, serial numbers and messages.
    ''' </summary>
    Private Sub MeterReadingUpdateDiaplay()
        'Update the buttons text
        Dim sToolTop As String = ""
        m_tbMan.GetConnectNameTip(cmdConnect.Caption, sToolTop)

        Try
            If m_tester.netMeter.LinkState() Then


                mysheet.Range(DisplayCell).Value = SetDisplayCell(CType(m_tester.netMeter.Power(), String))
                mysheet.Range(ConnectMsgCell).Value = ctlToolbar.GetString("MeterReadingDisplay12.Text")
                mysheet.Range(LambdaDisplaycell).Value = CStr(m_tester.netMeter.Wavelength)
                mysheet.Range(RefDisplayCell).Value = Format(m_tester.netMeter.Reference(), "#0.00")
                mysheet.Range(LocalSNCell).Value = m_tester.netMeter.LocalSerialNo(True)

                mysheet.Range(ErrMsgCell).Clear()

                ' The live values are written before PrepareMRDisplay, which clears and reformats
                ' the display cell and sets the unit. UpdateRelativeStatus and setReturnLossKey
                ' then override the unit for the active mode.
                PrepareMRDisplay()
                UpdateRelativeStatus(m_tester.netMeter.RelativeMode())
                ' Every connected refresh turns hold off. The hold message cell is not cleared in
                ' this branch.
                m_tester.netMeter.Hold(False)
                setReturnLossKey(m_tester.netMeter.ReturnLossMode())
            Else
                mysheet.Range(DisplayCell).Value = Format(88.88, "#0.00")
                mysheet.Range(ConnectMsgCell).Value = ctlToolbar.GetString("MeterReadingDisplay13.Text")

                mysheet.Range(AutoTestMsgCell).Value = ""
                mysheet.Range(HoldMsgCell).Value = ""
                mysheet.Range(ATDataArea).Value = ""
                mysheet.Range(LocalSNCell).Value = ""
                mysheet.Range(RemoteSNCell).Value = ""

                mysheet.Range(LambdaDisplaycell).Value = ""

                mysheet.Range(RefDisplayCell).Value = ""
                mysheet.Range(UnitCell).Value = ctlToolbar.GetString("MeterReadingSheetText7.Text")
            End If

        Catch ex As Exception
            WelsaNix.General.GerrorMessenger(ModNum, 21, ex.Message())
        End Try

    End Sub
    ''' <summary>
    ''' Does nothing when not linked. Otherwise it enables the return-loss button only if the meter
    ''' supports return loss, and swaps the unit label, the message and the button caption between
    ''' the two modes.
    ''' </summary>
    Private Sub setReturnLossKey(ByVal bRet As Boolean)
        'Update Unit and Value Display and Reference Value display


        If m_tester.netMeter.LinkState() = False Then
            Exit Sub
        End If

        Try
            cmdReturnLoss.Enabled = m_tester.netMeter.SupportReturnLoss()
            If bRet Then
                mysheet.Range(UnitCell).Value = ctlToolbar.GetString("MeterReadingSheetText10.Text")
                mysheet.Range(AutoTestMsgCell).Value = ctlToolbar.GetString("MeterReadingDisplay11.Text")
                cmdReturnLoss.Caption = ctlToolbar.GetString("MeterReadingSheetButton5.Text")
            Else
                mysheet.Range(UnitCell).Value = ctlToolbar.GetString("MeterReadingSheetText7.Text")
                mysheet.Range(AutoTestMsgCell).Value = ctlToolbar.GetString("MeterReadingDisplay10.Text")
                cmdReturnLoss.Caption = ctlToolbar.GetString("MeterReadingSheetButton6.Text")
            End If

        Catch ex As Exception

            WelsaNix.General.GerrorMessenger(ModNum, 22, ex.Message())

        End Try

    End Sub
    ''' <summary>
    ''' Called from the constructor. For a workbook that is not new, the controls already saved on
    ''' the sheet are deleted first, so AddOnSheetButtons does not add duplicates.
    ''' </summary>
    Private Sub CreateMeterReading()

        If Not bIsNewKITS Then
            'remove all existing controls
            RemoveControls()
        End If
        'create all the buttons
        AddOnSheetButtons()

    End Sub
    ''' <summary>
    ''' Creates the eight Forms controls by ProgID at fixed positions, then binds the WithEvents
    ''' fields to every matching control on the sheet and sets the captions.
    ''' </summary>
    Private Sub AddOnSheetButtons()

        Dim CmdLeft As Double
        Dim CmdTop As Double
        Dim CmdWidth As Double
        Dim CmdHeight As Double
        Dim cntr As Integer

        Dim Image1 As Excel.OLEObject = Nothing

        Dim KITSObj As Excel.OLEObject
        Dim KitsRng As Excel.Range
        Dim sToolTop As String = ""

        Try
            'Protect the sheet so the action can be done
            mysheet.Protect(, , False, True, True)
            KitsRng = mysheet.Range("D11", "I12")
            CmdLeft = KitsRng.Left
            ' Four buttons share row 146, each a third of the D11:I12 width minus 8. Connect sits
            ' at the left edge, Hold in the centre, Relative at the right edge and Return Loss 8
            ' points past the range. Example: a width of 300 gives buttons 92 wide, with Hold at
            ' Left + 104.
            CmdTop = 146
            CmdHeight = 25
            CmdWidth = KitsRng.Width / 3 - 8
            'Add the new controls
            KITSObj = mysheet.OLEObjects.add("forms.commandbutton.1", top:=CmdTop, Left:=CmdLeft, width:=CmdWidth, height:=CmdHeight)
            KITSObj.Name = "cmdConnect"
            KITSObj.Visible = False

            KITSObj = mysheet.OLEObjects.add("forms.commandbutton.1", top:=CmdTop, Left:=KitsRng.Left + (KitsRng.Width - CmdWidth) / 2, width:=CmdWidth, height:=CmdHeight)
            KITSObj.Name = "cmdHold"
            KITSObj.Visible = False

            KITSObj = mysheet.OLEObjects.add("forms.commandbutton.1", top:=CmdTop, Left:=KitsRng.Left + KitsRng.Width - CmdWidth, width:=CmdWidth, height:=CmdHeight)
            KITSObj.Name = "cmdRelative"
            KITSObj.Visible = False

            KITSObj = mysheet.OLEObjects.add("forms.commandbutton.1", top:=CmdTop, Left:=KitsRng.Left + KitsRng.Width + 8, width:=CmdWidth, height:=CmdHeight)
            KITSObj.Name = "cmdReturnLoss"
            KITSObj.Visible = False


            'cmdSetRef 
            KitsRng = mysheet.Range("B3", "C3")
            ' Set Ref and Define Ref are stacked over B3:C3, 20 high, with a 6-point gap between
            ' them.
            CmdLeft = KitsRng.Left
            CmdTop = KitsRng.Top + 2
            CmdWidth = KitsRng.Width - 6
            CmdHeight = 20
            'Add the new controls
            KITSObj = mysheet.OLEObjects.add("forms.commandbutton.1", top:=CmdTop, Left:=CmdLeft, width:=CmdWidth, height:=CmdHeight)
            KITSObj.Name = "cmdSetRef"
            KITSObj.Visible = False


            'Command cmdDefineRef
            KITSObj = mysheet.OLEObjects.add("forms.commandbutton.1", top:=CmdTop + CmdHeight + 6, Left:=CmdLeft, width:=CmdWidth, height:=CmdHeight)
            KITSObj.Name = "cmdDefineRef"
            KITSObj.Visible = False


            ' The text box covers cell C7, adjusted by a couple of points on each side.
            KITSObj = mysheet.OLEObjects.Add("forms.textbox.1", top:=mysheet.Range("C7").Top, Left:=mysheet.Range("C7").Left - 2, width:=mysheet.Range("C7").Width - 4, height:=mysheet.Range("C7").Height + 2)
            KITSObj.Name = "txtRefValue"


            'cmdUpDown
            KitsRng = mysheet.Range("J4", "K4")
            ' The 60 × 18 spinner is centred in J4:K4, 4 points below its top.
            CmdWidth = 60
            CmdHeight = 18
            KITSObj = mysheet.OLEObjects.add("forms.spinbutton.1", top:=KitsRng.Top + 4, Left:=KitsRng.Left + (KitsRng.Width - CmdWidth) / 2, width:=CmdWidth, height:=CmdHeight)
            KITSObj.Name = "spbUpDown"


            'Lock the sheet again
            mysheet.Protect(, , True, True, True)

        Catch ex As Exception
            WelsaNix.General.GerrorMessenger(ModNum, 23, ex.Message())
        Finally
            ' Set even when creation fails, so DoActivate does not try again on every activation.
            bButtonsOn = True
        End Try

        Try
            ' The fields are set by control name over all OLE objects, so controls already saved
            ' on the sheet are picked up as well as new ones; their Handles clauses join the events.
            For cntr = 1 To mysheet.OLEObjects.count
                KITSObj = mysheet.OLEObjects(cntr)
                Select Case CStr(KITSObj.Object.Name)
                    Case "cmdConnect"
                        cmdConnect = KITSObj.Object
                        FormatButtonFont(cmdConnect)
                    Case "cmdHold"
                        cmdHold = KITSObj.Object
                        FormatButtonFont(cmdHold)
                    Case "cmdRelative"
                        cmdRelative = KITSObj.Object
                        FormatButtonFont(cmdRelative)
                    Case "cmdReturnLoss"
                        cmdReturnLoss = KITSObj.Object
                        FormatButtonFont(cmdReturnLoss)
                    Case "cmdSetRef"
                        cmdSetRef = KITSObj.Object
                        FormatButtonFont(cmdSetRef)
                    Case "cmdDefineRef"
                        cmdDefineRef = KITSObj.Object
                        FormatButtonFont(cmdDefineRef)
                    Case "Image1"
                        Image1 = KITSObj
                    Case "spbUpDown"
                        spbUpDown = KITSObj.Object
                    Case "txtRefValue"
                        txtRefValue = KITSObj.Object
                        txtRefValue.Font.Size = 8
                        txtRefValue.BackColor = RGB(255, 255, 204)
                End Select

            Next cntr
            ' Any object named Image1 found during the scan is deleted, with the sheet unlocked
            ' only for the delete.
            If (Image1 IsNot Nothing) Then
                'Protect the sheet so the action can be done
                mysheet.Protect(, , False, True, True)

                'Remove the button image 1
                Image1.Delete()
                'Lock the sheet again
                mysheet.Protect(, , True, True, True)
            End If
        Catch ex As Exception
            WelsaNix.General.GerrorMessenger(ModNum, 24, ex.Message())
        End Try


        Try
            cmdSetRef.Caption = ctlToolbar.GetString("MeterReadingSheetButton1.Text")
            cmdDefineRef.Caption = ctlToolbar.GetString("MeterReadingSheetButton2.Text")


            ' Connect's caption comes from m_tbMan, as in MeterReadingUpdateDiaplay; the others
            ' come from resources. Return Loss starts with the caption setReturnLossKey uses for
            ' mode on.
            m_tbMan.GetConnectNameTip(cmdConnect.Caption, sToolTop)
            cmdHold.Caption = ctlToolbar.GetString("MeterReadingSheetButton3.Text")
            cmdRelative.Caption = ctlToolbar.GetString("MeterReadingSheetButton4.Text")
            cmdReturnLoss.Caption = ctlToolbar.GetString("MeterReadingSheetButton5.Text")

        Catch ex As Exception
            WelsaNix.General.GerrorMessenger(ModNum, 25, ex.Message())

        End Try

    End Sub


    ''' <summary>
    ''' Formats a reading for the display. Numeric text below -70 or above 25 is replaced by a
    ''' resource text, text inside that range is shown to two decimals, and non-numeric text is
    ''' returned unchanged. Examples: "-75" gives the low text, "30" the high text, and "-3.456"
    ''' gives "-3.46".
    ''' </summary>
    Private Function SetDisplayCell(ByVal sStr As String) As String
        'Format the value for display


        Dim dPrefix As Double
        Dim displaystr As String

        If IsNumeric(sStr) Then
            dPrefix = CType(sStr, Double)

            If dPrefix < -70 Then
                displaystr = ctlToolbar.GetString("MeterReadingDisplay2.Text")

            ElseIf dPrefix > 25 Then
                displaystr = ctlToolbar.GetString("MeterReadingDisplay4.Text")

            Else
                displaystr = Format(dPrefix, "#0.00")
            End If
        Else
            displaystr = sStr
        End If

        Return displaystr

    End Function
    Public Sub Dispatch(ByVal CtrlName As String)


    End Sub

    ''' <summary>
    ''' Finds the meter sheet by the name m_sheets gives for this sheet ID. Assigning the WithEvents
    ''' field hooks Activate and Deactivate before the controls are built.
    ''' </summary>
    Public Sub New()
        mysheet = CType(General.KitsWorkbook.Sheets(m_sheets.SheetName(KitsSheet.SheetId.MeterReading, -1)), Excel.Worksheet)
        CreateMeterReading()
    End Sub
    ''' <summary>
    ''' Deletes only the eight named controls and keeps every other OLE object on the sheet.
    ''' </summary>
    Public Sub RemoveControls()
        Dim i As Integer
        Dim Obj As Excel.OLEObject
        Dim sName As String
        'Delete all controls when open a new file
        Try

            mysheet.Protect(, , False, True, True)
            ' Runs from the last index down, because deleting an object shifts the indexes of the
            ' ones after it.
            For i = mysheet.OLEObjects.count To 1 Step -1
                Obj = mysheet.OLEObjects(i)
                sName = Obj.Object.Name
                If sName = "cmdConnect" Then
                ElseIf sName = "cmdHold" Then
                ElseIf sName = "cmdRelative" Then
                ElseIf sName = "cmdReturnLoss" Then
                ElseIf sName = "cmdSetRef" Then
                ElseIf sName = "cmdDefineRef" Then
                ElseIf sName = "spbUpDown" Then
                ElseIf sName = "txtRefValue" Then
                Else
                    Continue For
                End If

                Obj.Delete()
            Next
        Catch ex As Exception
        Finally
            ' In Finally, so even a failed removal lets the next activation add controls, and the
            ' sheet is relocked with user-interface-only.
            bButtonsOn = False
            mysheet.Protect(, , True, True, True)
        End Try
    End Sub

    ''' <summary>
    ''' Detaches events, drops the resource manager and releases the COM wrappers for each control
    ''' and for the sheet. GC.Collect then finalizes any wrappers still pending.
    ''' </summary>
    Public Overridable Sub Dispose()
        GetUpdate = Nothing

        ctlToolbar = Nothing

        If System.Runtime.InteropServices.Marshal.IsComObject(CType(cmdHold, Object)) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(CType(cmdHold, Object))
        If System.Runtime.InteropServices.Marshal.IsComObject(CType(cmdConnect, Object)) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(CType(cmdConnect, Object))
        If System.Runtime.InteropServices.Marshal.IsComObject(CType(cmdRelative, Object)) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(CType(cmdRelative, Object))
        If System.Runtime.InteropServices.Marshal.IsComObject(CType(cmdReturnLoss, Object)) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(CType(cmdReturnLoss, Object))
        If System.Runtime.InteropServices.Marshal.IsComObject(CType(cmdSetRef, Object)) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(CType(cmdSetRef, Object))
        If System.Runtime.InteropServices.Marshal.IsComObject(CType(cmdDefineRef, Object)) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(CType(cmdDefineRef, Object))
        If System.Runtime.InteropServices.Marshal.IsComObject(CType(spbUpDown, Object)) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(CType(spbUpDown, Object))
        If System.Runtime.InteropServices.Marshal.IsComObject(CType(txtRefValue, Object)) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(CType(txtRefValue, Object))
        If System.Runtime.InteropServices.Marshal.IsComObject(CType(mysheet, Object)) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(CType(mysheet, Object))
        GC.Collect()
    End Sub

End Class
End Namespace
