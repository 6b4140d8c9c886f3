' Finds a HID device by walking the device paths listed under the system HID class GUID, opening
' each path and keeping the first one whose vendor and product IDs match the constants. It then
' sends a six-byte feature report, and afterwards exchanges data in fixed nine-byte reports.
' FindTheHid must succeed before Read, Write or PurgeComm are used, because they all use the
' hidHandle it leaves open. Read and PurgeComm share ReadBuffer, Taken and Have, which carry
' unconsumed bytes of the last input report from one Read call to the next.
Imports System.Runtime.InteropServices
Imports Microsoft.Win32.SafeHandles

Public Class HID
    Inherits MarshalByRefObject
    ''' <summary>
    ''' Size has to be filled in before HidD_GetAttributes is called.
    ''' </summary>
    Private DeviceAttributes As HidApiDeclarations.HIDD_ATTRIBUTES
    Private hidHandle As SafeFileHandle
    Dim MyDeviceManagement As New DeviceManagement
    Dim DeviceNotificationHandle As IntPtr
    Dim Result As Integer
    Private MyDeviceDetected As Boolean
    Dim m_timeout As FileIOApiDeclarations.COMMTIMEOUTS
    ''' <summary>
    ''' Each report is laid out as report ID 0 in byte 0, a count in byte 1, then up to seven data
    ''' bytes.
    ''' </summary>
    Const REPORT_LENGTH As UInteger = 9
    Public Const MY_VENDOR_ID As Short = &H18BE
    Public Const MY_PRODUCT_ID1 As Short = &H7000
    Public Const MY_PRODUCT_ID2 As Short = &H7000

    ''' <summary>
    ''' Clearing MyDeviceDetected makes Opened return False and makes SetWaitTime refuse to run.
    ''' </summary>
    Public Sub Close()
        If hidHandle IsNot Nothing Then hidHandle.Close()
        MyDeviceDetected = False
        MyDeviceManagement.StopReceivingDeviceNotifications(DeviceNotificationHandle)
    End Sub

    Private Sub Open()
        hidHandle.Close()

        FindTheHid()
    End Sub
    Public Function FindTheHid() As Boolean

        ' The search loop visits slots 0 to 127, which is UBound plus one, unless a match stops it
        ' earlier.
        Dim DevicePathName(127) As String
        Dim MemberIndex As Integer
        Dim MyDevicePathName As String
        Dim MyHidGuid As System.Guid
        MyDevicePathName = ""
        MyDeviceDetected = False
        If hidHandle IsNot Nothing Then hidHandle.Close()


        Try
            HidApiDeclarations.HidD_GetHidGuid(MyHidGuid)
        Catch ex As DllNotFoundException
            ' No Windows HID library here, so no USB meter: the search goes on to the serial ports.
            Return False
        End Try


        If (MyDeviceManagement.FindDeviceFromGuid(MyHidGuid, DevicePathName)) Then

            MemberIndex = 0
            Do
                Dim varfindva As String
                varfindva = DevicePathName(MemberIndex)

                ' The device is opened for reading and writing with shared access, so other
                ' handles to it stay possible.
                hidHandle = FileIOApiDeclarations.CreateFile(varfindva, _
                    FileIOApiDeclarations.GENERIC_READ Or FileIOApiDeclarations.GENERIC_WRITE, _
                    FileIOApiDeclarations.FILE_SHARE_READ Or FileIOApiDeclarations.FILE_SHARE_WRITE, _
                    IntPtr.Zero, FileIOApiDeclarations.OPEN_EXISTING, 0, 0)
                If Not (hidHandle.IsInvalid) Then
                    DeviceAttributes.Size = Marshal.SizeOf(DeviceAttributes)

                    If (HidApiDeclarations.HidD_GetAttributes(hidHandle, DeviceAttributes)) Then
                        ' For example, VendorID &H18BE with ProductID &H7000 is kept and ends the
                        ' loop, while any other pair has its handle closed before the next path is
                        ' tried.
                        If ((DeviceAttributes.VendorID = MY_VENDOR_ID) And _
                        ((DeviceAttributes.ProductID = MY_PRODUCT_ID1) Or (DeviceAttributes.ProductID = MY_PRODUCT_ID2))) Then
                            MyDeviceDetected = True
                            MyDevicePathName = DevicePathName(MemberIndex)
                        Else

                            MyDeviceDetected = False
                            hidHandle.Close()
                        End If
                    Else

                        hidHandle.Close()
                    End If
                End If
                MemberIndex = MemberIndex + 1
            Loop Until (MyDeviceDetected Or MemberIndex = UBound(DevicePathName) + 1)
        End If
        If (MyDeviceDetected) Then


            Trace.WriteLine("MyDevicePathName=" + MyDevicePathName)


            ' The feature report's result is ignored, so FindTheHid reports success on the ID
            ' match alone.
            Set_Feature_Report()


        End If
        Return (MyDeviceDetected)
    End Function

    Private Function Set_Feature_Report() As Boolean
        Dim Buffer() As Byte
        Dim BytesWritten As Integer

        ' Six bytes are sent: report ID 0 in Buffer(0), then five data bytes.
        BytesWritten = &H6
        ReDim Buffer(5)

        Buffer(0) = 0
        Buffer(1) = &H80
        Buffer(2) = &H25
        Buffer(3) = 0
        Buffer(4) = 0
        Buffer(5) = 3

        Return HidApiDeclarations.HidD_SetFeature(hidHandle, Buffer(0), BytesWritten)
    End Function

    ''' <summary>
    ''' Have is the data count of the buffered report, and Taken is how many of those bytes have
    ''' already been copied out.
    ''' </summary>
    Private ReadBuffer() As Byte = New Byte((CInt(REPORT_LENGTH) - 1)) {}
    Private Taken As Byte
    Private Have As Byte

    ''' <summary>
    ''' Returns bytes left over from an earlier report before reading a new one. pdata must hold at
    ''' least bytesWanted bytes. After 100 reports in a row with no data it gives up and returns the
    ''' number of bytes copied so far.
    ''' </summary>
    Public Function Read(ByRef pdata() As Byte, bytesWanted As Integer) As Integer
        Dim gotten As Integer
        Dim BytesRead As Integer
        Dim aborted As Integer
        Try
            While gotten < bytesWanted
                ' A new report is read only after every buffered byte has been handed out.
                If Taken >= Have Then
                    aborted = 0
                    Do
                        aborted = aborted + 1
                        If aborted > 100 Then
                            Return gotten
                        End If
                        BytesRead = 0
                        FileIOApiDeclarations.ReadFile(hidHandle, ReadBuffer, REPORT_LENGTH, BytesRead, CType(Nothing, IntPtr))
                        Have = 0
                        ' Only the low three bits count, so a count byte of &H0B gives Have = 3,
                        ' taken from ReadBuffer(2) to ReadBuffer(4). A read of one byte or less
                        ' leaves Have at 0, and the loop tries again.
                        If BytesRead > 1 Then Have = CByte(ReadBuffer((1)) And 7)
                    Loop While Have <= 0
                    Taken = 0
                End If
                ' For example, with bytesWanted 5 and Have 3, three bytes are copied and the next
                ' report supplies two more. Taken is then left at 2, so that report's remaining
                ' bytes start the next call.
                While Taken < Have And gotten < bytesWanted
                    pdata(gotten) = ReadBuffer((2 + Taken))
                    gotten = gotten + 1
                    Taken = CByte((Taken + 1))
                End While
            End While
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        Return gotten
    End Function

    ''' <summary>
    ''' Dropping the buffered count means the next Read starts from a fresh report.
    ''' </summary>
    Sub PurgeComm()
        HidApiDeclarations.HidD_FlushQueue(hidHandle)
        Have = 0
        Taken = 0
    End Sub

    ''' <summary>
    ''' Up to seven bytes fit in one report. The result is True only when all nine report bytes are
    ''' written.
    ''' </summary>
    Public Function Write(ByVal data() As Byte, ByVal size As Integer) As Boolean
        Dim i As Integer

        Dim buf(REPORT_LENGTH - 1) As Byte
        Dim BytesWritten As Integer
        buf(0) = 0
        buf((1)) = CByte(size)
        For i = 1 To size
            buf((1 + i)) = data((i - 1))
        Next i
        FileIOApiDeclarations.WriteFile(hidHandle, buf, REPORT_LENGTH, BytesWritten, CType(Nothing, System.IntPtr))
        If BytesWritten = REPORT_LENGTH Then
            Return True
        Else
            Return False
        End If
    End Function

    Public ReadOnly Property Opened() As Boolean
        Get
            Return MyDeviceDetected
        End Get
    End Property

    Public Function SetWaitTime(msec As Integer) As Boolean
        If Not MyDeviceDetected Then Return False
        m_timeout.ReadIntervalTimeout = msec
        ' With msec = 10, the interval becomes 10, each multiplier CInt(2.5) = 2 by banker's
        ' rounding, and each constant 5.
        m_timeout.ReadTotalTimeoutMultiplier = CInt(msec / 4)
        m_timeout.ReadTotalTimeoutConstant = CInt(msec / 2)
        m_timeout.WriteTotalTimeoutMultiplier = CInt(msec / 4)
        m_timeout.WriteTotalTimeoutConstant = CInt(msec / 2)
        If Not FileIOApiDeclarations.SetCommTimeouts(hidHandle, m_timeout) Then Return False
        Return True
    End Function

    ''' <summary>
    ''' This returns the last stored interval, even if SetCommTimeouts then failed.
    ''' </summary>
    Public Function getTimeout() As Integer
        Return m_timeout.ReadIntervalTimeout
    End Function

End Class
