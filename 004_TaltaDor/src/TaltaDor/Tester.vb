' Wraps a netMeter instrument link for the workbook: connecting and disconnecting it, reading its
' memory cells and devices, and collecting one-way and two-way autotest results into
' AutotestReceiveData records indexed by worksheet wavelength. ConnectnetMeter calls FindMeter to
' open the link. It then stores the port and firmware in hidden workbook variables and uses the
' serial number to decide whether the meter changed, reloading wavelength and pass/fail settings
' from the device or from offline defaults. The autotest readers match each meter reading to a
' worksheet wavelength within 5 units, clamp low values, show a progress dialog while reading and
' report problems in a message box. State is shared through ThisWorkbook settings and the public
' netMeter field, which the constructor creates and DisposenetMeter releases.
Imports KiDrv2Lib
Imports LanreLix
Imports LanreLix.kits
Imports WelsaNix
Imports WelsaNix.General

Namespace TaltaDor

    Public Class Tester

        ''' <summary>
        ''' Module number passed to GerrorMessenger; each catch site adds its own code (1 to 9), so
        ''' a reported pair identifies the failing method.
        ''' </summary>
        Private Const ModNum As Integer = 65

        ''' <summary>
        ''' Shared instrument link, created in New or FindMeter and set to Nothing by
        ''' DisposenetMeter.
        ''' </summary>
        Public netMeter As netMeter
        ''' <summary>
        ''' Port returned by the last FindMeter call, stored even when it is 0 or negative (no meter
        ''' found); ToggleConnectButton reuses it to reconnect.
        ''' </summary>
        Public m_MeterPort As Short
        ''' <summary>
        ''' Set by ConnectnetMeter: True when the linked meter's serial differs from MeterSerialNo,
        ''' or on every successful connect when bIsNewKITS is set.
        ''' </summary>
        Public m_MeterChanged As Boolean = False

        'use to tell if meter has changed to a different instrument
        ' and if we should reset wavelength settings
        Public MeterSerialNo As Long = -1
        ''' <summary>
        ''' True only when the user cancels the connect error dialog; each ConnectnetMeter call
        ''' first clears it.
        ''' </summary>
        Public WorkOffline As Boolean

        ''' <summary>
        ''' Baud rate used when reconnecting from ToggleConnectButton; set to 9600 in New.
        ''' </summary>
        Private m_MeterSpeed As Integer

        ''' <summary>
        ''' Acts as a connect/disconnect toggle: a linked meter is unlinked and the workbook's
        ''' serial and checked flag are cleared, otherwise a connect runs without the retry-only
        ''' path (iDlg False), so a failure shows the connect error dialog.
        ''' </summary>
        Public Sub ToggleConnectButton()
            Try

                If netMeter.LinkState Then
                    netMeter.Unlink()
                    ThisWorkbook.m_tester.MeterSerialNo = 0
                    ThisWorkbook.bMeterSNChecked = False
                Else
                    ConnectnetMeter(False, m_MeterPort, m_MeterSpeed)
                End If

            Catch ex As Exception
                GerrorMessenger(ModNum, 1, ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Returns an empty string when the meter is not linked or the translation throws; the
        ''' error is reported through GerrorMessenger rather than rethrown.
        ''' </summary>
        Public Function MemConvertToNo(ByVal indx As Long) As String
            Dim res As String = ""
            Try
                If netMeter.LinkState Then
                    res = netMeter.MemTranslateToNumber(indx)
                End If
            Catch ex As Exception
                GerrorMessenger(ModNum, 2, ex.Message)
            End Try
            Return res
        End Function

        ''' <summary>
        ''' Classifies a meter memory cell into OrgType and returns False only when an exception
        ''' occurs. OrgType starts at 4 for empty cells, a zero count or a type above 6; type 1
        ''' gives 6; type 3 gives 7 only if the meter supports return loss, else stays 4; a
        ''' two-wavelength cell gives 8 for type 6 or 2 otherwise; a one-wavelength cell gives 1.
        ''' </summary>
        Public Function MemInspectCell(ByVal memIdx As Long, ByRef OrgType As Integer) As Boolean

            Dim matchf As Double 'for read cell
            Dim matchd As Double 'for diff
            Dim FileCell As netMemCell

            Try
                ' Assigned before any check so every early Exit Function below returns True.
                MemInspectCell = True ' Preset good return

                If netMeter.LinkState Then

                    Dim wGood, bGood As Boolean ' good wvl
                    Dim wvlf, wvld As Double ' local, wvl

                    wGood = False
                    bGood = False
                    wvlf = 0
                    wvld = 0

                    FileCell = netMeter.MemLoc(memIdx)
                    OrgType = 4
                    ' Type 0, zero readings or a type above 6 leave OrgType at 4 and stop before
                    ' any wavelength is read.
                    If FileCell.GetMemType = 0 Or FileCell.GetCount = 0 Or FileCell.GetMemType > 6 Then Exit Function


                    wvlf = FileCell.GetWavelength(0)
                    If FileCell.GetMemType = 1 Then ' a conn
                        OrgType = 6
                        Exit Function
                    ElseIf FileCell.GetMemType = 3 Then ' prefab
                        If netMeter.SupportReturnLoss Then OrgType = 7
                        Exit Function
                    End If

                    ' A zero first wavelength means the cell holds no data; OrgType keeps the 4
                    ' set above.
                    If wvlf = 0 Then Exit Function ' no memory data

                    If System.Math.Abs(wvlf - matchf) < 5 Or System.Math.Abs(wvlf - matchd) < 5 Then
                        wGood = True
                    End If
                    ' Only cells with exactly two readings reach the pair branch; a count of 1 or
                    ' above 2 falls to the single-wavelength case.
                    If FileCell.GetCount = 2 Then ' a pair
                        If FileCell.GetMemType = 6 Then
                            OrgType = 8
                        Else
                            OrgType = 2
                        End If
                        wvld = FileCell.GetWavelength(1)
                        If System.Math.Abs(wvld - matchf) < 5 Or System.Math.Abs(wvld - matchd) < 5 Then
                            bGood = True
                        Else
                            GoTo Bad
                        End If
                    Else 'only 1 wavelength
                        OrgType = 1
                        GoTo Bad
                    End If 'if wvl=2
                End If 'If LinkState
OK:
                Exit Function
Bad:
            Catch ex As Exception
                MemInspectCell = False
                GerrorMessenger(ModNum, 3, ex.Message)
            Finally
                ' Runs on every exit path, including the early Exit Function calls inside the Try.
                FileCell = Nothing
            End Try

        End Function

        ''' <summary>
        ''' Selects the given device on the meter and returns its wavelength; 0.0 comes back if
        ''' either call throws.
        ''' </summary>
        Public Function TurnSourceOn(ByVal Device As Byte) As Double
            TurnSourceOn = 0.0

            Try

                netMeter.CurrentDevice(Device)
                TurnSourceOn = netMeter.DeviceWavelength
            Catch ex As Exception
                GerrorMessenger(ModNum, 4, ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Reads the two-way autotest in three guarded stages: fetch data and info per device and
        ''' build the device-to-worksheet wavelength map, check which devices hold current data,
        ''' then copy clamped readings into the worksheet slot each device maps to. A failure in the
        ''' first two stages returns Nothing; once the write stage starts, the Finally block always
        ''' returns the partly filled ATresults2.
        ''' </summary>
        Public Function Autotest2WayReceive() As AutotestReceiveData

            Dim ndevice As Integer
            ' Arrays declared with bound 4 hold indices 0 to 4, one slot per meter device.
            Dim newdata(4) As netATData
            Dim wavlenNo(4) As Integer ' wavelen of each device
            Dim devGood(4) As Boolean
            Dim i As Integer
            Dim now1 As DateTime
            Dim j As Integer
            Dim dlg As frmProgress = Nothing
            Dim span As TimeSpan
            Dim msg As String = ""
            Dim ATresults2 As New AutotestReceiveData
            Dim newdata2(4) As netATData
            Dim DeviceWavelengthNo(4) As Integer 'wvln of Device in worksheet
            Dim retMsg As String = ""
            Dim InitTime As DateTime

            Autotest2WayReceive = Nothing

            InitTime = Now
            retMsg = "Start at:" & InitTime.ToString
            Try
                ndevice = ThisWorkbook.m_tester.netMeter.DeviceCount
                For i = 0 To ndevice - 1 ' loop for each device to get each numbers
                    ' Meter device numbers are 1-based, so array slot i holds device i + 1.
                    newdata(i) = netMeter.AutoTest2WayData(i + 1)
                Next
                dlg = New frmProgress
                dlg.Value = 1
                dlg.Show()
                System.Windows.Forms.Application.DoEvents()
                ' Progress range covers the per-device steps plus margin; for example 2 worksheet
                ' wavelengths and 3 devices give Max(2, 3) * 4 + 2 = 14.
                dlg.Maximum = System.Math.Max(ThisWorkbook.m_Settings.NumOfWavelength, ndevice) * 4 + 2

                For i = 0 To ndevice - 1
                    newdata2(i) = netMeter.AutoTest2WayInfo(i + 1)
                    ' Clears FreshRead by device index i; the write stage later sets it by
                    ' worksheet wavelength index, and the final check reads it by wavelength
                    ' index.
                    ATresults2.atD(i).FreshRead = False
                    dlg.Value += 1
                Next
                ThisWorkbook.sDiag = "Meter has " & ndevice & " devices: "
                For i = 0 To ndevice - 1
                    ' Device wavelengths are rounded before matching; for example 1308.6 becomes
                    ' 1309, which is within 5 of a worksheet wavelength of 1310, so that device
                    ' maps to that worksheet index.
                    wavlenNo(i) = System.Math.Round(ThisWorkbook.m_tester.netMeter.DeviceWavelength(i))
                    ThisWorkbook.sDiag = ThisWorkbook.sDiag & wavlenNo(i) & " "
                    devGood(i) = False
                    ' -1 marks a device whose wavelength matches no worksheet wavelength; such
                    ' devices are skipped when checking and writing data.
                    DeviceWavelengthNo(i) = -1
                    ' The first worksheet wavelength within 5 wins, so if two worksheet
                    ' wavelengths are that close the lower index is used.
                    For j = 0 To ThisWorkbook.m_Settings.NumOfWavelength - 1 'try to find where device is
                        If System.Math.Abs(ThisWorkbook.m_Settings.Wavelength(j) - wavlenNo(i)) < 5 Then
                            DeviceWavelengthNo(i) = j
                            Exit For
                        End If
                    Next
                Next
                ' The diagnostic text lists each device index with its worksheet index, for
                ' example "(0 -> 1)" when device 0 matched worksheet wavelength 1.
                ThisWorkbook.sDiag &= vbCrLf & "Meter to worksheet wavelength map is: "
                For i = 0 To ndevice - 1
                    ThisWorkbook.sDiag = ThisWorkbook.sDiag & "(" & i & " -> " & DeviceWavelengthNo(i) & ") "
                Next
                ThisWorkbook.sDiag &= vbCrLf
                dlg.Value += 1
                System.Windows.Forms.Application.DoEvents()
            Catch ex As Exception
                GerrorMessenger(ModNum, 5, ex.Message & vbLf & msg)
                ReDim newdata(0)
                ReDim newdata2(0)
                If dlg IsNot Nothing Then dlg.Dispose()
                Exit Function
            End Try
            Try
                For i = 0 To ndevice - 1 ' loop in number to check if link is still good
                    If DeviceWavelengthNo(i) <> -1 Then
                        ' GetCurrent decides whether this device's data is valid; the ORL setting
                        ' is passed through so the meter can include return loss in that check.
                        devGood(i) = newdata(i).GetCurrent(ThisWorkbook.m_Settings.UseORLReading)
                        dlg.Value += 3
                    End If
                Next
            Catch ex As Exception
                GerrorMessenger(ModNum, 7, ex.Message & vbLf & msg)
                ReDim newdata(0)
                ReDim newdata2(0)
                dlg.Dispose()
                Exit Function
            End Try
            now1 = Now
            span = now1.Subtract(InitTime)
            retMsg = "TotalReadTime: " & span.TotalSeconds.ToString("F1") & " sec"
            Try
                For i = 0 To ndevice - 1 ' write the data out
                    If devGood(i) Then
                        If DeviceWavelengthNo(i) <> -1 Then
                            ThisWorkbook.sDiag &= "Write Data for wavelength  (" & i & ") to sheet wavelength ( " & DeviceWavelengthNo(i) & ")" & vbCrLf
                            With ATresults2.atD(DeviceWavelengthNo(i))
                                ' Power readings below -70 are stored as -70 and return loss below
                                ' -75 as -75; for example a reading of -82.4 is written as -70.0.
                                .PowerReading = IIf(newdata(i).PowerReading < -70, -70.0, newdata(i).PowerReading)
                                .SourcePower = IIf(newdata2(i).SourcePower < -70, -70.0, newdata2(i).SourcePower)
                                .LocalRef = newdata2(i).Reference
                                .ReturnLoss = IIf(newdata(i).LocalReturnLoss < -75, -75.0, newdata(i).LocalReturnLoss)
                                .RemotePowerReading = IIf(newdata(i).RemotePowerReading < -70, -70.0, newdata(i).RemotePowerReading)
                                .RemoteReturnLoss = IIf(newdata(i).RemoteReturnLoss < -75, -75.0, newdata(i).RemoteReturnLoss)
                                .RemoteRef = newdata2(i).RemoteReference
                                ' A local reference below -100 adds a warning to msg, which the
                                ' Finally block shows once for all wavelengths.
                                If .LocalRef < -100 Then
                                    msg &= "Warning: Bad reference read! " & ThisWorkbook.m_Settings.Wavelength(DeviceWavelengthNo(i)) & ". Please check meter setup and test again." & vbLf
                                End If
                                .FreshRead = True
                                ' Each written device overwrites RemoteSerial, so the value from
                                ' the last good device is kept.
                                ATresults2.RemoteSerial = System.Math.Round(newdata2(i).RemoteSerialNo)
                            End With
                        End If
                    End If
                Next i

                ' Any worksheet wavelength that no good device filled gets its own warning line.
                For j = 0 To ThisWorkbook.m_Settings.NumOfWavelength - 1 ' test for analysis
                    If Not ATresults2.atD(j).FreshRead Then
                        msg &= "Two way autotest returned no data for wavelength " & ThisWorkbook.m_Settings.Wavelength(j) & "." & vbLf
                    End If
                Next
                Exit Function
            Catch ex As Exception
                GerrorMessenger(ModNum, 8, ex.Message & vbLf & msg)
                Exit Function
            Finally
                ' Warnings collected in msg are shown once, after reading ends, in both the normal
                ' path and the error path of this stage.
                If msg <> "" Then MsgBox(msg, vbExclamation)
                ReDim newdata(0)
                ReDim newdata2(0)
                dlg.Dispose()
                ' Assigning the result in Finally makes the caller receive ATresults2 even when
                ' the write stage throws.
                Autotest2WayReceive = ATresults2
            End Try
        End Function

        ''' <summary>
        ''' Polls the meter every 2 seconds for one-way autotest readings until every worksheet
        ''' wavelength has one or the wait set in AutotestWait runs out, then returns the collected
        ''' data even after an error.
        ''' </summary>
        Public Function Autotest1WayReceive() As AutotestReceiveData
            Dim newdata As netATData 'to read data from netmeter
            Dim atdata As New AutotestReceiveData
            Dim curTime As DateTime
            Dim cnt, i, now1 As Integer
            Dim dlg As frmProgress = Nothing
            Dim retMsg As String = ""
            Dim startDay As Date

            Autotest1WayReceive = Nothing

            For i = 0 To ThisWorkbook.m_Settings.NumOfWavelength - 1
                atdata.atD(i).FreshRead = False
            Next

            Try
                dlg = New frmProgress
                dlg.Maximum = ThisWorkbook.m_Settings.NumOfWavelength + 2
                dlg.Value = 1
                dlg.Show()
                System.Windows.Forms.Application.DoEvents()
                cnt = 0
                curTime = Now
                startDay = curTime.Date
                ' Deadline is the start time in seconds since midnight plus AutotestWait; for
                ' example 10:00:00 with a wait of 30 gives 36000 + 30 = 36030.
                now1 = System.Math.Round((CDbl(Format(curTime, "HH")) * 60 + CDbl(Format(curTime, "mm"))) * 60 + CDbl(Format(curTime, "ss")) + ThisWorkbook.m_Prefs.AutotestWait)
                Do
                    newdata = netMeter.AutoTestData()
                    If Not newdata Is Nothing Then
                        For i = 0 To ThisWorkbook.m_Settings.NumOfWavelength - 1
                            ' A reading fills the first worksheet wavelength within 5 units of it;
                            ' readings matching none are dropped without a message.
                            If System.Math.Abs(ThisWorkbook.m_Settings.Wavelength(i) - newdata.Wavelength) < 5 Then
                                ' A repeat reading for a wavelength already filled is ignored, so
                                ' the first valid reading is kept.
                                If atdata.atD(i).FreshRead Then Exit For
                                If newdata.GetCurrent Then
                                    With atdata.atD(i)
                                        .PowerReading = IIf(newdata.PowerReading < -70.0, -70.0, newdata.PowerReading)
                                        .LocalRef = newdata.Reference()
                                        .FreshRead = True
                                        atdata.RemoteSerial = System.Math.Round(newdata.RemoteSerialNo)
                                    End With
                                    atdata.atD(i).FreshRead = True
                                    dlg.Value += 1
                                    System.Windows.Forms.Application.DoEvents()
                                    cnt = cnt + 1
                                Else
                                    retMsg &= "One way autotest GetCurrent() returned no data for wavelength " & ThisWorkbook.m_Settings.Wavelength(i) & "." & vbLf
                                End If
                                Exit For
                            End If
                        Next
                    Else
                        ' InStr keeps the "no valid data" line from being added again on every
                        ' empty poll.
                        If InStr(retMsg, "No valid one way autotest data.") = 0 Then retMsg &= "No valid one way autotest data." & vbLf
                    End If
                    ' cnt counts distinct wavelengths filled, so polling stops as soon as all
                    ' configured wavelengths have data.
                    If cnt = ThisWorkbook.m_Settings.NumOfWavelength Then Exit Do
                    curTime = Now
                    ' Adding the days passed since startDay keeps the clock rising past midnight;
                    ' for example a start at 23:59:50 with wait 30 gives a deadline of 86420, and
                    ' at 00:00:05 the next day the value is 5 + 86400 = 86405, so polling
                    ' continues.
                    If (CDbl(Format(curTime, "HH")) * 60 + CDbl(Format(curTime, "mm"))) * 60 + CDbl(Format(curTime, "ss")) + (curTime.Date - startDay).TotalSeconds > now1 Then Exit Do
                    System.Threading.Thread.Sleep(2000)
                Loop
                For i = 0 To ThisWorkbook.m_Settings.NumOfWavelength - 1 ' test for analysis
                    If Not atdata.atD(i).FreshRead Then
                        retMsg &= "One way autotest returned no data for wavelength " & ThisWorkbook.m_Settings.Wavelength(i) & "." & vbLf
                    End If
                Next

                Exit Function
            Catch ex As Exception
                GerrorMessenger(ModNum, 9, ex.Message & vbLf & retMsg)
                Exit Function
            Finally
                ' The Finally block shows collected warnings, closes the progress dialog and
                ' returns atdata on both the normal and the error path.
                If retMsg <> "" Then MsgBox(retMsg, vbExclamation)
                dlg.Dispose()
                Autotest1WayReceive = atdata
            End Try
        End Function

        ''' <summary>
        ''' Guarantees a netMeter object exists and is unlinked before searching, then returns the
        ''' port it found; any exception yields 0, which callers treat as no meter.
        ''' </summary>
        Private Function FindMeter(Optional ByVal Port As Short = 0, Optional ByVal Baud As Integer = 9600) As Short
            Try
                'find destination port
                If netMeter Is Nothing Then netMeter = New netMeter
                netMeter.Unlink() ' make sure it is close
                FindMeter = netMeter.FindMeter()
            Catch ex As Exception
                FindMeter = 0
            End Try
        End Function

        ''' <summary>
        ''' With iDlg True a failed search is retried once without asking the user. With iDlg False
        ''' the connect error dialog is shown: Retry searches once more, with a message if it still
        ''' fails, and Cancel switches to offline work.
        ''' </summary>
        Public Sub ConnectnetMeter(ByVal iDlg As Boolean, Optional ByVal Port As Short = 0, Optional ByVal Baud As Integer = 9600)

            WorkOffline = False
            Dim doResult As System.Windows.Forms.DialogResult
            Dim tmpPort As Short
            tmpPort = FindMeter(Port, Baud)
            If tmpPort <= 0 Then
                If iDlg Then
                    tmpPort = FindMeter(Port, Baud)
                Else
                    doResult = ThisWorkbook.m_uimanager.DoConnectError()
                    If doResult = Windows.Forms.DialogResult.Retry Then
                        tmpPort = FindMeter(Port, Baud)
                        If tmpPort <= 0 Then MsgBox(KITSMsg.GetString("TesterMsg2.Text"), MsgBoxStyle.Exclamation)
                    ElseIf doResult = Windows.Forms.DialogResult.Cancel Then
                        WorkOffline = True
                    End If
                End If
            End If
            m_MeterPort = tmpPort
            ' Success is judged by the link state, not by the port number, so settings are only
            ' updated when the meter actually answers.
            If netMeter.LinkState Then
                ' we connected with a netMeter we can talk to

                ThisWorkbook.m_hidden.SetVariable("RS232 Port", m_MeterPort)
                ' Records Firmware Version 2000 only when the series value equals &H7D0; every
                ' other series records 7000.
                If netMeter.KISeries() <> &H7D0 Then
                    ThisWorkbook.m_hidden.SetVariable("Firmware Version", 7000)
                Else
                    ThisWorkbook.m_hidden.SetVariable("Firmware Version", 2000)
                End If

                ' For a new workbook the meter always counts as changed, and wavelengths come from
                ' the device only when no meter has been seen since start (MeterSerialNo still
                ' -1).
                If ThisWorkbook.bIsNewKITS Then
                    If (MeterSerialNo = -1) Then
                        InitialWavelengthSettings()
                    End If
                    m_MeterChanged = True
                Else
                    If netMeter.LocalSerialNo(True) <> MeterSerialNo Then
                        m_MeterChanged = True
                    Else
                        m_MeterChanged = False
                    End If
                End If

                If m_MeterChanged Then
                    ' Stored after the comparison so the next connect can detect a different
                    ' instrument.
                    MeterSerialNo = System.Math.Round(netMeter.LocalSerialNo(True)) ' remember serial number of last netMeter we've talked to
                End If
            Else
                ' Without a link a new workbook still gets the two offline default wavelengths and
                ' their pass/fail settings, and MeterSerialNo is set to 0 so the next linked meter
                ' counts as changed in the serial comparison.
                If ThisWorkbook.bIsNewKITS Then
                    OfflineWavelengthSettings()
                End If
                MeterSerialNo = 0

            End If
            Exit Sub
        End Sub

        ''' <summary>
        ''' Copies the meter's device count and wavelengths into the worksheet settings, then loads
        ''' pass/fail limits for each; a meter reporting no devices falls back to the offline
        ''' defaults.
        ''' </summary>
        Private Sub InitialWavelengthSettings()
            Dim i As Integer

            ThisWorkbook.m_Settings.NumOfWavelength = netMeter.DeviceCount
            If ThisWorkbook.m_Settings.NumOfWavelength <= 0 Then
                OfflineWavelengthSettings()
            Else
                SetWaitCursor()
                For i = 0 To ThisWorkbook.m_Settings.NumOfWavelength - 1
                    ThisWorkbook.m_Settings.Wavelength(i) = netMeter.DeviceWavelength(i)
                Next i
                ' Pass/fail formulas must be loaded before the per-wavelength fill below, which
                ' looks them up by wavelength.
                ThisWorkbook.m_hidden.GetHiddenSettingFormula(ThisWorkbook.m_Settings.PassFail)

                For i = 0 To ThisWorkbook.m_Settings.NumOfWavelength - 1
                    ThisWorkbook.m_Settings.PassFail.WL(i) = ThisWorkbook.m_hidden.FillPassFailSettingWL(ThisWorkbook.m_Settings.Wavelength(i))
                Next i
                RestoreCursor()
            End If
        End Sub

        ''' <summary>
        ''' Sets two fixed wavelengths, 1310 and 1550, and fills their pass/fail settings the same
        ''' way as the online path.
        ''' </summary>
        Private Sub OfflineWavelengthSettings()

            Dim i As Integer
            ThisWorkbook.m_Settings.NumOfWavelength = 2
            ThisWorkbook.m_Settings.Wavelength(0) = 1310
            ThisWorkbook.m_Settings.Wavelength(1) = 1550

            ThisWorkbook.m_hidden.GetHiddenSettingFormula(ThisWorkbook.m_Settings.PassFail)

            For i = 0 To ThisWorkbook.m_Settings.NumOfWavelength - 1
                ThisWorkbook.m_Settings.PassFail.WL(i) = ThisWorkbook.m_hidden.FillPassFailSettingWL(ThisWorkbook.m_Settings.Wavelength(i))
            Next i
        End Sub

        ''' <summary>
        ''' Maps RefLocation 0, 1 and 2 to localized reference-end texts; any other value gives an
        ''' empty string.
        ''' </summary>
        Public Function ReferenceEndStr() As String

            Select Case ThisWorkbook.m_Settings.RefLocation
                Case 0 : Return KITSMsg.GetString("ReferenceEndMsg1.Text")
                Case 1 : Return KITSMsg.GetString("ReferenceEndMsg2.Text")
                Case 2 : Return KITSMsg.GetString("ReferenceEndMsg3.Text")
                Case Else : Return ""
            End Select
        End Function

        Public Function TestDirectionStr() As String

            Dim settingValue As Integer
            ' Only the last decimal digit selects the text, and a digit of 3 is shown like 0; for
            ' example 13 Mod 10 = 3 becomes 0 and returns the first message, while 12 returns the
            ' third.
            settingValue = ThisWorkbook.m_Settings.TestDirections Mod 10
            If settingValue = 3 Then settingValue = 0

            Select Case settingValue
                Case 0 : Return KITSMsg.GetString("TestDirectionMsg1.Text")
                Case 1 : Return KITSMsg.GetString("TestDirectionMsg2.Text")
                Case 2 : Return KITSMsg.GetString("TestDirectionMsg3.Text")
                Case Else : Return ""
            End Select
        End Function

        ''' <summary>
        ''' Looks up a message in the given category by a 1-based code, so code 1 returns Part(0); a
        ''' code above the part count triggers a debug assertion and skips the lookup.
        ''' </summary>
        Public Function LegacyError(ByVal nMsgCat As Integer, ByVal nCode As Integer) As String
            Dim s As String
            Dim m_ErrMsgs As New ErrMsgs

            m_ErrMsgs.GetMessage(nMsgCat)
            If nCode > m_ErrMsgs.PartCount Then
                'what???
                Debug.Assert(False, "Legacy Error code not found")
                GoTo NoMessage
            End If

            s = m_ErrMsgs.Part(nCode - 1)
NoMessage:
            m_ErrMsgs = Nothing
            LegacyError = s
        End Function

        ''' <summary>
        ''' Unlinks the meter before dropping the reference; a later ConnectnetMeter call recreates
        ''' it through FindMeter.
        ''' </summary>
        Public Sub DisposenetMeter()

            netMeter.Unlink()
            netMeter = Nothing

        End Sub

        ''' <summary>
        ''' Creates the meter object up front so ToggleConnectButton can query LinkState before any
        ''' connect, and sets the default 9600 baud used when reconnecting.
        ''' </summary>
        Public Sub New()

            If netMeter Is Nothing Then netMeter = New netMeter
            m_MeterSpeed = 9600
        End Sub

    End Class

End Namespace
