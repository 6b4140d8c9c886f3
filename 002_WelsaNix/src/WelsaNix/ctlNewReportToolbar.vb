Namespace WelsaNix
Public Class ctlNewReportToolbar
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' InitializeComponent must run here, since it creates the toolbar and its buttons.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

End Class
End Namespace
