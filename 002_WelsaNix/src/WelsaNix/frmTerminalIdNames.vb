' Edits the names of terminals A and B and a display character count, held in public fields that
' the caller sets before the modal Show and reads after it returns. The load handler fills the
' boxes, and OK copies them back.
Namespace WelsaNix
Public Class frmTerminalIdNames
    Inherits System.Windows.Forms.Form
    Private Const ModNum = 20
    Public TerminalAName As String
    Public TerminalBName As String
    Public NumCharDisplay As Integer

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Try
            TerminalAName = txtLocationAName.Text
            TerminalBName = txtLocationBName.Text
            ' This Integer conversion can throw. If it does, the names assigned above keep their
            ' new values, and the message goes to GerrorMessenger with code 1.
            NumCharDisplay = txtNumCharDisplay.Text

        Catch exp As Exception
            GerrorMessenger(ModNum, 1, exp.Message)
        End Try
    End Sub

    Private Sub frmTerminalIDNames_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.txtLocationAName.Text = TerminalAName
        Me.txtLocationBName.Text = TerminalBName
        If NumCharDisplay > 0 Then
            Me.txtNumCharDisplay.Text = NumCharDisplay
        End If
    End Sub

    Public Overloads Sub Show()
        Me.ShowDialog()
    End Sub

    Private Sub txtNumCharDisplay_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNumCharDisplay.LostFocus
        If Not IsNumeric(txtNumCharDisplay.Text) Then
            txtNumCharDisplay.Text = NumCharDisplay
        Else
            ' Text such as 0.4 rounds to 0 and is replaced by the previous count.
            If Math.Round(CDbl(txtNumCharDisplay.Text)) <= 0 Then
                txtNumCharDisplay.Text = NumCharDisplay
            End If
        End If
    End Sub

End Class
End Namespace
