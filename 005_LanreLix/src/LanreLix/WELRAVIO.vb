' Drives a meter over a serial or HID link. Every exchange is a four-byte packet whose last byte
' is a checksum. On top of that it exposes instrument, power-meter, return-loss, light-source,
' user-memory, ID-tag and clock commands. The same command byte means different things in
' different groups (6 reads the instrument type in group 6 but sets the wavelength in group 7), so
' each command first calls ConnectionVerify to move the device into the right group. It then uses
' Send for write-only commands or SendReceive/SendReceiveTrain for replies. Group ID, firmware
' version, serial number, status flags and the memory map are cached between calls, and close
' clears several of them.
Option Explicit On

Imports System.Threading.Thread
Imports System.Threading
Imports System.IO.Ports

Namespace LanreLix
Partial Public Module WELRAVIO
   Partial Public Class welraVio
      Inherits kiDevice
      ''' <summary>
      ''' Shared by every instance, so opening, closing or constructing any one object changes the
      ''' flag seen by all of them.
      ''' </summary>
      Protected Shared portOpened As Boolean
      Public Shared mut1 As Mutex = New Mutex
      ''' <summary>
      ''' Time of the previous ConnectionVerify call, used to decide when the cached group ID is old
      ''' enough to re-query.
      ''' </summary>
      Private m_OldTime As Date
      ''' <summary>
      ''' Cache filled by GetLocalSerialNumber and by LT_GetRemoteSerialNumber; 0 means not yet
      ''' read.
      ''' </summary>
      Private m_SerialNumber As Integer
      ''' <summary>
      ''' Cache for GetFirmwareVersion; 0 means not yet read, which every "&lt; 2000" check treats
      ''' as older firmware.
      ''' </summary>
      Private m_FirmwareVersion As Integer
      Private m_DisplayType As Boolean
      Private m_SupportReturnLoss As Boolean
      ''' <summary>
      ''' Group the device is believed to be in; set by GroupEntry and GetCurrentGroupID, and
      ''' &amp;HFF after a failed status read so that no group request matches it.
      ''' </summary>
      Private m_CurrentGroupID As Byte
      Private m_RetLossMode As Boolean
      Private m_AutoTest As Boolean
      Private m_2WayAutoTest As Boolean
      Private m_2WayMaster As Boolean
      Private m_OnHold As Boolean
      Private m_Tone As Boolean
      Private m_MemMapped As Boolean
      ''' <summary>
      ''' Number of user memory cells, one more than the value the device reports; valid only while
      ''' m_MemMapped is True.
      ''' </summary>
      Private m_MemCellCount As UInt32
      Private m_MemCellSize As Byte
      ''' <summary>
      ''' Start address and cell size are read only for firmware below 2000, where cells are fetched
      ''' by address rather than by index.
      ''' </summary>
      Private m_MemStartAddr As UInt32

      Protected Sub New()
         Me.m_CurrentGroupID = &H0
         Me.m_SerialNumber = 0
         Me.m_FirmwareVersion = 0
         Me.m_MemMapped = False
         Me.m_OldTime = DateTime.Now
         ' Clearing the shared flag here also marks any other instance's port as not opened.
         portOpened = False
      End Sub

      Protected Overrides Sub close()
         ' The base close runs only when the link reports opened, but the caches below are cleared
         ' either way, so a later search or query re-reads them from the device.
         If Me.opened Then MyBase.close()
         Me.m_SerialNumber = 0
         Me.m_FirmwareVersion = 0
         Me.m_MemMapped = False
         portOpened = False
      End Sub

      Protected Overrides Function opened() As Boolean
         ' Refreshes the shared flag from the base link state on every check.
         portOpened = MyBase.opened
         Return portOpened
      End Function
      Public Function LT_SupportReturnLoss() As Boolean
         ' Stays False until GetInstrumentType has read the feature flags.
         Return Me.m_SupportReturnLoss
      End Function

      Protected Function FindUSBMeter() As Boolean
         Dim b As Byte

         ' Closing first drops any earlier link and resets the firmware, serial and memory-map
         ' caches before probing.
         Me.close()
         If Me.findTheHid Then
            b = Me.GetInstrumentType
            ' Only instrument types 1 and 4 are accepted; any other device found is closed again.
            If b = 1 OrElse b = 4 Then
               portOpened = True
               Return True
            End If
            Me.close()
         End If
         Return False
      End Function

      Protected Function FindRS232Meter(ByVal try1stPort As Byte, ByVal baud As Integer) As Byte
         Dim ID As Integer, p As Byte, d As Byte
         Dim Packet(3) As Byte

         ' An all-zero payload is the same packet GroupEntry uses for group 0, sent to bring the
         ' device back to its base state; SendRaw fills in byte 3.
         Packet(0) = 0 : Packet(1) = 0 : Packet(2) = 0
         Me.close()
         For ID = 0 To 31
            ' Scans 32 port numbers starting at try1stPort and wrapping with And &H1F; with
            ' try1stPort = 5, ID 0 tries port 5 and ID 27 tries (27 + 5) And 31 = 0.
            p = (ID + try1stPort) And &H1F
            If Me.open(p, baud) <> 0 Then
               If Me.SendRaw(Packet) Then
                  d = Me.GetInstrumentType
                  If d = 1 OrElse d = 4 Then
                     Me.ExitGroup()
                     portOpened = True
                     ' The matching port number is returned; 0 is returned when no port answers as
                     ' type 1 or 4.
                     Return p
                  End If
               End If
               Me.close()
            End If
         Next
         Return 0
      End Function

      ''' <summary>
      ''' Writes one packet and expects the device to echo only its checksum byte as an
      ''' acknowledgement; the caller's array is changed because byte 3 is written into it.
      ''' </summary>
      Private Function SendRaw(ByVal [To] As Byte()) As Boolean
         Dim ok As Boolean = False
         Dim bf1(0) As Byte
         Dim c As Integer

         Me.purgeComm()
         ' The checksum is the one's complement of the low byte of the sum of bytes 0–2; for {6,
         ' 0, 0} the sum is 6 and the checksum is &HF9.
         [To](3) = (Not (CUInt([To](0)) + CUInt([To](1)) + [To](2))) And &HFF
         If Me.write([To], 4) Then
            c = Me.read(bf1, 1)
            If c <> 1 Then Return False
            Return (bf1(0) = [To](3))
         End If
         Return ok
      End Function

      ''' <summary>
      ''' Sends a write-only command with a 1500 ms wait. If the first attempt is not acknowledged,
      ''' it resynchronises with Sync(3), sends a group-0 packet, re-enters m_CurrentGroupID and
      ''' sends the command once more. A failed resync closes the link and fires the disconnect
      ''' event, while a failure on the final resend throws.
      ''' </summary>
      Private Function Send(ByVal [To] As Byte()) As Boolean
         Dim packet() As Byte

         Me.setWaitTime(1500)
         If Me.SendRaw([To]) Then
            Return True
         End If
         If Not Me.Sync(3) Then
            Me.close()
            pEvents.Fire_DisconnectEvent(0)
            Return False
         End If
         packet = New Byte() {0, 0, 0, 0}
         If Not Me.SendRaw(packet) Then
            Return False
         End If
         ' Byte 3 of this reused array is recomputed by SendRaw, so only byte 0 needs to change to
         ' re-enter the current group.
         packet(0) = Me.m_CurrentGroupID
         If Not Me.SendRaw(packet) Then
            Return False
         End If
         If Me.SendRaw([To]) Then
            Return True
         End If
         Throw New System.Exception("Communication failure after resync")
      End Function

      ''' <summary>
      ''' Pauses 250 ms, then sends up to TryTimes empty packets with a short 500 ms wait until one
      ''' is acknowledged. The timeout read at entry is restored whatever the outcome.
      ''' </summary>
      Private Function Sync(ByVal TryTimes As Integer) As Boolean
         Dim k As Integer
         Dim ok As Boolean
         Dim bf1(0) As Byte
         Dim packet() As Byte
         Dim Tm As Integer

         Tm = Me.getTimeout
         ok = False
         Thread.Sleep(250)
         Me.setWaitTime(500)
         packet = New Byte() {0, 0, 0, 0}
         For k = 0 To TryTimes - 1
            If Me.SendRaw(packet) Then
               ok = True
               Exit For
            End If
         Next
         Me.setWaitTime(Tm)
         Return ok
      End Function

      ''' <summary>
      ''' The reply is a separate four-byte packet read after the acknowledged command, and it is
      ''' checked with the same checksum formula. rxBuf must hold at least four bytes.
      ''' </summary>
      Private Function SendReceive(ByVal [To] As Byte(), ByRef rxBuf As Byte()) As Boolean
         Dim cs As UInt32 = 0

         If Not Me.Send([To]) Then Return False
         If Me.read(rxBuf, 4) <> 4 Then Return False
         cs = (Not (cs + rxBuf(0) + rxBuf(1) + rxBuf(2))) And &HFF
         Return rxBuf(3) = cs
      End Function

      ''' <summary>
      ''' Same reply check as SendReceive but without sending a command first.
      ''' </summary>
      Private Function ReceiveRaw(ByVal rxBuf As Byte()) As Boolean
         Dim cs As UInt32 = 0

         If Me.read(rxBuf, 4) <> 4 Then Return False
         cs = (Not (cs + rxBuf(0) + rxBuf(1) + rxBuf(2))) And &HFF
         Return rxBuf(3) = cs
      End Function

      ''' <summary>
      ''' Reads a reply made of several packets. The first goes into Back(0..3), and each later
      ''' packet's three data bytes go into the four-byte slot ip*4, so every fourth byte of later
      ''' slots is left untouched. With nPackets = 4, Back must hold at least 15 bytes. Passing 0
      ''' takes the packet count from Back(1) of the first reply.
      ''' </summary>
      Private Function SendReceiveTrain(ByVal [To] As Byte(), ByVal Back As Byte(), ByVal nPackets As Integer) As Boolean
         Dim Bf1(3) As Byte
         Dim ib As Integer, ip As Integer

         If Me.SendReceive([To], Back) = False Then Return False
         If nPackets = 0 Then nPackets = Back(1)

         For ip = 1 To nPackets - 1
            If Me.read(Bf1, 4) <> 4 Then Return False
            If Bf1(3) <> ((Not (CUInt(Bf1(0)) + Bf1(1) + Bf1(2))) And &HFF) Then Return False
            For ib = 0 To 2
               Back(ip * 4 + ib) = Bf1(ib)
            Next
         Next
         Return True
      End Function

      ''' <summary>
      ''' Like SendReceiveTrain, but later packets are packed three bytes apiece at ip*3, so packet
      ''' 1 overwrites the first reply's checksum in Back(3). With three packets, Back must hold at
      ''' least 9 bytes.
      ''' </summary>
      Private Function SendReceiveEEMemTrain(ByVal [To] As Byte(), ByVal Back As Byte(), ByVal nPackets As Integer) As Boolean
         Dim Bf1(3) As Byte
         Dim ib As Integer, ip As Integer

         If Me.SendReceive([To], Back) = False Then Return False
         If nPackets = 0 Then nPackets = Back(1)

         For ip = 1 To nPackets - 1
            If Me.read(Bf1, 4) <> 4 Then Return False
            If Bf1(3) <> ((Not (CUInt(Bf1(0)) + Bf1(1) + Bf1(2))) And &HFF) Then Return False
            For ib = 0 To 2
               Back(ip * 3 + ib) = Bf1(ib)
            Next
         Next
         Return True
      End Function

      Protected Function GroupEntry(ByVal GroupNo As Short) As Boolean
         Dim Back(3) As Byte

         ' A packet whose byte 0 is a group number and whose other data bytes are zero enters that
         ' group; assigning the Short to a Byte throws OverflowException above 255.
         Back(0) = GroupNo : Back(1) = 0 : Back(2) = 0
         If Not Me.Send(Back) Then Return False
         ' The group is recorded only after the device acknowledged the entry.
         Me.m_CurrentGroupID = Back(0)
         If Me.m_CurrentGroupID = 10 Then
            ' Entering group 10 is followed by an 800 ms pause before any further command.
            Sleep(800)
         End If
         Return True
      End Function

      Protected Function ExitGroup() As Boolean
         If Not Me.opened Then Return False
         ' Leaving a group is done by entering group 0.
         If Not GroupEntry(&H0S) Then Return False
         Dim doSleep As Boolean

         If Me.m_FirmwareVersion < 2000 Then
            doSleep = Me.m_CurrentGroupID = 8
            If doSleep Then
               Sleep(700)
            End If
         End If
         Return True
      End Function

      Private Function ConnectionVerify(ByVal GroupNo As Byte) As Boolean
         If Not Me.opened Then Return False
         Dim t As Date = DateTime.Now
         Dim td As System.TimeSpan = t - Me.m_OldTime
         ' If more than 5000 ms have passed since the last check, the group is re-read from the
         ' device instead of trusting the cache; a failed read sets the cache to &HFF, which
         ' forces the exit and re-entry below.
         If td.TotalMilliseconds > 5000 Then GetCurrentGroupID()
         Me.m_OldTime = t
         If GroupNo = Me.m_CurrentGroupID Then Return True
         ' Switching groups always goes through group 0 first.
         If Not Me.ExitGroup Then Return False
         Return Me.GroupEntry(GroupNo)
      End Function

      Private Function GetCurrentGroupID() As Boolean
         Dim Back(3) As Byte, [To](3) As Byte

         ' This status query is sent in whatever group is current, with no ConnectionVerify first.
         [To] = {0, 0, 1, 0}
         Back = {0, 0, 0, 0}
         Me.m_CurrentGroupID = &HFF
         If Not Me.SendReceive([To], Back) Then Return False
         Me.m_CurrentGroupID = Back(2)
         ' Status bits in byte 1: bit 0 auto test, bit 1 tone, bit 2 two-way auto test, bit 3
         ' two-way master, and either of bits 4–5 hold.
         m_AutoTest = (Back(1) And &H1) <> 0
         m_Tone = (Back(1) And &H2) <> 0
         m_2WayAutoTest = (Back(1) And &H4) <> 0
         m_2WayMaster = (Back(1) And &H8) <> 0
         m_OnHold = (Back(1) And &H30) <> 0
         Return True
      End Function

      Protected Function PM_GetAutoTestMode() As Boolean
         ' Both auto-test getters refresh the full status and return one cached flag; on a failed
         ' read the flag keeps its previous value.
         GetCurrentGroupID()
         Return m_AutoTest
      End Function

      Protected Function LT_GetAutoTest2WayMode() As Boolean
         GetCurrentGroupID()
         Return m_2WayAutoTest
      End Function

      Protected Function GetInstrumentType() As Byte
         Dim Bts(3) As Byte, Bck(3) As Byte, instype As Byte

         ' Returns 0 when the group change or query fails, which FindUSBMeter and FindRS232Meter
         ' treat as no meter.
         If Not Me.ConnectionVerify(6) Then Return 0
         Bts = New Byte() {6, 0, 0, 0}
         If Not Me.SendReceive(Bts, Bck) Then Return 0
         instype = Bck(2)
         Bts(0) = 5
         ' A second query (command 5) reads feature flags: bit 4 of byte 1 sets m_DisplayType and
         ' bit 3 of byte 2 sets return-loss support. If it fails, the flags keep their old values
         ' and the type is still returned.
         If Me.SendReceive(Bts, Bck) Then
            m_DisplayType = ((Bck(1) And &H10) > 0)
            m_SupportReturnLoss = ((Bck(2) And &H8) > 0)
         End If
         Return instype
      End Function

      Public Function GetFirmwareVersion() As Integer
         ' Read once and then cached until close; a failed read returns 0 and is retried on the
         ' next call.
         If Me.m_FirmwareVersion > 0 Then Return Me.m_FirmwareVersion
         Dim Bts(3) As Byte, Bck(3) As Byte

         If Not Me.ConnectionVerify(6) Then Return 0
         Bts = New Byte() {&HC, 0, 0, 0}
         If Not Me.SendReceive(Bts, Bck) Then Return 0
         ' A zero high byte with a low byte above 144 is promoted to high byte 1; for example {_,
         ' 0, 200} gives (1 << 8) Or 200 = 456.
         If Bck(1) = 0 AndAlso Bck(2) > 144 Then Bck(1) = 1
         Me.m_FirmwareVersion = Bck(2) Or (CUInt(Bck(1)) << 8)
         Return Me.m_FirmwareVersion
      End Function

      Protected Function GetLocalSerialNumber(ByVal bReread As Boolean) As Integer
         ' Returns the cached value unless bReread is set or nothing has been read yet.
         If Me.m_SerialNumber > 0 AndAlso (Not bReread) Then Return Me.m_SerialNumber
         Dim Bts(3) As Byte, Bck(3) As Byte

         If Not Me.ConnectionVerify(6) Then Return 0
         Bts = New Byte() {&HA, 0, 0, 0}
         If Not Me.SendReceive(Bts, Bck) Then Return 0
         Me.m_SerialNumber = Bck(2) Or (CUInt(Bck(1)) << 8)
         Return Me.m_SerialNumber
      End Function

      Public Function KISeries() As Short
         ' A firmware read failure returns 0, so this then reports 7000.
         If Me.GetFirmwareVersion() >= 2000 Then Return 2000
         Return 7000
      End Function

      Protected Function PM_GetNumberOfWavelengths() As Byte
         Dim Bts(3) As Byte, Bck(3) As Byte

         If Not Me.ConnectionVerify(7) Then Return 0
         Bts = New Byte() {5, 0, 0, 0}
         If Not Me.SendReceive(Bts, Bck) Then Return 0
         Return Bck(2)
      End Function

      Protected Function PM_GetWavelength(ByVal wavelengthId As Byte) As Double
         If Not GetCurrentGroupID() Then Return 0
         ' While the device is in group 10, the query is sent there; otherwise it moves to group 7
         ' first.
         If Me.m_CurrentGroupID <> 10 Then If Not Me.ConnectionVerify(7) Then Return 0
         Dim Bts(3) As Byte, Bck(3) As Byte

         Bts = New Byte() {7, 0, wavelengthId, 0}
         If Not Me.SendReceive(Bts, Bck) Then Return 0
         Return Stdafx.Codebyte2Wavelength(Bck(2), Bck(1))
      End Function

      Protected Sub PM_SetWavelength(ByVal newWl As Double)
         Dim currWl As Double

         ' Wavelength id 0 is read as the current wavelength; a failed read returns 0, which makes
         ' the difference large enough for the set command to be sent.
         currWl = PM_GetWavelength(0)
         ' Differences are truncated toward zero before the check: moving from 1310 to 1314.9
         ' gives Fix(4.9) = 4 and sends nothing, while 1315 gives 5 and sends.
         If Math.Abs(CInt(Fix(newWl - currWl))) <= 4 Then Return
         Dim Bts(3) As Byte

         Bts = New Byte() {6, 0, 0, 0}
         Bts(2) = Stdafx.Wavelength2Codebyte(newWl)
         ' No ConnectionVerify here; the command goes to the group that PM_GetWavelength left the
         ' device in (7 or 10).
         If Not Me.Send(Bts) Then Return
         If Me.m_CurrentGroupID = 10 Then
            ' A wavelength change in group 10 gets a 600 ms pause.
            Sleep(600)
         End If
      End Sub

      Protected Sub PM_SelectWavelengthUpDown(ByVal up As Boolean)
         Dim Bts(3) As Byte

         ' In return-loss mode the up/down command goes to group 10; otherwise it goes to group 7.
         If Me.m_RetLossMode Then
            If Not Me.ConnectionVerify(10) Then Return
         Else
            If Not Me.ConnectionVerify(7) Then Return
         End If
         Bts = New Byte() {8, 0, 0, 0}
         If up Then Bts(2) = 1
         If Not Me.Send(Bts) Then Return
      End Sub

      Protected Function PM_GetPowerReading() As Double
         Dim Bts(3) As Byte, Bck(3) As Byte

         If Not Me.ConnectionVerify(7) Then Return 0
         Bts = New Byte() {&H10, 0, 0, 0}
         If Not Me.SendReceive(Bts, Bck) Then Return 0
         ' The reading is a 16-bit value with byte 1 as the high byte and byte 2 as the low byte,
         ' decoded by Stdafx.SpecialSigned2Double.
         Return Stdafx.SpecialSigned2Double(Bck(1), Bck(2))
      End Function

      Protected Sub PM_SetReference(ByVal dbm As Double)
         Dim dp As UInt32
         Dim Bts(3) As Byte

         If Not Me.ConnectionVerify(7) Then Return
         Bts = New Byte() {&HB, 0, 0, 0}
         dp = Stdafx.Double2SpecialSigned(dbm)
         ' Encoded the same way PM_GetReference decodes: high byte in byte 1, low byte in byte 2.
         Bts(1) = (dp >> 8) And &HFF
         Bts(2) = dp And &HFF
         If Not Me.Send(Bts) Then Return
      End Sub

      Protected Function PM_GetReference() As Double
         Dim Bts(3) As Byte, Bck(3) As Byte

         If Not Me.ConnectionVerify(7) Then Return 0
         Bts = New Byte() {&HC, 0, 0, 0}
         If Not Me.SendReceive(Bts, Bck) Then Return 0
         Return Stdafx.SpecialSigned2Double(Bck(1), Bck(2))
      End Function

      Protected Function PM_GetRelMode() As Boolean
         Dim Bts(3) As Byte, Bck(3) As Byte

         If Not Me.ConnectionVerify(7) Then Return False
         Bts = New Byte() {&HA, 0, 0, 0}
         If Not Me.SendReceive(Bts, Bck) Then Return False
         ' Only bit 0 of byte 2 carries the relative-mode state.
         Return ((Bck(2) And &H1) <> 0)
      End Function

      Protected Sub PM_SetRelMode(ByVal [on] As Boolean)
         Dim Bts(3) As Byte

         If Not Me.ConnectionVerify(7) Then Return
         Bts = New Byte() {&H9, 0, 0, 0}
         If [on] Then Bts(2) = 1
         If Not Me.Send(Bts) Then Return
      End Sub

      Protected Function PM_GetHold() As Boolean
         ' No device query; returns the flag from the last status read or from the last successful
         ' PM_SetHold.
         Return m_OnHold
      End Function

      Protected Sub PM_SetHold(ByVal [on] As Boolean)
         Dim Bts(3) As Byte

         If Not Me.ConnectionVerify(7) Then Return
         Bts = New Byte() {4, 0, 0, 0}
         If [on] Then Bts(2) = 1
         If Not Me.Send(Bts) Then Return
         ' The cache is updated only after the device acknowledged the change.
         Me.m_OnHold = [on]
      End Sub

      Protected Function PM_GetTone() As Double
         Dim Tn As UInt32
         Dim Bts(3) As Byte, Bck(3) As Byte

         ' Returns 0 in return-loss mode, outside group 7, or when the tone flag from the last
         ' status read is clear. The flag is checked after ConnectionVerify because that call may
         ' refresh it.
         If Me.m_RetLossMode Then Return 0
         If Not Me.ConnectionVerify(7) Then Return 0
         If Not Me.m_Tone Then Return 0
         Bts = New Byte() {&HF, 0, 0, 0}
         If Not Me.SendReceive(Bts, Bck) Then Return 0
         ' The reply is four packed decimal digits, most significant nibble first; Bck(1) = &H12
         ' and Bck(2) = &H70 give 1, 2, 7, 0 and so 1270.
         Tn = (Bck(1) >> 4) And &HF
         Tn = Tn * CUInt(10) + (Bck(1) And &HF)
         Tn = Tn * CUInt(10) + ((Bck(2) >> 4) And &HF)
         Tn = Tn * CUInt(10) + (Bck(2) And &HF)
         Return Tn
      End Function

      Public Function LT_GetRemoteSerialNumber() As UInt32
         Dim Bts(3) As Byte, Bck(3) As Byte

         If Not Me.ConnectionVerify(7) Then Return 0
         Bts = New Byte() {&H12, 0, 0, 0}
         If Not Me.SendReceive(Bts, Bck) Then Return 0
         ' Writes the same cache as GetLocalSerialNumber, so the cached serial number afterwards
         ' is this reading.
         Me.m_SerialNumber = Bck(2) Or (CUInt(Bck(1)) << 8)
         Return Me.m_SerialNumber
      End Function

      Protected Function LT_GetReturnLossMode() As Boolean
         Return Me.m_RetLossMode
      End Function

      Protected Sub LT_SetReturnLossMode(ByVal onOff As Boolean)
         If onOff Then
            ' Return-loss mode is turned on only if entering group 10 succeeds.
            Me.m_RetLossMode = Me.ConnectionVerify(10)
         Else
            ' Turning the mode off moves to group 7 and clears the flag even if that move fails.
            Me.ConnectionVerify(7)
            Me.m_RetLossMode = False
         End If
      End Sub

      Protected Function LT_GetReturnLossReading() As Double
         Dim Bts(3) As Byte, Bck(3) As Byte

         ' Returns 0 unless GetInstrumentType found return-loss support; command &HA here is read
         ' in group 10, not as the group-7 relative-mode query.
         If Not Me.m_SupportReturnLoss Then Return 0
         If Not Me.ConnectionVerify(10) Then Return 0
         Bts = New Byte() {&HA, 0, 0, 0}
         If Not Me.SendReceive(Bts, Bck) Then Return 0
         Return Stdafx.SpecialSigned2Double(Bck(1), Bck(2))
      End Function

      Public Function PM_GetAutoTestBuffer(ByVal buf() As Byte) As Boolean
         Dim Bts(3) As Byte

         If Not Me.ConnectionVerify(7) Then Return False
         Bts = New Byte() {&H11, 0, 0, 0}
         ' Four packets, so buf must hold at least 15 bytes.
         If Not Me.SendReceiveTrain(Bts, buf, 4) Then Return False
         Return True
      End Function

      Public Function LT_GetAutoTest2WayInfoBuffer(ByVal buf() As Byte, ByVal wavelengthId As Integer) As Boolean
         Dim Bts(3) As Byte

         If Not Me.ConnectionVerify(7) Then Return False
         ' Command &H15 is tried first and &H13 is used as a fallback with the same wavelength id;
         ' buf must hold at least 19 bytes for five packets.
         Bts = New Byte() {&H15, 0, wavelengthId, 0}
         If Me.SendReceiveTrain(Bts, buf, 5) Then
            ' On success byte 0 is replaced by the two-way master flag from the last status read.
            buf(0) = If(Me.m_2WayMaster, 1, 0)
            Return True
         End If
         Bts(0) = &H13
         If Me.SendReceiveTrain(Bts, buf, 5) Then
            buf(0) = If(Me.m_2WayMaster, 1, 0)
            ' The fallback reply also has byte 1 cleared.
            buf(1) = 0
            Return True
         End If
         Return False
      End Function

      Public Function LT_GetAutoTest2WayDataBuffer(ByVal buf() As Byte, ByVal wavelengthId As Integer) As Boolean
         Dim Bts(3) As Byte

         If Not Me.ConnectionVerify(7) Then Return False
         Bts = New Byte() {&H14, 0, wavelengthId, 0}
         If Me.SendReceiveTrain(Bts, buf, 4) Then
            ' As with the info buffer, byte 0 becomes the cached two-way master flag; buf needs at
            ' least 15 bytes.
            buf(0) = If(Me.m_2WayMaster, 1, 0)
            Return True
         End If
         Return False
      End Function
      Protected Function LS_GetNumberOfDevices() As Byte
         Dim Bts(3) As Byte, Bck(3) As Byte

         If Not Me.ConnectionVerify(8) Then Return 0
         Bts = New Byte() {6, 0, 0, 0}
         If Not Me.SendReceive(Bts, Bck) Then Return 0
         ' In group 8 the device count is carried in byte 1 of the reply, not byte 2.
         Return Bck(1)
      End Function

      Protected Function LS_GetDeviceWavelength(ByVal deviceId As Byte) As Double
         Dim Bts(3) As Byte, Bck(3) As Byte

         If Not Me.ConnectionVerify(8) Then Return 0
         Bts = New Byte() {&H7, 0, deviceId, 0}
         If Not Me.SendReceive(Bts, Bck) Then Return 0
         Return Stdafx.Codebyte2Wavelength(Bck(2), Bck(1))
      End Function

      Protected Function LS_GetCurrentDevice() As Byte
         Dim Bts(3) As Byte, Bck(3) As Byte

         If Not Me.ConnectionVerify(8) Then Return 0
         Bts = New Byte() {&HD, 0, 0, 0}
         If Not Me.SendReceive(Bts, Bck) Then Return 0
         Return Bck(2)
      End Function

      Protected Sub LS_SetCurrentDevice(ByVal n As Byte)
         Dim Bts(3) As Byte

         If Not Me.ConnectionVerify(8) Then Return
         Bts = New Byte() {&HC, 0, n, 0}
         If Not Me.Send(Bts) Then Return
      End Sub

      Private Function MapUserMemory() As Boolean
         Dim Bts(3) As Byte, Bck(3) As Byte, sAddr As Byte, eAddr As Byte

         ' The map is invalidated first, so any failure below leaves the memory unmapped with a
         ' count of 0.
         Me.m_MemMapped = False
         Me.m_MemCellCount = 0
         If Not Me.ConnectionVerify(9) Then Return False
         Bts = New Byte() {&HA, 0, 0, 0}
         If Not Me.SendReceive(Bts, Bck) Then Return False
         ' The device reports a 16-bit value one below the cell count; {_, &H01, &H2B} is 299 and
         ' gives 300 cells.
         Me.m_MemCellCount = (CUShort(Bck(1)) << 8) Or Bck(2)
         Me.m_MemCellCount += 1
         If Me.GetFirmwareVersion < 2000 Then
            If Not Me.ConnectionVerify(9) Then Return False
            Bts(0) = 7
            If Not Me.SendReceive(Bts, Bck) Then Return False
            Me.m_MemCellSize = Bck(2)
            ' EEPROM bytes 19 and 20 hold the high and low bytes of the start address; each read
            ' moves the device to group 6.
            sAddr = Me.ReadEEPromByte(19)
            eAddr = Me.ReadEEPromByte(20)
            Me.m_MemStartAddr = (CUInt(sAddr) << 8) Or eAddr
         End If
         Me.m_MemMapped = True
         Return True
      End Function

      Protected Function UM_GetMemCount() As UInt32
         ' Maps lazily; if mapping fails, the reset count of 0 is returned.
         If Not Me.m_MemMapped Then Me.MapUserMemory()
         Return Me.m_MemCellCount
      End Function

      Protected Function UM_GetMemoryCell(ByVal index As UInt32) As netMemCell
         Dim mem As netMemCell

         If Not Me.m_MemMapped Then
            If Not Me.MapUserMemory() Then Return Nothing
         End If
         ' Indexes run from 0 to m_MemCellCount - 1.
         If index >= Me.m_MemCellCount Then Return Nothing
         mem = New netMemCell
         If mem Is Nothing Then Return Nothing
         mem.Init(Me)
         ' Firmware 2000 and above transfers by cell index; older firmware transfers by address,
         ' for example start &H100, cell size 16, index 3 → 256 + 48 = 304.
         If Me.GetFirmwareVersion >= 2000 Then
            If mem.TransferMem2000Cell(index) Then Return mem
         Else
            If mem.TransferMemCell(Me.m_MemStartAddr + index * Me.m_MemCellSize) Then Return mem
         End If
         mem = Nothing
         Return Nothing
      End Function

      Public Function UM_GetMemBuffer(ByVal index As UInt32, ByVal buf() As Byte) As Boolean
         Dim Bts(3) As Byte

         If Not Me.ConnectionVerify(9) Then Return False
         ' The cell index goes out as a 16-bit value, high byte first; the packet count comes from
         ' the first reply, and buf must hold three bytes per packet.
         Bts = New Byte() {&HF, (index >> 8) And &HFF, index And &HFF, 0}
         If Not Me.SendReceiveEEMemTrain(Bts, buf, 0) Then Return False
         Return True
      End Function

      Protected Function TranslateMemIndex(ByVal index As UInt32) As String
         ' When the display-type flag from GetInstrumentType is set, every index maps to "mem
         ' index+1".
         If m_DisplayType Then
            Return String.Format("mem {0}", index + 1)
         End If
         ' Otherwise indexes form five ranges: 0–198 map to mem 1–199, 199–378 to mem 200, 210, …
         ' 1990, 379–577 to ID 1–199, 578–757 to ID 200, 210, …, and 758–846 to mem/ID 1–89.
         If index < 199 Then
            Return String.Format("mem {0}", index + 1)
         End If
         If index < 199 + 180 Then
            ' For example index 200 gives (200 - 199) * 10 + 200 = mem 210.
            Return String.Format("mem {0}", (index - 199) * 10 + 200)
         End If
         If index < 199 + 180 + 199 Then
            Return String.Format("ID {0}", index - 199 - 180 + 1)
         End If
         If index < 199 + 180 + 199 + 180 Then
            Return String.Format("ID {0}", (index - 199 - 180 - 199) * 10 + 200)
         End If
         If index < 199 + 180 + 199 + 180 + 89 Then
            Return String.Format("mem/ID {0}", index - 199 - 180 - 199 - 180 + 1)
         End If
         Return "Invalid memory no"
      End Function

      Public Function ReadEEPromByte(ByVal Addr As UInt32) As Byte
         Dim Bts(3) As Byte, Bck(3) As Byte

         If Not Me.ConnectionVerify(6) Then Return 0
         ' The address is sent high byte first; a failure returns 0, the same as a stored zero
         ' byte.
         Bts = New Byte() {9, (Addr >> 8) And &HFF, (Addr) And &HFF, 0}
         If Not Me.SendReceive(Bts, Bck) Then Return 0
         Return Bck(2)
      End Function

      Public Function ReadEEPromData(ByVal buf() As Byte, ByVal packetCount As Byte) As Boolean
         Dim Bts(3) As Byte

         ' Needs firmware &H203 (515) or later. packetCount goes in byte 1, data is packed three
         ' bytes per packet, and buf needs at least 3 * packetCount bytes.
         If Me.GetFirmwareVersion < &H203 Then Return False
         If Not Me.ConnectionVerify(6) Then Return False
         Bts = New Byte() {&HD, packetCount, 0, 0}
         If Not Me.SendReceiveEEMemTrain(Bts, buf, packetCount) Then Return False
         Return True
      End Function

      Public Function SetDateTime(ByVal dt As System.DateTime) As Boolean
         Dim Bts(3) As Byte

         If Me.GetFirmwareVersion < 2000 Then Return False
         If Not Me.ConnectionVerify(6) Then Return False
         ' The time is sent as three write-only commands: minute and second, hour and day, then
         ' month and year minus 2000. Years outside 2000–2255 throw OverflowException when stored
         ' in a Byte.
         Bts = New Byte() {&H10, dt.Minute, dt.Second, 0}
         If Not Me.Send(Bts) Then Return False
         Bts = New Byte() {&H11, dt.Hour, dt.Day, 0}
         If Not Me.Send(Bts) Then Return False
         Bts = New Byte() {&H12, dt.Month, dt.Year - 2000, 0}
         If Not Me.Send(Bts) Then Return False
         Return True
      End Function
      Public Function GetDateTime() As DateTime
         Dim year As Integer, month As Integer, day As Integer
         Dim hour As Integer, minute As Integer, second As Integer
         Dim rdy As System.DateTime
         Dim Bts(3) As Byte, Bck(3) As Byte

         If Me.GetFirmwareVersion < 2000 Then Return DateTime.MinValue
         If Not Me.ConnectionVerify(6) Then Return DateTime.MinValue
         Bck = {0, 0, 0, 0}
         ' Byte 2 selects the part to read: 2 returns year and month, 1 returns day and hour, and
         ' 0 returns minute and second, each with the first-named value in byte 2.
         Bts = {&HF, 0, 2, 0}
         If Not Me.SendReceive(Bts, Bck) Then Return DateTime.MinValue
         year = Bck(2) + 2000 : month = Bck(1)
         Bts(2) = 1
         If Not Me.SendReceive(Bts, Bck) Then Return DateTime.MinValue
         day = Bck(2) : hour = Bck(1)
         Bts(2) = 0
         If Not Me.SendReceive(Bts, Bck) Then Return DateTime.MinValue
         minute = Bck(2) : second = Bck(1)
         ' Out-of-range values from the device make the DateTime constructor throw rather than
         ' return MinValue.
         rdy = New System.DateTime(year, month, day, hour, minute, second)
         Return rdy
      End Function

      Public Function UM_GetIDTag(ByVal index As Byte, ByRef s As String) As Boolean
         Dim Bts(3) As Byte, Bck(7) As Byte, ts As String, id As UInt32

         ' Tag slots are numbered 1–20 here and sent to the device as 0–19.
         If index = 0 Then Return False
         If index > 20 Then Return False
         If Me.GetFirmwareVersion < 2000 Then Return False
         If Not Me.ConnectionVerify(9) Then Return False
         Bts = New Byte() {&H12, 0, index - 1, 0}
         If Not Me.SendReceiveTrain(Bts, Bck, 2) Then Return False
         ' The numeric part is bytes 0–1 of the first reply, high byte first. It is appended as
         ' decimal text after four characters made from bytes 2–5 by Stdafx.idtoA.
         id = Bck(1) Or (CUInt(Bck(0)) << 8)
         ts = New String(Chr(&H20), 8)
         ts = Stdafx.idtoA(Bck(2)) & Stdafx.idtoA(Bck(3)) & Stdafx.idtoA(Bck(4)) & Stdafx.idtoA(Bck(5)) & id
         s = ts
         Return True
      End Function

      Protected Function UM_SetIDTag(ByVal index As Byte, ByVal s As String) As Boolean
         Dim Bts(3) As Byte, ts(7) As Char, sa As Byte, sb As Byte, id As UInt32

         If index = 0 Then Return False
         If index > 20 Then Return False
         If Me.GetFirmwareVersion < 2000 Then Return False
         If Not Me.ConnectionVerify(9) Then Return False
         ' s must have at least eight characters, or ToCharArray throws
         ' ArgumentOutOfRangeException; characters 0–3 are sent as two pairs and character 7 is
         ' not used.
         ts = s.ToCharArray(0, 8)
         sa = Stdafx.AtoID(ts(0)) : sb = Stdafx.AtoID(ts(1))
         Bts = New Byte() {&H14, sa, sb, 0}
         If Not Me.Send(Bts) Then Return False
         sa = Stdafx.AtoID(ts(2)) : sb = Stdafx.AtoID(ts(3))
         Bts = New Byte() {&H15, sa, sb, 0}
         If Not Me.Send(Bts) Then Return False
         id = 0
         ' Characters 4–6 are read as decimal digits: "123" gives 1*100 + 2*10 + 3 = 123, and a
         ' character below '0' makes CUInt throw OverflowException.
         id += CUInt(AscW(ts(4)) - &H30) * 100
         id += CUInt(AscW(ts(5)) - &H30) * 10
         id += CUInt(AscW(ts(6)) - &H30)
         Bts = New Byte() {&H13, (id >> 8) And &HFF, id And &HFF, 0}
         If Not Me.Send(Bts) Then Return False
         ' After the name and number are loaded, command &H18 with the zero-based slot is sent
         ' last.
         Bts = New Byte() {&H18, 0, index - 1, 0}
         If Not Me.Send(Bts) Then Return False
         Return True
      End Function
      Protected Function UM_GetIDTagIndex() As Byte
         Dim Bts(3) As Byte, Bck(3) As Byte

         If Not Me.ConnectionVerify(9) Then Return 0
         Bts = New Byte() {&H10, 0, 0, 0}
         If Not Me.SendReceive(Bts, Bck) Then Return 0
         ' Byte 2 of the reply is returned as is, with no conversion to the 1–20 numbering the
         ' setter takes.
         Return Bck(2)
      End Function
      Protected Function UM_SetIDTagIndex(ByVal index As Byte) As Boolean
         Dim Bts(3) As Byte

         If index = 0 Then Return False
         If index > 20 Then Return False
         If Not Me.ConnectionVerify(9) Then Return False
         ' Slot 1–20 is sent zero-based, as in UM_SetIDTag.
         Bts = New Byte() {&H11, 0, index - 1, 0}
         If Not Me.Send(Bts) Then Return False
         Return True
      End Function
   End Class

End Module
End Namespace
