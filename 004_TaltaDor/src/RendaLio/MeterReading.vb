' Drives the "Meter Reading" worksheet. The constructor binds the sheet's embedded ActiveX
' controls to WithEvents fields by name, and the event handlers below then work the meter and the
' cells. Activating the sheet protects and initialises it once, adds a toolbar button and, if
' auto-connect is on, reconnects the meter. Deactivating it unlinks the meter and removes the
' button. MeterReconnect is the shared connect path for the spin buttons and for activation, and
' it refreshes the unit cells, the connect button, the hold state, the local serial number and the
' return-loss caption. Activation also resets the shared counters and flags each time.
Option Strict Off
Option Explicit On
Namespace RendaLio
Partial Public Class MeterReading
    ''' <summary>
    ''' Set after the first activation's protect and initialise step, so later activations only
    ''' toggle the connect button and clear the autotest data.
    ''' </summary>
    Public m_Initialised As Boolean ' Flag for sheet initialisation.

    ' cell ranges
    Private Const UnitCell As String = "I7" ' MUST TAKE FORMAT WITH:D12:G13" ' Unit cell address
    Private Const ErrMsgCell As String = "D14" ' Error message range
    Private Const HyperLinkCell As String = "D12" ' Don't think this is being used
    Private Const ConnectMsgCell As String = "D9"
    Private Const HoldMsgCell As String = "F9"
    Private Const AutoTestMsgCell As String = "I9"

    ' Auto Test range and cell definitions
    Private Const ATDataArea As String = "G17:I23,H26:H26" ' May also need to clear the web site address.
    Private Const RemoteSNCell As String = "H26" ' Remote mete serialnumber cell.
    Private Const LocalSNCell As String = "H25" ' Local meter serialnumber cell.
    Private Const ATDStartRow As Integer = 17 ' Auto test data start row.
    Private Const ATUnitArea As String = "I17:I23"
    ''' <summary>
    ''' Joined with a row number in UpdateRelativeStatus to build addresses; an entry "G" with row
    ''' 18 gives "G18". Only indices 1 and 2 are read there.
    ''' </summary>
    Private AtCol(2) As String ' Selection of autotest columns.
    Private Const AtCol1 As String = "G"
    Private Const AtCol2 As String = "H"
    Private Const AtRow2 As String = "D18"
    Private Const AtRow3 As String = "D19"
    Private Const AtRow4 As String = "D20" ' Remote
    Private Const AtRow5 As String = "D21" ' Remote
    Private Const AtRow6 As String = "D22"
    Private Const AtRow7 As String = "D23"
    Private Const AtRow1u As String = "I17" ' Remote
    Private Const AtRow2u As String = "I18" ' Remote
    Private Const AtRow3u As String = "I19"
    Private Const AtRow4u As String = "I20"
    Private Const AtRow5u As String = "I21"
    Private Const AtRow6u As String = "I22"
    Private Const AtRow7u As String = "I23"
    Private Const SollemexURL As String = "E26" ' Web site address cell.

    ''' <summary>
    ''' Zero while the meter is in absolute mode, otherwise the meter's Reference, shown in
    ''' txtRefDisplay to two decimals.
    ''' </summary>
    Private m_MeterReferencePower As Double ' Meter Reference powerP
    ''' <summary>
    ''' Set by the return-loss handler, and cleared by the non-two-way path of UpdateRelativeStatus
    ''' and on each activation.
    ''' </summary>
    Private m_RelativeModeChanged As Boolean
    Private m_AutotestOn As Boolean
    Private m_SetRefCount As Integer
    Private m_SetRefLambda As Double
    Private m_ATSuppress As Integer
    Private m_ToneDetectOn As Boolean
    ''' <summary>
    ''' Number of meter Timer ticks to skip before the hold handler runs. With a value of 2, ticks
    ''' one and two bring it to 0, and tick three stops the timer and calls cmdHold_Click.
    ''' </summary>
    Private m_HoldCount As Integer
    ''' <summary>
    ''' Set only after ConnectMeter succeeds in MeterReconnect.
    ''' </summary>
    Private m_StartUp As Boolean
    Private m_LocalRef(2) As Double
    Private m_RemoteRef(2) As Double
    Private m_2WayLambda(2) As Integer
    Private bRel As Boolean
    Private locRM As New ResourceManager

    ' Control references
    Private txtRefDisplay As Interop.MSForms.TextBox
    Private txtLambdaDisplay As Interop.MSForms.TextBox
    Private txtDisplay As Interop.MSForms.TextBox
    Private txtRefValue As Interop.MSForms.TextBox
    Private Label1 As Interop.MSForms.Label
#Region "WithEvents"
    ''' <summary>
    ''' Resolved in the constructor; its Activate and Deactivate events connect and disconnect the
    ''' meter and the toolbar button.
    ''' </summary>
    Private WithEvents mysheet As Excel.Worksheet

    Private WithEvents cmdHold As Interop.MSForms.CommandButton

    Private WithEvents cmdRelative As Interop.MSForms.CommandButton

    Private WithEvents cmdConnect As Interop.MSForms.CommandButton

    Private WithEvents cmdDefineRef As Interop.MSForms.CommandButton

    Private WithEvents cmdSetRef As Interop.MSForms.CommandButton

    Private WithEvents cmdReturnLoss As Interop.MSForms.CommandButton

    Private WithEvents Image1 As Interop.MSForms.Image

    Private WithEvents spbUpDown As Interop.MSForms.SpinButton

    ''' <summary>
    ''' Found among the sheet's OLE objects; its Timer event drives the hold countdown.
    ''' </summary>
    Private WithEvents kmcMeter As KiDrv2Lib.KIMeterCtl
#End Region
#Region "WithEventsHandlers"
    ''' <summary>
    ''' Acts only when the meter is linked and auto-measuring. It flips RelativeMode and lets
    ''' UpdateRelativeStatus rewrite the units and reference. On an exception the cursor is still
    ''' restored, and Debug.Assert reports the message only in debug builds.
    ''' </summary>
    Private Sub cmdRelative_Click() Handles cmdRelative.Click
        Try
            If Not kmcMeter.LinkState Then Exit Sub
            If Not kmcMeter.AutoMeasure Then Exit Sub
            General.SetWaitCursor()
            ' bRel holds the mode from
            ' before this toggle.
            bRel = kmcMeter.RelativeMode
            kmcMeter.RelativeMode = Not (bRel)
            UpdateRelativeStatus()
            General.RestoreCursor()
        Catch ex As Exception
            General.RestoreCursor()
            Debug.Assert(False, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the relative toggle, this needs only a live link, not AutoMeasure.
    ''' </summary>
    Private Sub cmdReturnLoss_Click() Handles cmdReturnLoss.Click
        Try
            ' Sets or Resets the Local or remote return loss mode.
            ' (Returns reflected power)
            If kmcMeter.LinkState = False Then Exit Sub
            General.SetWaitCursor()
            Dim rl As Boolean = Not (kmcMeter.ReturnLossMode) ' Toggle state.
            kmcMeter.ReturnLossMode = rl
            m_RelativeModeChanged = True ' Prevent updating relative mode
            setReturnLossKey() ' Toggles caption between "Insertion loss" and "Return Loss"
            General.RestoreCursor()
        Catch ex As Exception
            General.RestoreCursor()
            Debug.Assert(False, ex.Message)
        End Try
    End Sub

    Private Sub Image1_Click() Handles Image1.Click
        ' Any failure to open the link is ignored silently.
        On Error Resume Next
        workbook.FollowHyperlink(General.m_WebUrl)
    End Sub

    ''' <summary>
    ''' Counts down m_HoldCount on each tick; only the tick that finds it already at zero turns the
    ''' timer off and runs the hold handler.
    ''' </summary>
    Private Sub kmcMeter_Timer(ByVal ErrorState As Integer) Handles kmcMeter.Timer
        If m_HoldCount > 0 Then
            m_HoldCount = m_HoldCount - 1
            Exit Sub
        End If
        kmcMeter.TimerOn = False
        cmdHold_Click()
    End Sub

    Private Sub spbUpDown_SpinDown() Handles spbUpDown.SpinDown
        Try
            ' The spin value itself is never used; resetting it to 0 means only the direction of
            ' the event matters.
            spbUpDown.Value = 0
            ' If no link can be made, the wavelength stays as it is.
            If Not MeterReconnect() Then Exit Sub
            General.SetWaitCursor()
            kmcMeter.WavelengthDown()
            ReadWavelength()
            General.RestoreCursor()
        Catch ex As Exception
            Debug.Assert(False, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Same as SpinDown, but it steps the wavelength upward.
    ''' </summary>
    Private Sub spbUpDown_SpinUp() Handles spbUpDown.SpinUp
        Try
            spbUpDown.Value = 0
            If Not MeterReconnect() Then Exit Sub
            General.SetWaitCursor()
            kmcMeter.WavelengthUp()
            ReadWavelength()
            General.RestoreCursor()
        Catch ex As Exception
            Debug.Assert(False, ex.Message)
        End Try
    End Sub
#End Region

    Private Sub mysheet_Activate() Handles mysheet.Activate
        ' This covers only the first-time or repeat set-up; any error there is skipped, and
        ' m_Initialised still becomes True.
        On Error Resume Next
        If m_Initialised = False Then
            ' UserInterfaceOnly lets macros write to protected cells while the user cannot.
            mysheet.Protect(DrawingObjects:=True, Contents:=True, Scenarios:=True, UserInterfaceOnly:=True)
            InitialiseMe()
            m_Initialised = True
        Else
            ToggleConnectButton()
            mysheet.Range(ATDataArea).Value = ""
        End If
        ' From here on, errors jump to L0 and are reported through GerrorMessenger.
        On Error GoTo L0

        CreateSollemexBar()
        mysheet.Range("A1", "L2").Interior.ColorIndex = 40

        m_ATSuppress = 5
        m_HoldCount = 0
        m_ToneDetectOn = False
        m_RelativeModeChanged = False

        'When this form becomes active, Check the tester state and if Auto-connect
        '   is enabled, check autoconnect
        If Not ThisWorkbook.m_AutoConnect Then Exit Sub
        If Not ThisWorkbook.m_PreviousConnectFail Then
            If Not MeterReconnect() Then
                ThisWorkbook.m_PreviousConnectFail = True
                ToggleConnectButton()
            End If
        End If
        ' Keeps the normal path from falling into the error label.
        Exit Sub
L0:
        GerrorMessenger(4, 10)
    End Sub

    ''' <summary>
    ''' Errors while unlinking are swallowed so that the toolbar button removal still runs.
    ''' </summary>
    Private Sub mysheet_Deactivate() Handles mysheet.Deactivate
        SetWaitCursor()

        'When this form is left, then if the meter is connected
        '   Switch to direct mode.
        Try
            ' The argument passed to UnLink is always the current LinkState.
            If kmcMeter.LinkState Then
                kmcMeter.UnLink(True)
            Else
                kmcMeter.UnLink(False)
            End If
        Catch exc As Exception
        End Try

        'Remove the toolbar button
        Try
            ' Indexing CommandBars through the _CommandBars interface allows lookup by name.
            Dim tb As Microsoft.Office.Core.CommandBar = (CType(Application.CommandBars, Office._CommandBars) _
                    (TOOLBAR_NAME))
            If tb Is Nothing Then Exit Sub
            Dim controlname As String = ""
            Dim desciption As String = m_tester.LegacyError(1004131, 1) '"Select Tester"
            Dim ctlControl As Microsoft.Office.Core.CommandBarControl = tb.Controls(controlname)
            ' Checks that the control found has the same localised tooltip that CreateSollemexBar
            ' gave the button it added.
            System.Diagnostics.Debug.Assert(ctlControl.TooltipText = desciption)
            ctlControl.Delete()
        Catch ex As ArgumentException
        End Try

        RestoreCursor()
    End Sub

    Private Function MeterReconnect() As Boolean
        If kmcMeter.LinkState Then Return True
        Try
            kmcMeter.AutoMeasure = False
            ' A failed connect exits with the default False result, and the UI stays unchanged.
            If Not m_tester.ConnectMeter(kmcMeter) Then Exit Function
            m_StartUp = True
            UpdateRelativeStatus()
            ToggleConnectButton()
            cmdHold_Click()
            spbUpDown.Enabled = True
            mysheet.Range(LocalSNCell).Value = kmcMeter.LocalSerialNo
            ' The result is read after the refresh steps, so a link lost during them yields False.
            ' An exception raised before this line also leaves False.
            MeterReconnect = kmcMeter.LinkState
            setReturnLossKey()
        Catch ex As Exception
            Debug.Assert(False, ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds a button whose tooltip is the localised "Select Tester" text to the toolbar named
    ''' TOOLBAR_NAME; mysheet_Deactivate later finds and removes the button by that tooltip. A
    ''' missing toolbar is not an error, and DoEvents failures are only written to debug output.
    ''' </summary>
    Private Sub CreateSollemexBar()
        Try
            Const iTooltext As Short = 1

            Dim tb As Microsoft.Office.Core.CommandBar

            tb = CType(Application.CommandBars, Office._CommandBars) _
                  (TOOLBAR_NAME)

            ' Add the tester selection button
            If tb Is Nothing Then Exit Sub

            Dim desc As String = m_tester.LegacyError(1004131, 1) '"Select Tester"
            ActionResponse.m_tbMan.AddButtonToBar(tb, "", iTooltext, desc, 983)

            Try
                Application.DoEvents()
            Catch ex As Exception
                Debug.WriteLine("In 4-13 DoEvents " & ex.Message)
            End Try

            Exit Sub
        Catch ex As Exception
            GerrorMessenger(4, 13)
        End Try
    End Sub

    Private Sub UpdateRelativeStatus()
        ' This routine copes with an autotest relative state change.
        On Error GoTo L0
        ' In two-way autotest mode, only the result cells in rows 18 and 20 of both autotest
        ' columns are blanked and their unit cells are set; m_RelativeModeChanged is left as it
        ' is.
        If kmcMeter.AutoTestTwoWayMode = True Then
            ' Blank relevant sets of test result areas
            mysheet.Range(AtCol(1) & 18).Value = ""
            mysheet.Range(AtCol(1) & 20).Value = ""
            mysheet.Range(AtCol(2) & 18).Value = ""
            mysheet.Range(AtCol(2) & 20).Value = ""
            ' The units come from the meter's current relative mode.
            Dim Units As String = IIf(kmcMeter.RelativeMode, "dBr", "dBm")
            mysheet.Range(AtRow2u).Value = Units
            mysheet.Range(AtRow4u).Value = Units
            Exit Sub
        End If

        If kmcMeter.RelativeMode = False Then
            ' Zeroed so that a stale reference from an earlier relative session is not kept.
            m_MeterReferencePower = 0.0#
            mysheet.Protect(Contents:=False, Scenarios:=True, UserInterfaceOnly:=True)
            mysheet.Range(UnitCell).Value = "dBm"
            mysheet.Protect(Contents:=True, Scenarios:=True, UserInterfaceOnly:=True)
        Else
            m_MeterReferencePower = kmcMeter.Reference
            txtRefDisplay.Text = General.Application.Format(m_MeterReferencePower, "#0.00")
            mysheet.Range(UnitCell).Value = "dBr"
        End If
        m_RelativeModeChanged = False
        Exit Sub
L0:
        GerrorMessenger(4, 14)
    End Sub

    Private Sub setReturnLossKey()
        ' Using the Meter state: Sets meter return loss key state.
        Dim em As KiDrv2Lib.ErrMsgs = New KiDrv2Lib.ErrMsgsClass()
        ' The ErrMsgs object is created even when this early exit leaves it unused.
        If (Not kmcMeter.LinkState) Then Exit Sub
        ' Return loss key enabled only if the meter supports it
        cmdReturnLoss.Enabled = kmcMeter.SupportReturnLoss
        em.GetMessage(1004121)
        ' Parts 6 and 7 of the same localised message supply the two captions.
        If kmcMeter.ReturnLossMode Then
            cmdReturnLoss.Caption = em.Part(6)
        Else
            cmdReturnLoss.Caption = em.Part(7)
        End If
    End Sub

    Public Sub Dispatch(ByVal CtrlName As String)
        'Handle commands buttons for Current Sheet

        Dim str As String
        str = CtrlName

    End Sub

    ''' <summary>
    ''' Finds the sheet by name and walks its OLE objects, which are indexed from 1. Each control is
    ''' matched by its Name and assigned to a field, and assigning to a WithEvents field attaches
    ''' its handlers. Unknown names go only to debug output. An exception shows a message box and
    ''' leaves every later control unbound.
    ''' </summary>
    Public Sub New()
        Dim i As Integer

        Try
            mysheet = CType(workbook.Sheets("Meter Reading"), Excel.Worksheet)

            For i = 1 To mysheet.OLEObjects.count
                ' Loop through each OLE Control on worksheet,
                Dim sh As Excel.OLEObject = mysheet.OLEObjects(i)
                Select Case sh.Object.Name
                    Case "kmcMeter" : kmcMeter = sh.Object : sh.Visible = True : sh.Visible = False
                    Case "cmdConnect" : cmdConnect = sh.Object
                    Case "cmdHold" : cmdHold = sh.Object
                    Case "cmdRelative" : cmdRelative = sh.Object
                    Case "cmdReturnLoss" : cmdReturnLoss = sh.Object
                    Case "cmdSetRef" : cmdSetRef = sh.Object
                    Case "cmdDefineRef" : cmdDefineRef = sh.Object
                    Case "Image1" : Image1 = sh.Object
                    Case "spbUpDown" : spbUpDown = sh.Object
                    Case "Label1" : Label1 = sh.Object
                    Case "txtDisplay" : txtDisplay = sh.Object
                    Case "txtRefDisplay" : txtRefDisplay = sh.Object
                    Case "txtLambdaDisplay" : txtLambdaDisplay = sh.Object
                    Case "txtRefValue" : txtRefValue = sh.Object
                    Case Else : Debug.WriteLine("Todo:" & sh.Object.Name)
                End Select
            Next i
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

End Class
End Namespace
