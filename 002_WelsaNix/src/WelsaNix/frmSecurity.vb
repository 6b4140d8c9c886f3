Namespace WelsaNix
Public Class frmSecurity
    Inherits System.Windows.Forms.Form
    Public bSetPassword As Boolean 'true: the title of form will be "Set Accountant Password"; false: the title of the form will be "Set NdUp:NdDown Ratio Limit"
    Public NewPassword As String

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ' cmdOK is both AcceptButton and CancelButton, so Enter and Esc both copy the text here.
        NewPassword = txtPassword.Text
    End Sub

    Private Sub frmSecurity_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Centers the dialog on the screen it is on; the halves are converted back to Integer for
        ' SetBounds, and only the location changes.
        Me.SetBounds(Screen.GetBounds(Me).X + CType((Screen.GetBounds(Me).Width - Me.Width) / 2, Integer), Screen.GetBounds(Me).Y + CType((Screen.GetBounds(Me).Height - Me.Height) / 2, Integer), Me.Width, Me.Height, BoundsSpecified.Location) 'locate the monitor to center
        If bSetPassword Then
            ' The title is taken from the context menu item's resource text, so the menu items
            ' serve as the source of the two titles.
            Me.Text = zzzMenuItem1.Text
        Else
            Me.Text = zzzMenuItem2.Text
        End If
        ' Clears any earlier entry, since the same form instance may be shown again.
        Me.txtPassword.Text = ""
        Me.txtPassword.Focus()
    End Sub

    Public Overloads Sub Show()
        Me.ShowDialog() 'it has to be ShowDialog(). By using Show, the program will run on the background. While text is set in loading in terminal, seld message of "Accessing to ADC data" keeps showing up.
    End Sub


    Private Sub ContextMenu1_Popup(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ContextMenu1.Popup

    End Sub
End Class
End Namespace
