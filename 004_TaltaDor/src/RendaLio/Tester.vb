Option Explicit On
Imports KiDrv2Lib
Namespace RendaLio
Public Class Tester
    Private m_Connecting As Boolean
    Private m_StartupConnect As Boolean
    Private m_ConnectCount As Integer
    Private m_VersionWarned As Boolean
    Private m_Hidden As Hidden
    Private m_ConnHolder As ConnHolder
    Private m_Meter As KIMeter

    Public Property StartupConnect() As Object
        Get
            Return m_StartupConnect
        End Get
        Set(ByVal Value As Object)
            m_StartupConnect = CBool(Value)
        End Set
    End Property


    Public Function SelectMeterPort(ByVal objMeter) As Boolean
        'Purpose: Show user dialog for COM Port and baud rate selection
        'Parameters:
        '   objMeter - as ConnHolder object
        'Returns:
        '   True if user selected a port
        On Error GoTo ErrHandler

        ' Port and speed go to GetLinkParams ByVal, so the pick is kept in the hidden
        ' variables and read back from there into m_MeterPort and m_MeterSpeed.
        ThisWorkbook.m_PortSelected = GetLinkParams(objMeter, ThisWorkbook.m_MeterPort, ThisWorkbook.m_MeterSpeed, True)
        If ThisWorkbook.m_PortSelected Then
            ThisWorkbook.m_MeterPort = CInt(Val(m_Hidden.GetVariable("RS232 Port")))
            ThisWorkbook.m_MeterSpeed = CLng(Val(m_Hidden.GetVariable("RS232 Speed")))
        End If
        Return ThisWorkbook.m_PortSelected

ErrHandler:
        GerrorMessenger(0, 1)
    End Function

    Public Sub Disconnect()
        If m_ConnHolder IsNot Nothing Then
            m_ConnHolder.UnLink(True)
        End If
    End Sub

    Function ConnectMeter(ByVal objMeter) As Boolean
        'Purpose: Reestablish connection to meter after it has been
        '         removed and reconnected.
        'Objective:
        '-- procedure is entered when equipment is connected to port, before
        '   meter power is turned on
        '-- a connection is established and verified before exiting this procedure
        '-- upon exit, any meter selection data are stored on meter form
        Dim bErr As Boolean
        Dim bLinkNow As Boolean
        Dim dv As WelsaNix2000.frmKitsError
        Dim nCmd As Integer
        Dim strErr As String
        Dim m_ErrMsgs As New ErrMsgs
        Dim ErrLink As Integer

        ' Re-entry guard. Every exit after this point has to clear m_Connecting, or later connect
        ' attempts return False at once.
        If m_Connecting Then
            Exit Function
        End If
        m_Connecting = True
        ' With StartupConnect set, only the first attempt runs. Later calls return False without
        ' touching the port.
        If m_StartupConnect And m_ConnectCount > 0 Then
            m_Connecting = False
            Exit Function
        End If

        m_ConnectCount = m_ConnectCount + 1
        ThisWorkbook.m_MeterSpeed = CLng(Val(m_Hidden.GetVariable("RS232 Speed")))
        ThisWorkbook.m_MeterPort = CInt(Val(m_Hidden.GetVariable("RS232 Port")))
        bErr = False
        ' Stays -1 unless AutoLink succeeds.
        ThisWorkbook.m_StartupPort = -1
        Try
            ' Any link already held by the caller's meter is dropped before relinking. Failures
            ' are ignored.
            If CBool(objMeter.LinkState) Then
                objMeter.UnLink()
            End If
        Catch ex As Exception

            'deliberate
        End Try

        Try
            ' Loads the message parts that Part(0) to Part(3) read below.
            m_ErrMsgs.GetMessage(1000021)
        Catch ex As Exception

            'ignore
            'deliberate
        End Try

        bLinkNow = True
        ' The loop repeats only when the error dialog returns 4 (retry). ManualRetry sets bErr,
        ' which ends the loop and opens the port dialog below.
        Do While bLinkNow And Not bErr
            bLinkNow = False
            Try
                If m_ConnHolder Is Nothing Then
                    m_ConnHolder = New ConnHolder
                End If

                Try
                    SetWaitCursor()
                    If Not m_ConnHolder.LinkState Then
                        Try
                            ErrLink = m_ConnHolder.AutoLink(CShort(ThisWorkbook.m_MeterPort), ThisWorkbook.m_MeterSpeed)
                            ' AutoLink returns the port it linked on, negated when a version
                            ' warning is due, so Abs gives the port either way. For example, -3
                            ' means port 3 and one warning.
                            ThisWorkbook.m_MeterPort = Math.Abs(ErrLink)
                            ThisWorkbook.m_StartupPort = ThisWorkbook.m_MeterPort
                            ' The version warning is shown at most once per Tester instance,
                            ' however many reconnects follow.
                            If ErrLink < 0 And Not m_VersionWarned Then
                                GtextMessenger(0, 2, m_ErrMsgs.Part(2), m_ProgName & m_ErrMsgs.Part(3))
                                m_VersionWarned = True
                            End If
                            m_Hidden.SetVariable("RS232 Port", CStr(ThisWorkbook.m_MeterPort), False)
                        Catch exres As Runtime.InteropServices.COMException
                            strErr = m_ErrMsgs.Part(0) & Err.Number & ", " & _
                                   m_ErrMsgs.Part(1) & " 00-01" & vbCrLf & Err.Description
                            ErrLink = 0
                            RestoreCursor()
                            Try
                                Using New EnableThemingInScope(True)
                                    dv = New WelsaNix2000.frmKitsError(General.Application)
                                    dv.Message = strErr
                                    dv.EnableExit = m_StartupConnect
                                    dv.ProgName = m_ProgName
                                    dv.Show()
                                End Using
                            Catch ex As Exception
                                'ignore
                            End Try
                            nCmd = dv.UserSel
                            bErr = dv.ManualRetry
                            ' 1 sets StartupState to 1 and stops. 4 retries. Any other choice sets
                            ' StartupState to -1 and stops.
                            If nCmd = 1 Then
                                ThisWorkbook.m_StartupState = 1
                                m_Connecting = False
                                Exit Function
                            ElseIf nCmd = 4 Then
                                bLinkNow = True
                            Else
                                ThisWorkbook.m_StartupState = -1
                                m_Connecting = False
                                Exit Function
                            End If
                        End Try
                    Else
                        ' Already linked, so the stored port is treated as found and Link below
                        ' still runs.
                        ErrLink = ThisWorkbook.m_MeterPort
                    End If
                Catch ex As Exception
                    ThisWorkbook.m_PreviousConnectFail = True
                    m_Connecting = False
                    RestoreCursor()
                    GerrorMessenger(0, 2)
                    Return False
                Finally
                    Try
                        RestoreCursor()
                    Catch ex As Exception

                        'deliberate
                    End Try
                End Try

            Catch ex As Exception

                'deliberate
            End Try
        Loop

        If bErr Then
            If SelectMeterPort(m_ConnHolder) Then
                ErrLink = m_ConnHolder.PortId
            Else
                m_Connecting = False
                Exit Function
            End If
        End If

        Try
            ' ErrLink is used as a Boolean. Zero skips Link but still reports success. After a
            ' manual pick it holds PortId.
            If ErrLink Then
                ' Only the port is passed here. The speed read earlier is used by AutoLink alone.
                objMeter.Link(ThisWorkbook.m_MeterPort)
            End If
            RestoreCursor()
            ThisWorkbook.m_PreviousConnectFail = False
            ConnectMeter = True
            m_Connecting = False
        Catch ex As Exception
            ThisWorkbook.m_PreviousConnectFail = True
            m_Connecting = False
            RestoreCursor()
            GerrorMessenger(0, 2)
            Return False
        End Try

    End Function

    Public Function GetProductID(ByRef PID As String, ByRef SN As String, _
              ByRef Vers As String, ByRef strDir As String, ByRef IsFree As Boolean) As Boolean
        'Purpose: Get generic product ID and meter serial number and
        '         return as strings
        'Objectives:
        '-- Behaves consistently regardless of equipment connected (or not)
        Dim ks As Object

        On Error GoTo ErrHandler

        GetProductID = False
        PID = "No Product ID"
        ' Stays True unless the driver version string ends in something other than "F".
        IsFree = True ' default to agressive security
        ks = New KiDrv2Lib.KIMeter
        If ks Is Nothing Then
            Exit Function
        End If

        strDir = ks.Directory
        SN = ks.LicenseSerialNo
        Vers = ks.DriverVersion
        If Right(Vers, 1) <> "F" Then
            IsFree = False
        End If

        ' A negative version returns False, with the directory, serial and version already filled
        ' in.
        If Val(Vers) < 0 Then
            Exit Function
        End If

        ' From here on errors are ignored, so the function reports True.
        On Error Resume Next

        m_CompanyName = "Sollemex"
        m_MainMenuName = "Sollemex"
        m_ProgName = "KITS"
        m_HelpFile = "Kitshlp.hlp"

        If m_ProgName = "NBT Soft" And Vers = "2.20U" Then
            'special case
            m_PID = "Northbeam Soft 2.21U"
            Vers = "2.21U"
        Else
            m_PID = m_ProgName & " " & Vers
        End If

        PID = m_PID
        GetProductID = True
        Exit Function

ErrHandler:
        GerrorMessenger(11, 1)
    End Function

    Public Function FindConnectPort(Optional ByVal Speed As Long = 9600) As Boolean
        'Purpose: Locate available port and set intended port and speed
        Dim Port As Integer
        Dim ks As KIMeter = New KIMeter

        FindConnectPort = False
        On Error Resume Next
        ' Ports 1 to 4 are tried in order and the first that links wins. The link is released at
        ' once. If none links, nothing is stored and False is returned.
        For Port = 1 To 4
            ks.Link(CShort(Port), Speed)
            If Err.Number = 0 Then
                m_Hidden.SetVariable("RS232 Port", CStr(Port), False)
                m_Hidden.SetVariable("RS232 Speed", CStr(Speed), False)
                ThisWorkbook.m_MeterPort = Port
                ThisWorkbook.m_MeterSpeed = Speed
                ThisWorkbook.m_PortSelected = True
                FindConnectPort = True
                ks.UnLink(True)
                Exit For
            Else
                Err.Clear()
            End If
        Next Port
    End Function

    Public Function FindMeterSpeed(ByVal objConn As Object, ByVal Port As Integer) As Integer
        'Purpose: find port speed quickly
        'Returns: speed if found or 0 if not found
        'Objective:
        '-- returns the first meter speed it finds from a short list
        '-- returns as fast as possible (connection or no connection)
        Dim nErr As Integer

        On Error Resume Next

        ' Speeds are tried in the order 9600, 19200, 38400. AutoLink's result is stored as the
        ' port through Abs.
        nErr = CInt(objConn.AutoLink(Port, 9600))

        If Err.Number = 0 Then
            'found it
            Err.Clear()
            FindMeterSpeed = 9600
            ThisWorkbook.m_MeterPort = Math.Abs(nErr)
            Exit Function
        End If

        Err.Clear()
        nErr = CInt(objConn.AutoLink(Port, 19200))
        If Err.Number = 0 Then
            Err.Clear()
            FindMeterSpeed = 19200
            ThisWorkbook.m_MeterPort = Math.Abs(nErr)
            Exit Function
        End If

        Err.Clear()
        nErr = CInt(objConn.AutoLink(Port, 38400))
        If Err.Number = 0 Then
            Err.Clear()
            FindMeterSpeed = 38400
            ThisWorkbook.m_MeterPort = Math.Abs(nErr)
            Exit Function
        End If

        FindMeterSpeed = 0
    End Function

    Private Function GetLinkParams(ByVal objConn As Object, ByVal Port As Integer, ByVal Speed As Long, ByVal GChange As Boolean) As Boolean
        'Purpose: Get Comm Port and speed selection from user
        'Parameters:
        '   objConn - ConnHolder object
        '   Port - port to use (0 for automatic). Ignored if objConn is Nothing.
        '   Speed - speed to use ("0" for automatic). Ignored if objConn Is Nothing.
        '   GChange - True to modify general long term connect state
        '   Returns:
        '   True if selection is made

        Dim frm As frmVILink2 = New frmVILink2
        Dim retval As Boolean
        Dim Canceled As Boolean

        Try
            If objConn Is Nothing Then
                Exit Try
            End If
            frm.objConn = objConn
            frm.ComPort = CInt(Val(m_Hidden.GetVariable("RS232 Port")))
            frm.Baudrate = CLng(Val(m_Hidden.GetVariable("RS232 Speed")))
            frm.Show()
            Port = frm.ComPort
            Speed = frm.Baudrate
            Canceled = frm.Canceled
            frm = Nothing
            ' With GChange False, the dialog choice is not saved to the hidden variables.
            If Not Canceled And GChange Then
                m_Hidden.SetVariable("RS232 Port", CStr(Port), False)
                m_Hidden.SetVariable("RS232 Speed", CStr(Speed), False)
            End If
            retval = Not (Canceled)
        Catch ex As Exception
            GerrorMessenger(11, 2)
        End Try
        ' False when objConn is Nothing, the dialog is cancelled, or an error occurs.
        Return retval
    End Function

    Private Function ToggleConnectButton() As String
        Try
            If m_Meter.LinkState Then
                ' Caption text is message 1004142, part 2 while linked and part 5 otherwise.
                ' Returns Nothing on error.
                Return m_tester.LegacyError(1004142, 2)
            Else
                Return m_tester.LegacyError(1004142, 5)
            End If

        Catch ex As Exception

            'deliberate
        End Try
    End Function

    'private helper
    Private Function MeterReconnect(ByRef strCaption As String) As Boolean
        ' When already linked, the caption is left as it is.
        If m_Meter.LinkState Then
            Return True
        End If

        'Reconnect
        Try
            If m_tester.ConnectMeter(m_Meter) Then
                strCaption = ToggleConnectButton()
                Return m_Meter.LinkState
            End If
        Catch ex As Exception
            Debug.Assert(False, ex.Message)
        End Try

    End Function
    'Connect/disconnect meter

    Public Sub OnConnectButton(ByRef strCaption As String)
        Try

            ' Also disconnects when the caption shows message 1004031 part 1, even if the meter
            ' reports no link.
            If (m_Meter.LinkState) Or (strCaption = m_tester.LegacyError(1004031, 1)) Then
                'Meter is connected or "Start" is showing, disconnect

                m_Meter.UnLink(True)
                m_tester.Disconnect()
                strCaption = ToggleConnectButton()
                ThisWorkbook.m_AutoConnect = False

            Else
                If MeterReconnect(strCaption) Then
                    ' connected
                    ThisWorkbook.m_AutoConnect = True
                End If
            End If
        Catch ex As Exception

            'ignore
            'deliberate
        End Try
    End Sub

    Public Function MemConvertToNo(ByVal indx As Long) As String
        'Purpose: find specified index
        'Returns: name of form
        'Objective:
        '-- meter is connected before this routine is called.

        Try

            ' Returns Nothing when the meter is not linked.
            If m_Meter.LinkState Then
                Return m_Meter.MemTranslateToNumber(CInt(indx))
            End If

        Catch ex As Exception

            Debug.Assert(False, ex.Message)

        End Try
    End Function

    Function MemInspectCell(ByVal memIdx As Long, ByVal Lambda1 As Double, ByVal Lambda2 As Double, ByRef L1 As Double, _
        ByRef L2 As Double, ByRef m1 As Boolean, ByRef m2 As Boolean, ByRef OrgType As Integer) As Boolean
        'Purpose: read the indexed cell and determine if its wavelength is close to
        '         either Lambda1 or Lambda 2
        'Method:
        '-- if two wavelengths are configured, then only the first is tested
        Dim m As KiDrv2Lib.KIMemData

        Try
            ' True also when the meter is unlinked or the cell is empty. Only an exception returns
            ' False.
            MemInspectCell = True
            If Not m_Meter.LinkState Then
                'exit
                Exit Function
            End If

            ' Outputs are reset only once the meter is linked. An unlinked call leaves the
            ' caller's values as they were.
            m1 = False
            m2 = False
            L1 = 0.0#
            L2 = 0.0#
            m = m_Meter.MemLoc(CInt(memIdx))
            ' Result codes: 4 means no data, 6 is type 1, and 7 is type 3 on meters with return
            ' loss. Otherwise 4 is kept for type 3. One wavelength gives 1, two give 2, or 8 when
            ' the type is 6.
            OrgType = 4
            If (m.Type = 0) Or (m.Count = 0) Or (m.Type > 6) Then
                'no data
                Exit Function
            End If

            L1 = m.Wavelength(0)
            If m.Type = 1 Then
                OrgType = 6
                'exit
                Exit Function
            ElseIf m.Type = 3 Then
                If m_Meter.SupportReturnLoss Then
                    OrgType = 7
                End If
                Exit Function
            End If

            If L1 = 0.0# Then
                'exit
                Exit Function
            End If
            ' A wavelength matches when strictly within 5 of either target. For example, 1314
            ' matches 1310 but 1315 does not.
            If (Math.Abs(L1 - Lambda1) < 5#) Or (Math.Abs(L1 - Lambda2) < 5#) Then
                m1 = True
            End If

            ' With two stored wavelengths, the second is tested as well.
            If m.Count = 2 Then
                If m.Type = 6 Then
                    OrgType = 8
                Else
                    OrgType = 2
                End If

                L2 = m.Wavelength(1)
                If Math.Abs(L2 - Lambda1) < 5# Or Math.Abs(L2 - Lambda2) < 5# Then
                    m2 = True
                End If
            Else
                OrgType = 1
            End If
            Exit Function

        Catch exCom As Runtime.InteropServices.COMException
            ' Process COM exceptions here
            MemInspectCell = False

        Catch ex As Exception
            MemInspectCell = False
            Debug.Assert(False, ex.Message)
        Finally
            m = Nothing

        End Try
    End Function

    Public Function TurnSourceOn(ByVal Device As Integer) As Double
        'Purpose: turn on the indexed source and return the center wavelength
        Try
            m_Meter.CurrentDevice = CShort(Device)
            ' Returns 0 if selecting the device or reading its wavelength fails.
            TurnSourceOn = m_Meter.DeviceWavelength(0)
        Catch ex As Exception
        End Try

    End Function

    Public Function SourceWavelengths() As String
        'Purpose: retrieve each active device wavelength.
        'Objective: reads the meter
        Dim n, ns As Integer
        Dim wv As Double
        Dim wv2 As Double
        Dim m_strlWavelengths As String
        Dim ex As Exception


        Try
            m_strlWavelengths = ""

            ns = m_Meter.DeviceCount

            ' Empty when fewer than two devices exist. Otherwise a comma list, for example
            ' "1310,1550".
            If ns > 1 Then
                wv = m_Meter.DeviceWavelength(0)
                wv2 = m_Meter.DeviceWavelength(1)
                m_strlWavelengths = CStr(wv) & "," & CStr(wv2)
                For n = 2 To ns - 1
                    wv2 = m_Meter.DeviceWavelength(n)
                    m_strlWavelengths = m_strlWavelengths & "," & CStr(wv2)
                Next n
            End If

        Catch ex
            Debug.WriteLine(ex.Message)

        Finally
            ' Set in Finally, so a failure partway through returns the wavelengths read so far.
            SourceWavelengths = m_strlWavelengths

        End Try
    End Function

    Public Function DeviceWavelengths() As String
        'Purpose: retrieve each actual wavelength available to or selected on each device.
        'Objective: reads the meter
        Dim n, ns As Integer
        Dim wv As Double
        Dim wv2 As Double
        Dim m_strlWavelengths As String
        Dim ex As Exception

        Try
            m_strlWavelengths = ""
            ns = m_Meter.NumberOfWavelengths
            If ns > 1 Then
                wv = m_Meter.Wavelength(0)
                wv2 = m_Meter.Wavelength(1)
                ' Empty also when the first two wavelengths are equal.
                If wv <> wv2 Then
                    m_strlWavelengths = CStr(wv) & "," & CStr(wv2)
                    For n = 2 To ns - 1
                        wv2 = m_Meter.Wavelength(n)
                        m_strlWavelengths = m_strlWavelengths & "," & CStr(wv2)
                    Next n
                End If
            End If

        Catch ex
            Debug.WriteLine(ex.Message)

        Finally
            DeviceWavelengths = m_strlWavelengths

        End Try
    End Function

#Region "Autotest"
    ''' <summary>
    ''' Shared between the calling thread and the timer thread. Counts are changed with Interlocked
    ''' for that reason.
    ''' </summary>
    Class AutotestTimerState
        Public SomeValue As Integer
        Public TimerReference As System.Threading.Timer
        Public TimerCanceled As Boolean
        Public MatchedCount As Integer
        Public ExpectedCount As Integer
    End Class

    Class AutotestReceiveState
        ''' <summary>
        ''' Only indices 1 and 2 are used. Index 0 is never read.
        ''' </summary>
        Public ATD(2) As KiDrv2Lib.KIATData
        Public ATI(2) As KiDrv2Lib.KIATData
        Public Matched(2) As Boolean
        Public WaitingForFreshRead(2) As Boolean
        Public Wavelengths(2) As Double
        Public Data As AutotestDataClass
    End Class
    Private m_AutotestReceive As AutotestReceiveState

    Public Function AutotestReceive(ByVal ExpectedCount As Integer, _
      ByVal Wavelength1 As Double, ByVal Wavelength2 As Double) As AutotestDataClass

        Dim TimerCount As Integer
        Dim StateObj As New AutotestTimerState
        StateObj.TimerCanceled = False
        StateObj.SomeValue = 1
        StateObj.MatchedCount = 0
        m_AutotestReceive.Matched(1) = False
        m_AutotestReceive.Matched(2) = False
        m_AutotestReceive.WaitingForFreshRead(1) = False
        m_AutotestReceive.WaitingForFreshRead(2) = False
        StateObj.ExpectedCount = ExpectedCount
        m_AutotestReceive.Wavelengths(1) = Wavelength1
        m_AutotestReceive.Wavelengths(2) = Wavelength2

        ' Create a timer that calls a procedure every 2 sec.
        ' Note: There is no Start method; the timer starts running as 
        ' soon as it is created. The timer callback can execute on a different
        ' ThreadPool thread than the thread that created the timer.
        Dim TimerDelegate As System.Threading.TimerCallback = _
          AddressOf DataReceiveTimer
        ' The timer does no reading. Its callback only disposes the timer once TimerCanceled is
        ' set.
        Dim StateTimer As System.Threading.Timer = _
            New System.Threading.Timer(TimerDelegate, StateObj, 2000, 2000)

        StateObj.TimerReference = StateTimer

        ' A single direct call to the timer procedure before starting to ensure 
        ' that something happens.
        AutotestReceiveTimer(StateObj)

        ' Polling covers about three seconds in total: an immediate read, one after two seconds,
        ' then up to ten more 100 ms apart.
        System.Threading.Thread.Sleep(2000)

        ' Another call. Notice that the timer procedure executes on a different thread.
        ' You can have race conditions if both procedures attempt to access the same resource.
        AutotestReceiveTimer(StateObj)

        For TimerCount = 0 To 9
            If StateObj.TimerCanceled Then
                Exit For
            End If
            System.Threading.Thread.Sleep(100)
            AutotestReceiveTimer(StateObj)
        Next
        If StateObj.TimerCanceled Then
            ' The same Data instance is returned on every call, so a later run overwrites earlier
            ' results.
            AutotestReceive = m_AutotestReceive.Data
        Else
            ' Marks the run as finished so the next timer tick disposes the timer. Nothing is
            ' returned for a partial match.
            StateObj.TimerCanceled = True
            AutotestReceive = Nothing
        End If
    End Function

    Private Sub DataReceiveTimer(ByVal StateObj As Object)
        Dim state As AutotestTimerState
        Dim TempSome As Integer
        Try
            state = CType(StateObj, AutotestTimerState)
            TempSome = state.SomeValue
            Threading.Interlocked.Increment(state.SomeValue)
            System.Threading.Thread.CurrentThread.Priority = System.Threading.ThreadPriority.Normal
            If state.TimerCanceled Then
                state.TimerReference.Dispose()
                If state.MatchedCount < state.ExpectedCount Then
                    'Something for debugging: report failure
                End If

            End If
        Catch ex As Exception
            ' Handle the exception.
            Try
                state = CType(StateObj, AutotestTimerState)
                state.SomeValue = 0 ' Always re-enter.
                state.TimerCanceled = True
            Catch Error2 As Exception
                Debug.Assert(False, ex.Message)
            End Try
            ' Display the exception.
            System.Diagnostics.Debug.WriteLine(ex.Message)

            System.Threading.Thread.CurrentThread.Abort()
        End Try
    End Sub

    Private Sub AutotestReceiveTimer(ByRef StateObj As Object)
        Dim ConnIndex As Integer
        Dim State As AutotestTimerState
        Dim WaveIndex As Integer
        Try
            State = CType(StateObj, AutotestTimerState)
            For WaveIndex = 1 To 2
                If Not m_AutotestReceive.Matched(WaveIndex) Then
                    If m_AutotestReceive.WaitingForFreshRead(WaveIndex) Then
                        If m_AutotestReceive.ATD(WaveIndex).GetCurrent Then
                            'Save
                            'Note: if you want to peek at the change and/or start measuring again,
                            '      the you have to do that right away - otherwise the timer will
                            '      examine and change the ATD(WaveIndex) object.
                            'Note: if you are no longer waiting for the timer to start the new
                            '        measurement, then be sure to Dispose and set the obect to Nothing.
                            Debug.WriteLine("Power " & CStr(WaveIndex) & "=" & CStr(m_AutotestReceive.ATD(WaveIndex).PowerReading))
                            With m_AutotestReceive.Data.Wavelength(WaveIndex)
                                ' Readings are floored. Power below -70 becomes -70, for example
                                ' -82.4 gives -70. Return loss is floored at -75. Source power is
                                ' raised to at least 70.
                                .PowerReading = CDbl(IIf(m_AutotestReceive.ATD(WaveIndex).PowerReading < -70.0, -70.0, m_AutotestReceive.ATD(WaveIndex).PowerReading))
                                .SourcePower = CDbl(IIf(m_AutotestReceive.ATI(WaveIndex).SourcePower < 70.0, 70.0, m_AutotestReceive.ATI(WaveIndex).SourcePower))
                                .LocalRef = CDbl(m_AutotestReceive.ATI(WaveIndex).Reference)
                                .ReturnLoss = CDbl(IIf(m_AutotestReceive.ATD(WaveIndex).LocalReturnLoss < -75.0, -75.0, m_AutotestReceive.ATD(WaveIndex).LocalReturnLoss))
                                .RemotePowerReading = CDbl(IIf(m_AutotestReceive.ATD(WaveIndex).RemotePowerReading < -70.0, -70.0, m_AutotestReceive.ATD(WaveIndex).RemotePowerReading))
                                .RemoteReturnLoss = CDbl(IIf(m_AutotestReceive.ATD(WaveIndex).RemoteReturnLoss < -75.0, -75.0, m_AutotestReceive.ATD(WaveIndex).RemoteReturnLoss))
                                .RemoteRef = CDbl(m_AutotestReceive.ATI(WaveIndex).RemoteReference)
                            End With

                            m_AutotestReceive.Matched(WaveIndex) = True
                            Threading.Interlocked.Increment(State.MatchedCount)
                        End If
                    Else
                        ' Find active 2-way measurement
                        For ConnIndex = 1 To 4
                            m_AutotestReceive.ATI(WaveIndex) = m_Meter.AutoTest2WayInfo(ConnIndex)
                            If m_AutotestReceive.ATI(WaveIndex) IsNot Nothing Then
                                m_AutotestReceive.Data.RemoteSerial = m_AutotestReceive.ATI(WaveIndex).RemoteSerialNo
                                ' The tolerance here is 4 or less, tighter than the under-5 test
                                ' in MemInspectCell. For example, 1310 matches 1306 but not 1305.
                                If Math.Abs(m_AutotestReceive.Wavelengths(WaveIndex) - m_AutotestReceive.ATI(WaveIndex).Wavelength) <= 4 Then
                                    m_AutotestReceive.ATD(WaveIndex) = m_Meter.AutoTest2WayData(ConnIndex)
                                    If m_AutotestReceive.ATD(WaveIndex) IsNot Nothing Then
                                        m_AutotestReceive.WaitingForFreshRead(WaveIndex) = True
                                        Exit For
                                    End If

                                End If
                            End If
                        Next
                    End If
                End If
            Next
            ' Once ExpectedCount wavelengths are matched, polling stops. The next timer tick then
            ' disposes the timer.
            If State.MatchedCount >= State.ExpectedCount Then
                Debug.WriteLine("Matched all")
                State.TimerCanceled = True
            End If
        Catch ex As Exception
            Debug.WriteLine(ex.Message)
        End Try

    End Sub
#End Region

    Public Property Meter() As Object
        Get
            Return m_Meter
        End Get
        Set(ByVal Value As Object)
            'do not change
            System.Diagnostics.Debug.Assert(False)
        End Set
    End Property

    Public Function LegacyError(ByVal nMsgCat As Integer, ByVal nCode As Integer) As String
        Dim s As String
        Dim m_ErrMsgs As New ErrMsgs

        m_ErrMsgs.GetMessage(nMsgCat)
        If nCode > m_ErrMsgs.PartCount Then
            'what???
            Debug.Assert(False, "Legacy Error code not found")
            GoTo NoMessage
        End If

        ' nCode is 1-based against the zero-based parts. A code past PartCount returns Nothing.
        s = m_ErrMsgs.Part(nCode - 1)
NoMessage:
        m_ErrMsgs = Nothing
        LegacyError = s
    End Function
    Public Sub New(ByVal h As Hidden)
        m_Hidden = h
        m_Meter = New KIMeter
        m_AutotestReceive = New AutotestReceiveState
        ' Data is created once here and reused by every autotest run.
        m_AutotestReceive.Data = New AutotestDataClass
    End Sub

End Class
End Namespace
