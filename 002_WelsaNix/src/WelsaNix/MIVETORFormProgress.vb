' Wraps a frmProgress window set to value 1 of maximum 2. Show ignores any error from showing it
' and then always processes pending window messages.
Namespace WelsaNix
Public Class MIVETORFormProgress

    Private objProgress As frmProgress = Nothing

    Public Sub Show()
        Try
            objProgress.Show()
        Catch ex As Exception
        Finally
            Application.DoEvents()
        End Try
    End Sub

    Public Sub Hide()
        objProgress.Hide()
    End Sub

    Public Sub New()
        objProgress = New frmProgress()
        objProgress.Maximum = 2
        objProgress.Value = 1
    End Sub
End Class
End Namespace
