Option Strict On
Option Explicit On

Namespace LorraTra
Public Class ctlLiveDataToolbar

    ''' <summary>
    ''' Construction throws if the "Disconnect" app setting is missing.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Sub LiveDataMsg1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LiveDataMsg1.Click

    End Sub
End Class
End Namespace
