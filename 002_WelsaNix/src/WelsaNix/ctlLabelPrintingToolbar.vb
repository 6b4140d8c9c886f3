' Defines the toolbar control, whose constructor only calls InitializeComponent to build its
' parts.
Namespace WelsaNix
Public Class ctlLabelPrintingToolbar

    Public Sub New()
        InitializeComponent()
    End Sub

End Class
End Namespace
