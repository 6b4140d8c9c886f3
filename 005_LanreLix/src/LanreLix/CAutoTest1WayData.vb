' Decodes a one-way auto-test record held in a 16-byte buffer fetched through the welraVio object
' given to Init. TransferATData must succeed before any getter: it refills the buffer, accepts it
' only when byte 1 equals 4, and sets the shared ready flag that every getter checks before
' reading its fixed byte offsets.
Option Strict Off
Option Explicit On
Namespace LanreLix
Public Class CAutoTest1WayData

    Dim m_pWelraVio As WELRAVIO.welraVio

    Dim Spaces() As Byte
    Dim m_DataReady As Boolean

    Sub New()

        m_pWelraVio = Nothing
        m_DataReady = False
        ' ReDim Spaces(15) gives indices 0 to 15, the buffer handed to PM_GetAutoTestBuffer.
        ReDim Spaces(15)

    End Sub

    Public Sub Init(ByVal pWelraVio As WELRAVIO.welraVio)

        m_pWelraVio = pWelraVio

    End Sub

    Public Function GetWavelength(ByRef Lambda As Double) As Boolean

        If Not m_DataReady Then Return False

        Lambda = Codebyte2Wavelength(Spaces(4), Spaces(2))

        Return True

    End Function

    Public Function GetSourcePower(ByRef Power As Double) As Boolean

        Power = 0
        If Not m_DataReady Then Return False

        Power = ConvertModFix(Spaces(8), Spaces(9))

        Return True

    End Function
    Public Function GetReference(ByRef Ref As Double) As Boolean

        Ref = 0

        If Not m_DataReady Then Return False

        Ref = SpecialSigned2Double(Spaces(13), Spaces(14))
        Return True

    End Function

    Public Function GetPowerReading(ByRef Reading As Double) As Boolean
        Reading = 0
        If Not m_DataReady Then Return False

        Reading = SpecialSigned2Double(Spaces(10), Spaces(12))
        Return True

    End Function

    Public Function GetRemoteSerialNo(ByRef r_sn As Double) As Boolean
        r_sn = 0
        If Not m_DataReady Then Return False

        ' Byte 5 is the high byte and byte 6 the low byte: 0x12 and 0x34 give 0x1234, which is
        ' 4660.
        r_sn = CUInt(Spaces(6) Or (CInt(Spaces(5)) << 8))

        Return True

    End Function

    Public Function TransferATData() As Boolean

        ' Cleared first so that any failed step below leaves every getter returning False instead
        ' of decoding an earlier buffer.
        m_DataReady = False

        If m_pWelraVio Is Nothing Then
            Return False
        Else
            If Not m_pWelraVio.PM_GetAutoTestBuffer(Spaces) Then Return False

            If Spaces(1) <> 4 Then Return False
        End If

        m_DataReady = True

        Return True

    End Function


End Class
End Namespace
