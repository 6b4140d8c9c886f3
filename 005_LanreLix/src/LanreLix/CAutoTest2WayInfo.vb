' Decodes the two-way auto-test setup record, a 20-byte buffer fetched per wavelength number
' through the welraVio object set by Init, plus a remote serial number read once and cached.
' TransferATData fills the buffer, validates byte 1 and records from byte 0 whether this unit is
' master; every getter returns False until it has succeeded. The buffer holds two blocks, bytes 4
' to 10 and 12 to 18, each with a source power, reference and return-loss offset; the master's own
' values are in the first block and the other side's in the second, and a non-master reads them
' swapped.
Option Strict Off
Option Explicit On
Namespace LanreLix
Public Class CAutoTest2WayInfo

    Dim m_pWelraVio As WELRAVIO.welraVio

    Dim Spaces() As Byte

    Dim m_RemoteSerialNumber As Integer
    Dim m_TwoWayMaster As Boolean
    Dim m_DataReady As Boolean
    Dim m_WavelengthNumber As Integer

    Sub New()

        m_pWelraVio = Nothing
        m_DataReady = False
        ' -1 marks the serial as not yet fetched; TransferATData asks the device only while it
        ' stays negative.
        m_RemoteSerialNumber = -1
        m_WavelengthNumber = 0
        ReDim Spaces(19)

    End Sub

    Public Sub Init(ByVal pWelraVio As WELRAVIO.welraVio)

        m_pWelraVio = pWelraVio
    End Sub

    Public Function GetWavelength(ByRef Lambda As Double) As Boolean

        If Not m_DataReady Then Return False

        ' Byte 1 here has already been reduced to its low three bits by TransferATData.
        Lambda = Codebyte2Wavelength(Spaces(2), Spaces(1))

        Return True
    End Function

    Public Function GetLocalSourcePower(ByRef Power As Double) As Boolean

        Power = 0

        If Not m_DataReady Then Return False

        If m_TwoWayMaster Then
            Power = SpecialSigned2Double(Spaces(4), Spaces(5))
        Else
            Power = SpecialSigned2Double(Spaces(12), Spaces(13))
        End If
        Return True
    End Function

    Public Function GetLocalReference(ByRef RefVal As Double) As Boolean

        RefVal = 0

        If Not m_DataReady Then Return False

        If m_TwoWayMaster Then
            RefVal = SpecialSigned2Double(Spaces(6), Spaces(8))
        Else
            RefVal = SpecialSigned2Double(Spaces(14), Spaces(16))
        End If
        Return True
    End Function

    Public Function GetLocalReturnLossOffset(ByRef RLossOffset As Double) As Boolean

        RLossOffset = 0

        If Not m_DataReady Then Return False

        If m_TwoWayMaster Then
            RLossOffset = SpecialSigned2Double(Spaces(9), Spaces(10))
        Else
            RLossOffset = SpecialSigned2Double(Spaces(17), Spaces(18))
        End If
        Return True
    End Function

    Public Function GetRemoteSourcePower(ByRef Power As Double) As Boolean

        Power = 0

        If Not m_DataReady Then Return False

        If Not m_TwoWayMaster Then
            Power = SpecialSigned2Double(Spaces(4), Spaces(5))
        Else
            Power = SpecialSigned2Double(Spaces(12), Spaces(13))
        End If
        Return True
    End Function

    Public Function GetRemoteReference(ByRef RefVal As Double) As Boolean

        RefVal = 0

        If Not m_DataReady Then Return False

        If Not m_TwoWayMaster Then
            RefVal = SpecialSigned2Double(Spaces(6), Spaces(8))
        Else
            RefVal = SpecialSigned2Double(Spaces(14), Spaces(16))
        End If
        Return True
    End Function

    Public Function GetRemoteReturnLossOffset(ByRef RLossOffset As Double) As Boolean

        RLossOffset = 0

        If Not m_DataReady Then Return False

        If Not m_TwoWayMaster Then
            RLossOffset = SpecialSigned2Double(Spaces(9), Spaces(10))
        Else
            RLossOffset = SpecialSigned2Double(Spaces(17), Spaces(18))
        End If
        Return True
    End Function

    Public Function GetRemoteSerialNo(ByRef r_sn As Double) As Boolean

        r_sn = -1

        If Not m_DataReady Then Return False

        ' Returns the cached value, which stays negative if the device never gave a non-negative
        ' serial.
        r_sn = m_RemoteSerialNumber

        Return True
    End Function

    Public Function TransferATData(ByVal wavelengthNumber As Integer) As Boolean

        m_DataReady = False

        If m_pWelraVio Is Nothing Then
            Return False
        Else
            If m_RemoteSerialNumber < 0 Then
                ' Fetched before the buffer, so the serial stays cached even when the buffer read
                ' below fails.
                m_RemoteSerialNumber = m_pWelraVio.LT_GetRemoteSerialNumber
            End If

            ' Zero or negative reuses the previous wavelength number.
            If wavelengthNumber > 0 Then
                m_WavelengthNumber = wavelengthNumber
            End If

            If Not m_pWelraVio.LT_GetAutoTest2WayInfoBuffer(Spaces, m_WavelengthNumber) Then Return False

            ' Keeps the low three bits, 0 to 7, and stores them back; 0x0C becomes 4 and is
            ' accepted, 0x0D becomes 5 and is rejected.
            Spaces(1) = Spaces(1) And 7
            If Spaces(1) > 4 Then Return False

            m_TwoWayMaster = (Spaces(0) = 1)
        End If

        m_DataReady = True

        Return True
    End Function

End Class
End Namespace
