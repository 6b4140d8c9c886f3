Imports System.Runtime.InteropServices

''' <summary>
''' Serial transport with the same surface as HID, over the POSIX terminal calls of libc (Mono's
''' SerialPort can't open a pseudo-terminal, which is where the meter stand-in answers). Port n
''' opens the device named by the KIRS232_PORT_NAME setting, an environment variable holding a
''' format such as "/dev/ttyS{0}"; without it, COMn as on Windows.
''' </summary>
Public Class RS232
    Inherits MarshalByRefObject
    Private Const O_RDWR As Integer = 2
    Private Const O_NOCTTY As Integer = &H100
    Private Const POLLIN As Short = 1
    Private Const TCSANOW As Integer = 0
    Private Const TCIOFLUSH As Integer = 2

    <StructLayout(LayoutKind.Sequential)>
    Private Structure pollfd
        Public fd As Integer
        Public events As Short
        Public revents As Short
    End Structure

    <DllImport("libc", EntryPoint:="open", SetLastError:=True)>
    Private Shared Function posix_open(ByVal path As String, ByVal flags As Integer) As Integer
    End Function

    <DllImport("libc", EntryPoint:="close", SetLastError:=True)>
    Private Shared Function posix_close(ByVal fd As Integer) As Integer
    End Function

    <DllImport("libc", EntryPoint:="read", SetLastError:=True)>
    Private Shared Function posix_read(ByVal fd As Integer, ByVal buf() As Byte, ByVal count As IntPtr) As IntPtr
    End Function

    <DllImport("libc", EntryPoint:="write", SetLastError:=True)>
    Private Shared Function posix_write(ByVal fd As Integer, ByVal buf() As Byte, ByVal count As IntPtr) As IntPtr
    End Function

    <DllImport("libc", SetLastError:=True)>
    Private Shared Function poll(ByVal fds() As pollfd, ByVal nfds As UIntPtr, ByVal timeout As Integer) As Integer
    End Function

    <DllImport("libc", SetLastError:=True)>
    Private Shared Function tcflush(ByVal fd As Integer, ByVal queue As Integer) As Integer
    End Function

    ' The termios structure is handed over as an opaque buffer, larger than any platform's.
    <DllImport("libc", SetLastError:=True)>
    Private Shared Function tcgetattr(ByVal fd As Integer, ByVal termios() As Byte) As Integer
    End Function

    <DllImport("libc", SetLastError:=True)>
    Private Shared Function tcsetattr(ByVal fd As Integer, ByVal action As Integer, ByVal termios() As Byte) As Integer
    End Function

    <DllImport("libc")>
    Private Shared Sub cfmakeraw(ByVal termios() As Byte)
    End Sub

    <DllImport("libc")>
    Private Shared Function cfsetspeed(ByVal termios() As Byte, ByVal speed As UInteger) As Integer
    End Function

    Private m_fd As Integer = -1
    Private m_timeout As Integer = 500

    ''' <summary>
    ''' Opens port n raw, 8 data bits, at baud, and returns nonzero when it is open. A port that
    ''' doesn't exist is simply not opened.
    ''' </summary>
    Public Function Open(ByVal port As Byte, ByVal baud As Integer) As Integer
        Close()
        Dim nameFormat As String = Environment.GetEnvironmentVariable("KIRS232_PORT_NAME")
        If String.IsNullOrEmpty(nameFormat) Then nameFormat = "COM{0}"
        m_fd = posix_open(String.Format(nameFormat, port), O_RDWR Or O_NOCTTY)
        If m_fd < 0 Then Return 0
        Dim termios(255) As Byte
        If tcgetattr(m_fd, termios) = 0 Then
            cfmakeraw(termios)
            cfsetspeed(termios, SpeedCode(baud))
            tcsetattr(m_fd, TCSANOW, termios)
        End If
        Return 1
    End Function

    ''' <summary>
    ''' The termios speed code of a baud rate (Linux); 9600 for a rate not in the table.
    ''' </summary>
    Private Shared Function SpeedCode(ByVal baud As Integer) As UInteger
        Select Case baud
            Case 4800 : Return &O14
            Case 19200 : Return &O16
            Case 38400 : Return &O17
            Case 115200 : Return &O10002
            Case Else : Return &O15
        End Select
    End Function

    Public Sub Close()
        If m_fd >= 0 Then posix_close(m_fd)
        m_fd = -1
    End Sub

    Public ReadOnly Property Opened() As Boolean
        Get
            Return m_fd >= 0
        End Get
    End Property

    ''' <summary>
    ''' Reads up to bytesWanted bytes into pdata, and returns how many came before the wait time ran
    ''' out.
    ''' </summary>
    Public Function Read(ByRef pdata() As Byte, ByVal bytesWanted As Integer) As Integer
        Dim gotten As Integer
        Dim buf(bytesWanted - 1) As Byte
        Dim deadline As Date = Now.AddMilliseconds(m_timeout)
        Dim fds(0) As pollfd
        If m_fd < 0 Then Return 0
        While gotten < bytesWanted
            Dim left As Integer = CInt((deadline - Now).TotalMilliseconds)
            fds(0).fd = m_fd
            fds(0).events = POLLIN
            If left <= 0 OrElse poll(fds, New UIntPtr(1), left) <= 0 Then Exit While
            Dim n As Integer = CInt(posix_read(m_fd, buf, New IntPtr(bytesWanted - gotten)))
            ' A lost line reads as end of file or an error.
            If n <= 0 Then Exit While
            Array.Copy(buf, 0, pdata, gotten, n)
            gotten += n
        End While
        Return gotten
    End Function

    Public Function Write(ByVal data() As Byte, ByVal size As Integer) As Boolean
        If m_fd < 0 Then Return False
        Return CInt(posix_write(m_fd, data, New IntPtr(size))) = size
    End Function

    Sub PurgeComm()
        If m_fd >= 0 Then tcflush(m_fd, TCIOFLUSH)
    End Sub

    Public Function SetWaitTime(ByVal msec As Integer) As Boolean
        m_timeout = msec
        Return m_fd >= 0
    End Function

    Public Function getTimeout() As Integer
        Return m_timeout
    End Function
End Class
