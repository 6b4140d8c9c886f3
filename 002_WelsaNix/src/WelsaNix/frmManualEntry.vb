Namespace WelsaNix
Public Class frmManualEntry
    Dim frmAskPass As frmSecurity
    Public oSettings As PreferenceSettings
    Public sNewPassword As String
    ''' <summary>
    ''' Re-entry guard, set while code changes the checkbox so those changes start no new password
    ''' prompt.
    ''' </summary>
    Dim bProtectManual As Boolean

    Private Sub chkProtectManualEntry_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkProtectManualEntry.CheckStateChanged
        If bProtectManual Then Exit Sub
        bProtectManual = True

        ' Asks the security form to set a new password when none is stored, otherwise to check the
        ' existing one.
        frmAskPass.bSetPassword = IIf(oSettings.ManualEntryPassword = "", True, False)
        frmAskPass.Show()
        Application.DoEvents()
        If frmAskPass.DialogResult = Windows.Forms.DialogResult.Cancel Then
            ' On cancel, restores the previous checkbox state; the guard stops this from prompting
            ' again.
            chkProtectManualEntry.Checked = Not chkProtectManualEntry.Checked
        Else
            Me.sNewPassword = frmAskPass.NewPassword
            If chkProtectManualEntry.Checked Then
                If oSettings.ManualEntryPassword = "" Then
                    oSettings.ManualEntryPassword = sNewPassword
                Else
                    ' Enabling protection with a stored password needs a matching entry, or the
                    ' box is unchecked again.
                    If Not sNewPassword = oSettings.ManualEntryPassword Then
                        chkProtectManualEntry.Checked = False
                    End If
                End If
            Else
                ' Disabling needs the stored password too; a mismatch re-checks the box.
                If Not sNewPassword = oSettings.ManualEntryPassword Then
                    chkProtectManualEntry.Checked = True
                End If
            End If
        End If

        bProtectManual = False
    End Sub

    Private Sub frmThis_Layout()
        bProtectManual = True
        Try
            ' The security form is created once and reused on later calls.
            If frmAskPass Is Nothing Then frmAskPass = New frmSecurity
            Me.chkProtectManualEntry.Checked = Me.oSettings.ProtectManualEntry
        Catch ex As Exception
        End Try
        bProtectManual = False
    End Sub

    Public Shadows Sub Show()
        Call frmThis_Layout()
        Me.ShowDialog()
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click

        Try
            ' The checkbox state is written to the settings here, on OK.
            oSettings.ProtectManualEntry = Me.chkProtectManualEntry.Checked
            If Not Me.chkProtectManualEntry.Checked Then Exit Sub
        Catch ex As Exception

        End Try
    End Sub

End Class
End Namespace
