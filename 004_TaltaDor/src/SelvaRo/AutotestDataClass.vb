Option Strict Off
Option Explicit On

Namespace SelvaRo
Public Class AutotestDataClass
    Public Class AutotestNmDataClass
        Public PowerReading As Double 'power reading from channel 1
        Public SourcePower As Double 'source power used for measurement
        Public LocalRef As Double 'calculated ref power based on connector factors
        Public ReturnLoss As Double 'test return loss
        Public RemotePowerReading As Double 'power reading from channel 2 (instrument reading during return loss testing)
        Public RemoteReturnLoss As Double 'return loss of instrument under test
        Public RemoteRef As Double 'calculated ref power based on connector factors
    End Class
    ''' <summary>
    ''' Measurements for two wavelengths, indexed 1 and 2.
    ''' </summary>
    Public Wavelength() As AutotestNmDataClass
    Public RemoteSerial As Long 'Available on FTB6000 only
    Public Sub New()
        ' ReDim creates indices 0 to 2. Index 0 is never filled and stays Nothing.
        ReDim Wavelength(2)
        Wavelength(1) = New AutotestNmDataClass
        Wavelength(2) = New AutotestNmDataClass
    End Sub
End Class
End Namespace
