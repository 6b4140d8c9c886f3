Namespace LorraTra
Public Class ctlMeterDumpToolbar
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' All toolbar and menu fields stay Nothing until InitializeComponent runs here.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

End Class
End Namespace
