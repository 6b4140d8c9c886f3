Namespace WelsaNix
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMeterPort
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.lblFind1 = New System.Windows.Forms.Label()
        Me.lblFind2 = New System.Windows.Forms.Label()
        Me.cboPort = New System.Windows.Forms.ComboBox()
        Me.cmdFindPort = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.cmdCancel.Location = New System.Drawing.Point(191, 103)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(72, 24)
        Me.cmdCancel.TabIndex = 5
        Me.cmdCancel.Text = "&Cancel"
        '
        'cmdOK
        '
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.cmdOK.Location = New System.Drawing.Point(55, 103)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(72, 24)
        Me.cmdOK.TabIndex = 4
        Me.cmdOK.Text = "&OK"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.lblFind1)
        Me.GroupBox1.Controls.Add(Me.lblFind2)
        Me.GroupBox1.Controls.Add(Me.cboPort)
        Me.GroupBox1.Controls.Add(Me.cmdFindPort)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Location = New System.Drawing.Point(16, 16)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(288, 69)
        Me.GroupBox1.TabIndex = 3
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Connection Port"
        '
        'lblFind1
        '
        Me.lblFind1.ForeColor = System.Drawing.Color.Blue
        Me.lblFind1.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblFind1.Location = New System.Drawing.Point(16, 48)
        Me.lblFind1.Name = "lblFind1"
        Me.lblFind1.Size = New System.Drawing.Size(189, 16)
        Me.lblFind1.TabIndex = 11
        Me.lblFind1.Text = "Found meter on the selected port"
        Me.lblFind1.Visible = False
        '
        'lblFind2
        '
        Me.lblFind2.ForeColor = System.Drawing.Color.Red
        Me.lblFind2.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblFind2.Location = New System.Drawing.Point(16, 48)
        Me.lblFind2.Name = "lblFind2"
        Me.lblFind2.Size = New System.Drawing.Size(128, 16)
        Me.lblFind2.TabIndex = 10
        Me.lblFind2.Text = "Cannot find meter"
        Me.lblFind2.Visible = False
        '
        'cboPort
        '
        Me.cboPort.ItemHeight = 13
        Me.cboPort.Location = New System.Drawing.Point(78, 19)
        Me.cboPort.Name = "cboPort"
        Me.cboPort.Size = New System.Drawing.Size(88, 21)
        Me.cboPort.TabIndex = 0
        '
        'cmdFindPort
        '
        Me.cmdFindPort.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdFindPort.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.cmdFindPort.Location = New System.Drawing.Point(208, 19)
        Me.cmdFindPort.Name = "cmdFindPort"
        Me.cmdFindPort.Size = New System.Drawing.Size(56, 27)
        Me.cmdFindPort.TabIndex = 1
        Me.cmdFindPort.Text = "&Find"
        '
        'Label1
        '
        Me.Label1.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label1.Location = New System.Drawing.Point(16, 24)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(80, 16)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Port No."
        '
        'frmMeterPort
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(323, 142)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.GroupBox1)
        Me.Name = "frmMeterPort"
        Me.Text = "Meter COM Port"
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents lblFind1 As System.Windows.Forms.Label
    Friend WithEvents lblFind2 As System.Windows.Forms.Label
    Friend WithEvents cboPort As System.Windows.Forms.ComboBox
    Friend WithEvents cmdFindPort As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
End Class
End Namespace
