Imports System.Runtime.InteropServices

''' <summary>
''' Finds the device paths of an interface class through the Windows SetupDi API (setupapi.dll),
''' and ends device notifications (user32.dll).
''' </summary>
Public Class DeviceManagement
    ''' <summary>
    ''' DIGCF_PRESENT limits the list to devices attached now. DIGCF_DEVICEINTERFACE makes the GUID
    ''' an interface class rather than a setup class.
    ''' </summary>
    Private Const DIGCF_PRESENT As Integer = &H2
    Private Const DIGCF_DEVICEINTERFACE As Integer = &H10

    <StructLayout(LayoutKind.Sequential)>
    Private Structure SP_DEVICE_INTERFACE_DATA
        Public cbSize As Integer
        Public InterfaceClassGuid As System.Guid
        Public Flags As Integer
        Public Reserved As IntPtr
    End Structure

    ''' <summary>
    ''' The returned device information set has to be released with SetupDiDestroyDeviceInfoList
    ''' once enumeration ends.
    ''' </summary>
    <DllImport("setupapi.dll", SetLastError:=True, CharSet:=CharSet.Auto)>
    Private Shared Function SetupDiGetClassDevs(ByRef ClassGuid As System.Guid, ByVal Enumerator As IntPtr, ByVal hwndParent As IntPtr, ByVal Flags As Integer) As IntPtr
    End Function

    <DllImport("setupapi.dll", SetLastError:=True)>
    Private Shared Function SetupDiEnumDeviceInterfaces(ByVal DeviceInfoSet As IntPtr, ByVal DeviceInfoData As IntPtr, ByRef InterfaceClassGuid As System.Guid, ByVal MemberIndex As Integer, ByRef DeviceInterfaceData As SP_DEVICE_INTERFACE_DATA) As Boolean
    End Function

    ''' <summary>
    ''' This is called twice per device: first with a null buffer only to learn RequiredSize, then
    ''' with a buffer of that size.
    ''' </summary>
    <DllImport("setupapi.dll", SetLastError:=True, CharSet:=CharSet.Auto)>
    Private Shared Function SetupDiGetDeviceInterfaceDetail(ByVal DeviceInfoSet As IntPtr, ByRef DeviceInterfaceData As SP_DEVICE_INTERFACE_DATA, ByVal DeviceInterfaceDetailData As IntPtr, ByVal DeviceInterfaceDetailDataSize As Integer, ByRef RequiredSize As Integer, ByVal DeviceInfoData As IntPtr) As Boolean
    End Function

    <DllImport("setupapi.dll", SetLastError:=True)>
    Private Shared Function SetupDiDestroyDeviceInfoList(ByVal DeviceInfoSet As IntPtr) As Integer
    End Function

    <DllImport("user32.dll", SetLastError:=True)>
    Private Shared Function UnregisterDeviceNotification(ByVal Handle As IntPtr) As Boolean
    End Function

    ''' <summary>
    ''' Fills devicePathName with the paths of the present devices of the interface class myGuid,
    ''' and returns True when at least one is found.
    ''' </summary>
    Public Function FindDeviceFromGuid(ByVal myGuid As System.Guid, ByRef devicePathName() As String) As Boolean
        Dim deviceFound As Boolean = False
        Dim memberIndex As Integer = 0
        ' The same GUID is passed again on each enumeration call, so only interfaces of that class
        ' are visited.
        Dim deviceInfoSet As IntPtr = SetupDiGetClassDevs(myGuid, IntPtr.Zero, IntPtr.Zero, DIGCF_PRESENT Or DIGCF_DEVICEINTERFACE)
        Dim interfaceData As New SP_DEVICE_INTERFACE_DATA
        interfaceData.cbSize = Marshal.SizeOf(interfaceData)

        ' The loop ends when the array is full or enumeration reports no further member. The
        ' caller sizes devicePathName, and any devices beyond its UBound are ignored.
        Do While memberIndex <= UBound(devicePathName) AndAlso
            SetupDiEnumDeviceInterfaces(deviceInfoSet, IntPtr.Zero, myGuid, memberIndex, interfaceData)
            Dim bufferSize As Integer = 0
            ' This first call is expected to fail and only fills bufferSize.
            SetupDiGetDeviceInterfaceDetail(deviceInfoSet, interfaceData, IntPtr.Zero, 0, bufferSize, IntPtr.Zero)
            Dim detailDataBuffer As IntPtr = Marshal.AllocHGlobal(bufferSize)
            ' cbSize of SP_DEVICE_INTERFACE_DETAIL_DATA: 4 plus one character on 32-bit, 8 on 64-bit.
            Marshal.WriteInt32(detailDataBuffer, If(IntPtr.Size = 4, 4 + Marshal.SystemDefaultCharSize, 8))
            If SetupDiGetDeviceInterfaceDetail(deviceInfoSet, interfaceData, detailDataBuffer, bufferSize, bufferSize, IntPtr.Zero) Then
                ' The detail structure holds a 4-byte cbSize field followed by the path string, so
                ' the path is read from offset 4.
                devicePathName(memberIndex) = Marshal.PtrToStringAuto(IntPtr.Add(detailDataBuffer, 4))
                deviceFound = True
            End If
            Marshal.FreeHGlobal(detailDataBuffer)
            ' The index advances even when the detail call fails, so each slot matches its member
            ' index and a failed device leaves its slot unchanged.
            memberIndex += 1
        Loop
        SetupDiDestroyDeviceInfoList(deviceInfoSet)
        Return deviceFound
    End Function

    Public Sub StopReceivingDeviceNotifications(ByVal deviceNotificationHandle As IntPtr)
        ' A zero handle is skipped, so calling this when no notification was ever registered does
        ' nothing.
        If deviceNotificationHandle <> IntPtr.Zero Then UnregisterDeviceNotification(deviceNotificationHandle)
    End Sub
End Class
