' Decodes two-way auto-test readings from a 16-byte buffer fetched per wavelength number through
' the welraVio object set by Init. TransferATData fills the buffer, checks that byte 1 equals 4,
' records from byte 0 whether this unit is the master and keeps byte 2 as the last sequence
' number; the getters then pick byte pairs by that role. Local and remote readings sit in swapped
' positions for master and non-master, so each Remote getter is its Local twin with the role test
' inverted. The getters return True only after TransferATData has succeeded.
Option Strict Off
Option Explicit On
Namespace LanreLix
Public Class CAutoTest2WayData

    Dim m_pWelraVio As WELRAVIO.welraVio

    Dim Spaces() As Byte
    Dim m_TwoWayMaster As Boolean
    Dim m_DataReady As Boolean
    ''' <summary>
    ''' Last sequence byte accepted; it starts at 0, so a first request for a new reading waits
    ''' while the unit still reports 0.
    ''' </summary>
    Dim m_SequenceNumber As Byte
    Dim m_WavelengthNumber As Integer

    Sub New()

        m_pWelraVio = Nothing
        m_DataReady = False
        m_WavelengthNumber = 0
        ReDim Spaces(15)

    End Sub

    Public Sub Init(ByVal pWelraVio As WELRAVIO.welraVio)

        m_pWelraVio = pWelraVio

    End Sub

    Function GetWavelengthNumber() As Integer

        Return m_WavelengthNumber

    End Function

    Function GetLocalPowerReading(ByRef Reading As Double) As Boolean

        Reading = 0

        If Not m_DataReady Then Return False

        If m_TwoWayMaster Then
            Reading = SpecialSigned2Double(Spaces(6), Spaces(8))
        Else
            Reading = SpecialSigned2Double(Spaces(4), Spaces(5))
        End If

        Return True

    End Function

    Function GetRemotePowerReading(ByRef Reading As Double) As Boolean

        Reading = 0

        If Not m_DataReady Then Return False

        If Not m_TwoWayMaster Then
            Reading = SpecialSigned2Double(Spaces(6), Spaces(8))
        Else
            Reading = SpecialSigned2Double(Spaces(4), Spaces(5))
        End If

        Return True

    End Function

    Function GetLocalReturnLossReading(ByRef Reading As Double) As Boolean

        Reading = 0

        ' Only the local return-loss getter also needs the device to report return-loss support.
        If Not m_pWelraVio.LT_SupportReturnLoss Then Return False
        If Not m_DataReady Then Return False

        If m_TwoWayMaster Then
            Reading = SpecialSigned2Double(Spaces(9), Spaces(10))
        Else
            Reading = SpecialSigned2Double(Spaces(12), Spaces(13))
        End If

        Return True

    End Function

    Function GetRemoteReturnLossReading(ByRef Reading As Double) As Boolean

        Reading = 0

        If Not m_DataReady Then Return False

        If Not m_TwoWayMaster Then
            Reading = SpecialSigned2Double(Spaces(9), Spaces(10))
        Else
            Reading = SpecialSigned2Double(Spaces(12), Spaces(13))
        End If

        Return True

    End Function

    Public Function TransferATData(ByVal wavelengthNumber As Integer, ByVal bNewReading As Boolean, Optional ByVal withORL As Boolean = False) As Boolean


        m_DataReady = False

        If m_pWelraVio Is Nothing Then
            Return False
        Else
            ' Zero or negative keeps the wavelength number from the previous call, which starts at
            ' 0.
            If wavelengthNumber > 0 Then
                m_WavelengthNumber = wavelengthNumber
            End If

            If Not m_pWelraVio.LT_GetAutoTest2WayDataBuffer(Spaces, m_WavelengthNumber) Then Return False

            If Spaces(1) <> 4 Then Return False

            If bNewReading Then
                Dim timecount As Integer = 0
                ' Polls every 200 ms until byte 2 changes: timecount 0 through 60 allows 61
                ' refetches, about 12.2 s, before it gives up with False.
                Do While Spaces(2) = m_SequenceNumber
                    If timecount > 60 Then Return False
                    timecount = timecount + 1
                    Threading.Thread.Sleep(200)
                    If Not m_pWelraVio.LT_GetAutoTest2WayDataBuffer(Spaces, m_WavelengthNumber) Then Return False
                Loop
                ' For safety in the ORL mode, wait one cycle before reading the reading.
                If withORL Then
                    Threading.Thread.Sleep(200)
                    If Not m_pWelraVio.LT_GetAutoTest2WayDataBuffer(Spaces, m_WavelengthNumber) Then Return False
                End If
            End If

            ' Checked again because the polling above may have replaced the buffer after the first
            ' check.
            If Spaces(1) <> 4 Then Return False

            m_TwoWayMaster = (Spaces(0) = 1)
            m_SequenceNumber = Spaces(2)
        End If

        m_DataReady = True
        Return True

    End Function
End Class
End Namespace
