Namespace LanreLix.kits
''' <summary>
''' The meter link's events: DisconnectEvent when the link is lost, DataReadyEvent on each tick of
''' the driver's timer.
''' </summary>
Public Class CEvents
    Public Event DisconnectEvent(ByVal nValue As Double)
    Public Event DataReadyEvent(ByVal Para1 As Double)

    Public Sub Fire_DisconnectEvent(ByVal nValue As Double)
        RaiseEvent DisconnectEvent(nValue)
    End Sub

    Public Sub Fire_DataReadyEvent(ByVal Para1 As Double)
        RaiseEvent DataReadyEvent(Para1)
    End Sub
End Class
End Namespace
