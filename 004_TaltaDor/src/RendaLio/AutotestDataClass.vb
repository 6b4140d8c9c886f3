' Holds autotest results for a meter pair: a remote serial number and, for each of two
' wavelengths, local and remote power, reference and return-loss values.
Namespace RendaLio
Public Class AutotestDataClass
    ''' <summary>
    ''' Declared with indices 0 to 2, but the constructor fills only 1 and 2, so index 0 stays
    ''' Nothing.
    ''' </summary>
    Public Wavelength(2) As AutotestNmDataClass
    Public RemoteSerial As Long

    Public Sub New()
        Wavelength(1) = New AutotestNmDataClass
        Wavelength(2) = New AutotestNmDataClass
    End Sub

    Public Class AutotestNmDataClass
        Public PowerReading As Double
        Public SourcePower As Double
        Public LocalRef As Double
        Public ReturnLoss As Double
        Public RemotePowerReading As Double
        Public RemoteReturnLoss As Double
        Public RemoteRef As Double

        Public Sub New()
            MyBase.New()
        End Sub

    End Class

End Class
End Namespace
