Imports System.Runtime.InteropServices
Imports Microsoft.Win32.SafeHandles

''' <summary>
''' Windows HID API declarations (hid.dll) that HID calls.
''' </summary>
Public NotInheritable Class HidApiDeclarations

    ''' <summary>
    ''' Sequential layout keeps the fields in declaration order for hid.dll. The native side expects
    ''' Size to hold the structure's byte size before HidD_GetAttributes is called. The vendor and
    ''' product IDs are 16-bit, so an ID at or above &amp;H8000 reads back as a negative Short.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)>
    Public Structure HIDD_ATTRIBUTES
        Public Size As Integer
        Public VendorID As Short
        Public ProductID As Short
        Public VersionNumber As Short
    End Structure

    ''' <summary>
    ''' ByRef lets hid.dll write the HID interface class GUID straight into the caller's variable.
    ''' That GUID is the kind of value FindDeviceFromGuid takes to list HID device paths.
    ''' </summary>
    <DllImport("hid.dll", SetLastError:=True)>
    Public Shared Sub HidD_GetHidGuid(ByRef HidGuid As System.Guid)
    End Sub

    <DllImport("hid.dll", SetLastError:=True)>
    Public Shared Function HidD_GetAttributes(ByVal HidDeviceObject As SafeFileHandle, ByRef Attributes As HIDD_ATTRIBUTES) As Boolean
    End Function

    ''' <summary>
    ''' The report buffer is passed as a reference to its first byte, and ReportBufferLength counts
    ''' the bytes that follow from there. Under the HID report format, that first byte is the report
    ''' ID.
    ''' </summary>
    <DllImport("hid.dll", SetLastError:=True)>
    Public Shared Function HidD_SetFeature(ByVal HidDeviceObject As SafeFileHandle, ByRef lpReportBuffer As Byte, ByVal ReportBufferLength As Integer) As Boolean
    End Function

    ''' <summary>
    ''' Discards any input reports already queued for the device, so the next read sees only fresh
    ''' reports.
    ''' </summary>
    <DllImport("hid.dll", SetLastError:=True)>
    Public Shared Function HidD_FlushQueue(ByVal HidDeviceObject As SafeFileHandle) As Boolean
    End Function
End Class

''' <summary>
''' Windows file I/O API declarations (kernel32.dll) that HID calls.
''' </summary>
Public NotInheritable Class FileIOApiDeclarations
    ''' <summary>
    ''' The access and share values are bit flags and are combined with Or when passed to
    ''' CreateFile.
    ''' </summary>
    Public Const GENERIC_READ As UInteger = &H80000000UI
    Public Const GENERIC_WRITE As UInteger = &H40000000UI
    Public Const FILE_SHARE_READ As UInteger = &H1
    Public Const FILE_SHARE_WRITE As UInteger = &H2
    ''' <summary>
    ''' With OPEN_EXISTING, CreateFile fails for a path that is not present instead of creating it.
    ''' </summary>
    Public Const OPEN_EXISTING As UInteger = 3

    <StructLayout(LayoutKind.Sequential)>
    Public Structure COMMTIMEOUTS
        Public ReadIntervalTimeout As Integer
        Public ReadTotalTimeoutMultiplier As Integer
        Public ReadTotalTimeoutConstant As Integer
        Public WriteTotalTimeoutMultiplier As Integer
        Public WriteTotalTimeoutConstant As Integer
    End Structure

    ''' <summary>
    ''' On failure the returned SafeFileHandle has IsInvalid set. Because SetLastError is True,
    ''' Marshal.GetLastWin32Error then gives the cause.
    ''' </summary>
    <DllImport("kernel32.dll", SetLastError:=True, CharSet:=CharSet.Auto)>
    Public Shared Function CreateFile(ByVal lpFileName As String, ByVal dwDesiredAccess As UInteger, ByVal dwShareMode As UInteger, ByVal lpSecurityAttributes As IntPtr, ByVal dwCreationDisposition As UInteger, ByVal dwFlagsAndAttributes As UInteger, ByVal hTemplateFile As Integer) As SafeFileHandle
    End Function

    ''' <summary>
    ''' Passing IntPtr.Zero for lpOverlapped makes the read synchronous, and lpNumberOfBytesRead
    ''' receives the count actually read.
    ''' </summary>
    <DllImport("kernel32.dll", SetLastError:=True)>
    Public Shared Function ReadFile(ByVal hFile As SafeFileHandle, ByVal lpBuffer() As Byte, ByVal nNumberOfBytesToRead As UInteger, ByRef lpNumberOfBytesRead As Integer, ByVal lpOverlapped As IntPtr) As Boolean
    End Function

    <DllImport("kernel32.dll", SetLastError:=True)>
    Public Shared Function WriteFile(ByVal hFile As SafeFileHandle, ByVal lpBuffer() As Byte, ByVal nNumberOfBytesToWrite As UInteger, ByRef lpNumberOfBytesWritten As Integer, ByVal lpOverlapped As IntPtr) As Boolean
    End Function

    <DllImport("kernel32.dll", SetLastError:=True)>
    Public Shared Function SetCommTimeouts(ByVal hFile As SafeFileHandle, ByRef lpCommTimeouts As COMMTIMEOUTS) As Boolean
    End Function
End Class
