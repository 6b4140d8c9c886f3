Namespace LorraTra
Public Class ctlLossTestingToolbar
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Construction throws when the application settings have no Disconnect key, which supplies the
    ''' toggle caption.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

End Class
End Namespace
