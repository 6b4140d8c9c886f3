' Declares a class whose only member, an event-style handler, has an empty body.
Imports System.Windows.Forms

Namespace WelsaNix
Public Class ctlSollemexToolbar

    Private Sub MenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub
End Class
End Namespace
