' Lets the user choose the meter connection in a modal dialog, stored in iSerialPort as 100 for
' USB, 1 to 4 for COM1 to COM4, or -1. A port search is handed to FindComPort handlers, which
' report back through UpdateComFind.
Namespace WelsaNix
Public Class frmMeterPort
    Const ModNum As Integer = 14
    Public iSerialPort As Short
    Public WorkOffline As Boolean

    Public Event FindComPort(PortNo As Short)

    Private Sub cmdOK_Click(sender As System.Object, e As System.EventArgs) Handles cmdOK.Click
        If cboPort.SelectedIndex = 0 Then
            ' USB is item 0, so it gets code 100 instead.
            iSerialPort = 100
        ElseIf cboPort.SelectedIndex > 0 Then
            iSerialPort = CShort(cboPort.SelectedIndex)
        Else
            iSerialPort = -1
        End If
    End Sub

    Private Sub cmdFindPort_Click(sender As System.Object, e As System.EventArgs) Handles cmdFindPort.Click
        Dim iPort As Short
        ' With nothing selected this passes 0.
        iPort = CShort(cboPort.SelectedIndex + 1)
        cboPort.SelectedIndex = -1

        RaiseEvent FindComPort(iPort)
        ' Handlers run synchronously, so one that sets WorkOffline cancels the dialog here.
        If WorkOffline Then Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

    Public Sub UpdateComFind(ByVal PortNo As Integer)
        If PortNo > 0 Then
            ' A found port is selected at PortNo minus one.
            cboPort.SelectedIndex = PortNo - 1
            lblFind1.Visible = True
            lblFind2.Visible = False
        Else
            cboPort.SelectedIndex = -1
            lblFind1.Visible = False
            lblFind2.Visible = True
        End If
    End Sub

    Private Sub frmThis_Layout()
        Try
            cboPort.Items.Clear()
            cboPort.Items.Add("USB")
            cboPort.Items.Add("COM1")
            cboPort.Items.Add("COM2")
            cboPort.Items.Add("COM3")
            cboPort.Items.Add("COM4")
            lblFind1.Visible = False
            lblFind2.Visible = False
            If iSerialPort = 100 Then
                cboPort.SelectedIndex = 0
            ElseIf iSerialPort > 0 Then
                cboPort.SelectedIndex = iSerialPort
            End If
            ' Reset so an earlier offline choice cannot cancel this showing.
            WorkOffline = False
        Catch ex As Exception
            General.GerrorMessenger(ModNum, 1, ex.Message)
        End Try
    End Sub

    Public Overloads Sub Show()
        Call frmThis_Layout()
        ' Blocks until closed, so an OK choice is in iSerialPort when Show returns.
        ShowDialog()
    End Sub

End Class
End Namespace
