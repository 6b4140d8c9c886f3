Option Explicit On 
Imports System.Data
Imports System.Threading
Namespace SelvaRo
Public Class Tester
    Private Const ModNum As Integer = 65

    Public netMeter As kits.netMeter ' Meter Interfacing object

    '*******************************************
    '* m_MeterChanged, MeterSerialNo, WorkOffline and m_MeterPort are used by....
    '*
    '* KIOfflineWavelengths(),  frmProgram.frmProgramVC_Shown,
    '* TestSelection.connect_Click
    '*******************************************
    Public m_MeterPort As Short ' Configured Port
    Public m_MeterChanged As Boolean = False '   a flag to check if a different meter is connected from last time

    '   keep a record of the last meter serial number
    Public MeterSerialNo As Long = -1
    Public WorkOffline As Boolean

    '******************************************

    Private m_MeterSpeed As Integer ' Configured Speed

    '****************************************************************************************
    '* ToggleConnectButton()
    ' 
    '   Description:    
    '       Calls the appropriate connect or disconnect
    '       method based on the lamp's state.
    '       
    '   Parameters:     none
    '
    '*****************************************************************************************

    Public Sub ToggleConnectButton()
        Dim strMsg As String

        Try

            'Unlink from the meter
            If netMeter.LinkState Then
                netMeter.Unlink()

                'Else find and Link to the meter
            Else
                ' The connect path passes iDlg = False, so a failed search shows the connect-error
                ' dialog.
                ConnectnetMeter(False, m_MeterPort, m_MeterSpeed)

            End If


        Catch oEx As Exception
            strMsg = oEx.Message
            LorraTra.General.GerrorMessenger(ModNum, 1, strMsg)
        End Try

    End Sub

    '****************************************************************************************
    '* MemConvertToNo()
    '
    '   Description:    
    '       Get the memory number at the specified location
    ' 
    '   Parameters:     
    '       indx - index of memory location to inspect
    '
    '   Returns:        Return String
    '*****************************************************************************************

    Public Function MemConvertToNo(ByVal indx As Long) As String
        Dim strMsg As String
        Dim strA As String = ""

        Try
            If netMeter.LinkState Then
                strA = netMeter.MemTranslateToNumber(indx)
            End If

        Catch oEx As Exception
            strMsg = oEx.Message
            LorraTra.General.GerrorMessenger(ModNum, 2, strMsg)
        End Try

        ' Returns an empty string when the meter is not linked or the lookup fails.
        Return strA
    End Function

    '****************************************************************************************
    '* MemInspectCell()
    '
    '   Description:    
    '       Utilizes the appropriate Memory Cell Interface
    '       which populates the type parameter with the
    '       appropriate memory table value.
    ' 
    '   Parameters:     inputs:
    '                       memIdx - index of memory location to inspect
    '
    '                   outputs:
    '                       OrgType - original type to be updated
    '*****************************************************************************************

    Public Function MemInspectCell(ByVal memIdx As Long, ByRef OrgType As Integer) As Boolean
        Dim wavelngth1 As Double
        Dim wavelngth2 As Double

        Dim hasFirst As Boolean = False
        Dim hasSecond As Boolean = False

        Dim wav1 As Double = 0.0
        Dim wav2 As Double = 0.0

        Dim oCell As netMemCell

        Dim strMsg As String

        Try
            ' The result is True on every path except an exception. OrgType, not the return value,
            ' carries the outcome.
            MemInspectCell = True
            If Not netMeter.LinkState Then Exit Function

            oCell = netMeter.MemLoc(memIdx)
            ' OrgType starts at 4. Empty cells, cells with no count, cell types above 6, type 3
            ' without return-loss support, and a zero wavelength all leave it at 4.
            OrgType = 4
            If (oCell.GetType = 0) Or (oCell.GetCount = 0) Or (oCell.GetType > 6) Then Exit Function

            wav1 = oCell.GetWavelength

            'If the true number type is a reference then make sure there is a local wavelength
            If oCell.GetType = 1 Then
                OrgType = 6
                Exit Function
            End If

            If oCell.GetType = 3 Then
                If netMeter.SupportReturnLoss Then
                    ' If the meter lacks return-loss support, OrgType stays 4.
                    OrgType = 7
                End If
                Exit Function
            End If

            'Else make sure that a wavelength is supported by the meter
            If (wav1 = 0) Then Exit Function

            'Determine which wavelengths are supported
            If (System.Math.Abs(wav1 - wavelngth1) < 5) Or (System.Math.Abs(wav1 - wavelngth2) < 5) Then hasFirst = True

            'If there are two wavelengths do the extra work
            If (oCell.GetCount = 2) Then
                'If the dual value is a master REF use bireference
                If (oCell.GetType = 6) Then
                    OrgType = 8
                Else
                    OrgType = 2
                End If

                'Make sure the second wavelength is supported
                wav2 = oCell.GetWavelength(1)
                If (System.Math.Abs(wav2 - wavelngth1) < 5) Or (System.Math.Abs(wav2 - wavelngth2) < 5) Then
                    hasSecond = True
                Else
                    ' Exiting here keeps the 2 or 8 already set above.
                    Exit Function
                End If
            Else
                ' Any count other than 2 is treated as a single-wavelength cell.
                OrgType = 1
            End If


        Catch oEx As Exception
            MemInspectCell = False
            strMsg = oEx.Message
            LorraTra.General.GerrorMessenger(ModNum, 3, strMsg)
        Finally
            oCell = Nothing
        End Try
    End Function

    '****************************************************************************************
    '* TurnSourceOn()
    '
    '   Description:    
    '       Turns On Source and Gets Wavelength
    ' 
    '   Parameters:     
    '       Device - Source to Turn On
    '
    '   Returns:        Wavelength of specified device
    '*****************************************************************************************

    Public Function TurnSourceOn(ByVal Device As Byte) As Double
        Dim strMsg As String

        ' On an exception, the function returns 0, the default Double, as the wavelength.
        Try
            netMeter.CurrentDevice(Device)
            TurnSourceOn = netMeter.DeviceWavelength()

        Catch oEx As Exception
            strMsg = oEx.Message
            LorraTra.General.GerrorMessenger(ModNum, 4, strMsg)
        End Try
    End Function

    '****************************************************************************************
    '* Autotest2WayReceive()
    '
    '   Description:    
    '       Perform a 2-WAY AUTOTEST and receive the data.
    ' 
    '   Parameters:     
    '
    '   Returns:        Return AutotestReceiveData Object
    '*****************************************************************************************

    Public Function Autotest2WayReceive() As LorraTra.AutotestReceiveData
        Dim Receive As New LorraTra.AutotestReceiveData
        Dim AT() As kits.netATData
        Dim ATcnt() As kits.netATData
        Dim i As Integer
        Dim j As Integer
        ' BadWL has indices 0 to 4, so this routine handles at most five configured wavelengths.
        ' After the search, an entry holds the autotest slot (1 to 4) where data was found, or -1
        ' if none was found.
        Dim BadWL(4) As Integer
        Dim ti As kits.netATData
        Dim ProgressFrm As LorraTra.frmProgress = Nothing

        Dim strMsg As String

        ' ReDim takes an upper bound, so these arrays have NumOfWavelength + 1 entries.
        ReDim AT(ThisWorkbook.m_Settings.NumOfWavelength)
        ReDim ATcnt(ThisWorkbook.m_Settings.NumOfWavelength)

        Autotest2WayReceive = Nothing
        For i = 0 To ThisWorkbook.m_Settings.NumOfWavelength - 1
            Receive.atD(i).FreshRead = False
            BadWL(i) = -1
        Next

        Try
            ProgressFrm = New LorraTra.frmProgress
            ' The maximum of NumOfWavelength + 2 covers the initial step, one step after the
            ' search, and one step per wavelength read.
            ProgressFrm.Maximum = ThisWorkbook.m_Settings.NumOfWavelength + 2
            ProgressFrm.Value = 1 'on real meter autotest takes approximately 6 seconds
            ProgressFrm.Show()
            System.Windows.Forms.Application.DoEvents()

            For i = 0 To (ThisWorkbook.m_Settings.NumOfWavelength - 1)
                If Receive.atD(i).FreshRead = False Then
                    For j = 1 To 4  ' search Auto Data for current wavelength
                        ti = Nothing
                        ti = netMeter.AutoTest2WayInfo(j)
                        If Not ti Is Nothing Then
                            If System.Math.Abs(ThisWorkbook.m_Settings.Wavelength(i) - ti.Wavelength) < 5 Then 'if wavelength is found in an AT, grab data
                                ATcnt(i) = ti
                                AT(i) = netMeter.AutoTest2WayData(j)
                                ' If the slot has no data, BadWL stays -1 and the second pass
                                ' skips this wavelength.
                                If AT(i) Is Nothing Then
                                    Exit For
                                Else
                                    BadWL(i) = j
                                    Exit For
                                End If
                            End If
                        End If
                    Next
                    ' This waits 2 seconds after each wavelength is searched. With two
                    ' wavelengths, that is about 4 seconds in total.
                    Thread.Sleep(2000)
                End If
            Next
            ProgressFrm.Value += 1
            System.Windows.Forms.Application.DoEvents()

            For i = 0 To (ThisWorkbook.m_Settings.NumOfWavelength - 1)
                ' Only wavelengths with data found in the first pass are copied.
                If (Receive.atD(i).FreshRead = False) And BadWL(i) <> -1 Then
                    ' When GetCurrent is false, nothing is copied and FreshRead stays False for
                    ' this wavelength.
                    If AT(i).GetCurrent Then
                        'Limit Displayed Sensor Low Power Readings to -70dB
                        Receive.atD(i).PowerReading = IIf(AT(i).PowerReading < -70, -70, AT(i).PowerReading)
                        ' Source power below 70 is raised to 70. Return loss is floored at -75 and
                        ' power readings at -70.
                        Receive.atD(i).SourcePower = IIf(ATcnt(i).SourcePower < 70, 70, ATcnt(i).SourcePower)
                        Receive.atD(i).LocalRef = ATcnt(i).Reference
                        Receive.atD(i).ReturnLoss = IIf(AT(i).LocalReturnLoss < -75, -75, AT(i).LocalReturnLoss)
                        Receive.atD(i).RemotePowerReading = IIf(AT(i).RemotePowerReading < -70, -70, AT(i).RemotePowerReading)
                        Receive.atD(i).RemoteReturnLoss = IIf(AT(i).RemoteReturnLoss < -75, -75, AT(i).RemoteReturnLoss)
                        Receive.atD(i).RemoteRef = ATcnt(i).RemoteReference
                        Receive.atD(i).FreshRead = True
                        ' Each wavelength overwrites RemoteSerial, so the last one copied wins.
                        Receive.RemoteSerial = CLng(ATcnt(i).RemoteSerialNo)
                    Else
                        i = i 'Set breakpoint here to capture misread autotests
                    End If
                    ProgressFrm.Value += 1
                    System.Windows.Forms.Application.DoEvents()
                End If
            Next
        Catch oEx As Exception
            strMsg = oEx.Message
            LorraTra.General.GerrorMessenger(ModNum, 5, strMsg)
        Finally
            ' Receive is returned even after an error. Callers must check FreshRead for each
            ' wavelength to see which readings are valid.
            ProgressFrm.Dispose()
            Autotest2WayReceive = Receive
        End Try

    End Function

    '****************************************************************************************
    '* Autotest1WayReceive()
    '
    '   Description:    
    '       Perform a 1-WAY AUTOTEST and receive the data.
    ' 
    '   Parameters:     
    '
    '   Returns:        Return AutotestReceiveData Object
    '*****************************************************************************************

    Public Function Autotest1WayReceive() As LorraTra.AutotestReceiveData
        Dim Receive As New LorraTra.AutotestReceiveData
        Dim AT As kits.netATData
        Dim i As Integer
        Dim NumRead As Integer
        Dim Start As Date
        Dim Deadline As Date
        Dim ProgressFrm As LorraTra.frmProgress = Nothing
        Dim strMsg As String

        Autotest1WayReceive = Nothing

        For i = 0 To ThisWorkbook.m_Settings.NumOfWavelength - 1
            Receive.atD(i).FreshRead = False
        Next

        Try
            ProgressFrm = New LorraTra.frmProgress
            ProgressFrm.Maximum = ThisWorkbook.m_Settings.NumOfWavelength + 2
            ProgressFrm.Value = 1
            ProgressFrm.Show()
            System.Windows.Forms.Application.DoEvents()
            NumRead = 0
            Start = Now()
            Deadline = Start.AddSeconds(CDbl(ThisWorkbook.m_Prefs.AutotestWait))

            Do
                AT = netMeter.AutoTestData

                If Not AT Is Nothing Then
                    For i = 0 To ThisWorkbook.m_Settings.NumOfWavelength - 1
                        ' A result matches a wavelength when it is within 5 of the configured
                        ' value, so 1312 matches 1310. Wavelengths already read are skipped, so a
                        ' repeated result for the same wavelength is ignored.
                        If System.Math.Abs(ThisWorkbook.m_Settings.Wavelength(i) - AT.Wavelength) < 5 And Not Receive.atD(i).FreshRead Then
                            If AT.GetCurrent Then
                                'Limit the displayed sensor low power readings to -70db
                                Receive.atD(i).PowerReading = IIf(AT.PowerReading < -70, -70, AT.PowerReading)
                                Receive.atD(i).LocalRef = AT.Reference
                                Receive.atD(i).FreshRead = True
                                Receive.RemoteSerial = CLng(AT.RemoteSerialNo)
                                ProgressFrm.Value += 1
                                System.Windows.Forms.Application.DoEvents()
                                NumRead += 1
                                ' Each result fills at most one wavelength slot.
                                Exit For
                            End If
                        End If
                    Next
                End If

                ' Stop as soon as every configured wavelength has a fresh reading.
                If NumRead = ThisWorkbook.m_Settings.NumOfWavelength Then Exit Do
                Start = Now()

                ' The current date and time are checked against the deadline. Polling stops once
                ' it passes, even if some wavelengths were never read.
                If Start > Deadline Then Exit Do
                Thread.Sleep(2000)
            Loop
        Catch oEx As Exception
            strMsg = oEx.Message
            LorraTra.General.GerrorMessenger(ModNum, 6, strMsg)
        Finally
            ' Receive is returned even after an error or timeout. Wavelengths not read keep
            ' FreshRead = False.
            ProgressFrm.Dispose()
            Autotest1WayReceive = Receive
        End Try
    End Function

    '****************************************************************************************
    '* FindMeter()
    '
    '   Description:    
    '       Finds and Links the Meter
    ' 
    '   Parameters:     
    '       Port - Port to Look On
    '       Speed - Speed to Look At
    '
    '   Returns:        Port on Success, 0 on Failure
    '*****************************************************************************************

    Private Function FindMeter(Optional ByVal Port As Short = 0, Optional ByVal Baud As Integer = 9600) As Short

        'it is only sensible, if you want to search again for a real meter, 
        'then unlink from a fake meter, if it does exist.
        Try
            If Not netMeter Is Nothing Then netMeter.Unlink()

            If netMeter Is Nothing Then
                netMeter = New kits.netMeter
            End If
            ' Port and Baud are not passed on. The search runs without them, and any exception is
            ' reported as 0.
            FindMeter = netMeter.FindMeter()
        Catch oEx As Exception
            FindMeter = 0
        End Try
    End Function

    '****************************************************************************************
    '* ConnectnetMeter()
    '
    '   Description:    
    '       Find and Link With Parameters
    ' 
    '   Parameters:     
    '       Port - Port to Look On
    '       Speed - Speed to Look at
    '****************************************************************************************

    Public Sub ConnectnetMeter(ByVal iDlg As Boolean, Optional ByVal Port As Short = 0, Optional ByVal Baud As Integer = 9600)
        Dim DlgVal As System.Windows.Forms.DialogResult

        Dim meterNum As Short

        WorkOffline = False

        '
        'Call the method to find on all ports.
        'here, the parameters do not mean anything
        '
        meterNum = FindMeter(Port, Baud)

        ' After a failed search: with iDlg True, one more search runs without prompting.
        ' Otherwise, the connect-error dialog decides the next step.
        If meterNum <= 0 Then
            'if non-iDlg means call from application, may need to
            'show the kit link dialogue
            'for iDlg = True, show only the KIT Link Dialogue, for manul search.

            If iDlg Then
                'only search the KIT link dialogue
                meterNum = FindMeter(Port, Baud)
            Else 'iDlg = false, show message to let user to choose
                DlgVal = ThisWorkbook.m_uimanager.DoConnectError()
                If DlgVal = System.Windows.Forms.DialogResult.Retry Then
                    meterNum = FindMeter(Port, Baud)
                    If meterNum <= 0 Then
                        MsgBox(LorraTra.General.KITSMsg.GetString("TesterMsg2.Text"), MsgBoxStyle.Exclamation)
                    End If

                ElseIf DlgVal = System.Windows.Forms.DialogResult.Cancel Then
                    WorkOffline = True
                End If
            End If

        End If

        ' The port is stored even on failure, so it may be 0 or negative here.
        m_MeterPort = meterNum

        If netMeter.LinkState Then
            ThisWorkbook.m_hidden.SetVariable("RS232 Port", m_MeterPort)

            'If new KITS then get tester information
            If ThisWorkbook.bIsNewKITS Then

                'If connecting for the first time then set pass/fail modes and formulas.
                If MeterSerialNo = -1 Then InitialWavelengthSettings()

                'Always assume that the meter has been changed
                m_MeterChanged = True
            Else
                ' The changed flag depends only on whether the serial number differs from the last
                ' one recorded.
                If netMeter.LocalSerialNo <> MeterSerialNo Then
                    m_MeterChanged = True
                Else
                    m_MeterChanged = False
                End If
            End If

            ' The recorded serial number is updated only when the changed flag is set.
            If m_MeterChanged = True Then MeterSerialNo = CLng(netMeter.LocalSerialNo)
        Else
            If ThisWorkbook.bIsNewKITS Then OfflineWavelengthSettings()
            ' 0 marks an offline session, as distinct from -1, which means no attempt has been
            ' made yet.
            MeterSerialNo = 0
        End If

    End Sub

    '****************************************************************************************
    '* InitialWavelengthSettings()
    '
    '   Description:    
    '       Get the Tester specific constants from a new KITS
    ' 
    '   Parameters:     
    '                   
    '*****************************************************************************************

    Private Sub InitialWavelengthSettings()
        Dim indx As Integer

        ThisWorkbook.m_Settings.NumOfWavelength = netMeter.DeviceCount
        ' A meter reporting no devices falls back to the offline defaults of 1310 and 1550.
        If ThisWorkbook.m_Settings.NumOfWavelength <= 0 Then
            OfflineWavelengthSettings()
            Exit Sub
        End If

        LorraTra.General.SetWaitCursor()

        'Get the wavelength settings from the meter
        For indx = 0 To ThisWorkbook.m_Settings.NumOfWavelength - 1
            ' Device wavelengths are rounded to whole numbers by CInt.
            ThisWorkbook.m_Settings.Wavelength(indx) = CInt(netMeter.DeviceWavelength(CByte(indx)))
        Next indx

        'Get the Pass/Fail modes and formulas
        ThisWorkbook.m_hidden.GetHiddenSettingFormula(ThisWorkbook.m_Settings.PassFail)
        ' Pass/fail settings are looked up by wavelength, so they must be filled after the
        ' wavelengths above.
        For indx = 0 To ThisWorkbook.m_Settings.NumOfWavelength - 1
            ThisWorkbook.m_Settings.PassFail.WL(indx) = ThisWorkbook.m_hidden.FillPassFailSettingWL(ThisWorkbook.m_Settings.Wavelength(indx))
        Next indx

        LorraTra.General.RestoreCursor()
    End Sub

    '****************************************************************************************
    '* OfflineWavelengthSettings()
    '
    '   Description:    
    '       Initializes the Pass Fail formulas
    ' 
    '   Parameters:     
    '                   
    '*****************************************************************************************

    Private Sub OfflineWavelengthSettings()
        Dim indx As Integer

        ' The offline defaults are two wavelengths, 1310 and 1550. Pass/fail formulas are then
        ' keyed to these values.
        ThisWorkbook.m_Settings.NumOfWavelength = 2
        ThisWorkbook.m_Settings.Wavelength(0) = 1310
        ThisWorkbook.m_Settings.Wavelength(1) = 1550

        'Get the Pass/Fail modes and formulas
        ThisWorkbook.m_hidden.GetHiddenSettingFormula(ThisWorkbook.m_Settings.PassFail)
        For indx = 0 To ThisWorkbook.m_Settings.NumOfWavelength - 1
            ThisWorkbook.m_Settings.PassFail.WL(indx) = ThisWorkbook.m_hidden.FillPassFailSettingWL(ThisWorkbook.m_Settings.Wavelength(indx))
        Next indx
    End Sub

    '****************************************************************************************
    '* ReferenceTypeStr()
    '
    '   Description:    
    '       Returns the currently selected reference type
    ' 
    '   Parameters:     
    '                   
    '   Return          String containing reference type
    '*****************************************************************************************

    Public Function ReferenceTypeStr() As String
        Select Case ThisWorkbook.m_Settings.RefLocation
            Case 0
                Return LorraTra.General.KITSMsg.GetString("ReferenceTypeMsg1.Text")
            Case 1
                Return LorraTra.General.KITSMsg.GetString("ReferenceTypeMsg2.Text")
            Case 2
                Return LorraTra.General.KITSMsg.GetString("ReferenceTypeMsg3.Text")
            ' RefLocation values outside 0 to 2 give an empty string.
            Case Else
                Return ""
        End Select
    End Function

    '****************************************************************************************
    '* TestDirectionStr()
    '
    '   Description:    
    '       Returns the currently selected Test direction
    ' 
    '   Parameters:     
    '                   
    '   Return          String containing Test direction
    '*****************************************************************************************

    Public Function TestDirectionStr() As String
        Dim TestDirection As Integer

        ' The possible values of the Test Direction: 10, 11 (same as 1), 12, 13 (same as 3)
        TestDirection = ThisWorkbook.m_Settings.TestDirections Mod 10
        If TestDirection = 3 Then TestDirection = 0

        Select Case TestDirection
            Case 0
                Return LorraTra.General.KITSMsg.GetString("TestDirectionMsg1.Text")
            Case 1
                Return LorraTra.General.KITSMsg.GetString("TestDirectionMsg2.Text")
            Case 2
                Return LorraTra.General.KITSMsg.GetString("TestDirectionMsg3.Text")
            ' Any remainder other than 0, 1 or 2 gives an empty string.
            Case Else
                Return ""
        End Select
    End Function

    '****************************************************************************************
    '* DisposenetMeter()
    '
    '   Description:    
    '       Disposes of the meter
    ' 
    '   Parameters:     
    '                   
    '*****************************************************************************************

    Public Sub DisposenetMeter()
        ' The link is closed before the reference is released. After this, netMeter is Nothing
        ' until a new instance is created.
        netMeter.Unlink()
        netMeter = Nothing
    End Sub

    '****************************************************************************************
    '* New()
    '
    '   Description:    
    '       Constructor for the object
    ' 
    '   Parameters:     
    '                   
    '*****************************************************************************************

    Public Sub New()
        MyBase.New()


        If netMeter Is Nothing Then netMeter = New kits.netMeter


        'Set it to meter communication rates
        m_MeterSpeed = 9600


    End Sub

End Class
End Namespace
