' Dialog for editing a positive whole-number wait held in iAutotestWait. Show copies the field
' into the text box and then opens the form modally. Leaving the box or pressing OK puts back the
' last accepted value if the text is not numeric, not above zero, or too large for an Integer. OK
' then stores the text in the field.
Namespace WelsaNix
Public Class frmAutotestWait

    Public iAutotestWait As Integer

    Private Sub txtAutotestWait_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAutotestWait.LostFocus
        If Not IsNumeric(txtAutotestWait.Text) Then
            txtAutotestWait.Text = CStr(iAutotestWait)
            Exit Sub
        End If
        Try
            ' CInt rounds, so "0.4" becomes 0 and is rejected, while "2.6" is accepted as 3.
            If CInt(txtAutotestWait.Text) <= 0 Then
                txtAutotestWait.Text = CStr(iAutotestWait)
            End If
        Catch ex As OverflowException
            txtAutotestWait.Text = CStr(iAutotestWait)
        End Try
    End Sub
    Private Sub frmThis_Layout()

        Try

            txtAutotestWait.Text = CStr(iAutotestWait)
        Catch ex As Exception

        End Try

    End Sub
    Public Overloads Sub Show()
        frmThis_Layout()
        Me.ShowDialog()
    End Sub
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ' Runs the same check first, so invalid text still in the box is replaced before it is
        ' stored.
        txtAutotestWait_LostFocus(txtAutotestWait, System.EventArgs.Empty)
        If IsNumeric(txtAutotestWait.Text) Then
            iAutotestWait = CInt(txtAutotestWait.Text)
        End If
    End Sub

End Class
End Namespace
