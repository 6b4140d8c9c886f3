' A modal dialog that resets EnableRemoteHold on load, then copies the checkbox state into it when
' the clear-hold button is clicked.
Namespace WelsaNix
Public Class frmOnHold

    Public EnableRemoteHold As Boolean

    Private Sub frmOnHold_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        EnableRemoteHold = False
    End Sub

    Private Sub cmdClearHold_Click(sender As Object, e As EventArgs) Handles cmdClearHold.Click
        EnableRemoteHold = chkEnableRemoteHold.Checked
    End Sub

    ''' <summary>
    ''' Shadows only hides Form.Show for frmOnHold references, and ShowDialog blocks the caller
    ''' until the form closes.
    ''' </summary>
    Public Shadows Sub Show()
        ShowDialog()
    End Sub
End Class
End Namespace
