Namespace WelsaNix
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSelectWL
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

    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents lblWavelength2 As System.Windows.Forms.Label
    Friend WithEvents lblWavelength1 As System.Windows.Forms.Label
    Friend WithEvents cboWavelength1 As System.Windows.Forms.ComboBox
    Friend WithEvents cboWavelength2 As System.Windows.Forms.ComboBox
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.cboWavelength2 = New System.Windows.Forms.ComboBox()
        Me.lblWavelength2 = New System.Windows.Forms.Label()
        Me.lblWavelength1 = New System.Windows.Forms.Label()
        Me.cboWavelength1 = New System.Windows.Forms.ComboBox()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.cboWavelength2)
        Me.GroupBox1.Controls.Add(Me.lblWavelength2)
        Me.GroupBox1.Controls.Add(Me.lblWavelength1)
        Me.GroupBox1.Controls.Add(Me.cboWavelength1)
        Me.GroupBox1.Location = New System.Drawing.Point(23, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(294, 89)
        Me.GroupBox1.TabIndex = 2
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Select Wavelength for diaplay"
        '
        'cboWavelength2
        '
        Me.cboWavelength2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboWavelength2.ItemHeight = 13
        Me.cboWavelength2.Location = New System.Drawing.Point(169, 50)
        Me.cboWavelength2.Name = "cboWavelength2"
        Me.cboWavelength2.Size = New System.Drawing.Size(102, 21)
        Me.cboWavelength2.TabIndex = 21
        '
        'lblWavelength2
        '
        Me.lblWavelength2.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblWavelength2.Location = New System.Drawing.Point(166, 28)
        Me.lblWavelength2.Name = "lblWavelength2"
        Me.lblWavelength2.Size = New System.Drawing.Size(92, 20)
        Me.lblWavelength2.TabIndex = 20
        Me.lblWavelength2.Text = "Wavelength 2"
        '
        'lblWavelength1
        '
        Me.lblWavelength1.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblWavelength1.Location = New System.Drawing.Point(16, 28)
        Me.lblWavelength1.Name = "lblWavelength1"
        Me.lblWavelength1.Size = New System.Drawing.Size(120, 20)
        Me.lblWavelength1.TabIndex = 18
        Me.lblWavelength1.Text = "Wavelength 1"
        '
        'cboWavelength1
        '
        Me.cboWavelength1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboWavelength1.ItemHeight = 13
        Me.cboWavelength1.Location = New System.Drawing.Point(19, 50)
        Me.cboWavelength1.Name = "cboWavelength1"
        Me.cboWavelength1.Size = New System.Drawing.Size(102, 21)
        Me.cboWavelength1.TabIndex = 5
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.cmdCancel.Location = New System.Drawing.Point(200, 120)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(72, 24)
        Me.cmdCancel.TabIndex = 4
        Me.cmdCancel.Text = "&Cancel"
        '
        'cmdOK
        '
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.cmdOK.Location = New System.Drawing.Point(72, 120)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(72, 24)
        Me.cmdOK.TabIndex = 3
        Me.cmdOK.Text = "&OK"
        '
        'frmSelectWL
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(343, 157)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.GroupBox1)
        Me.Name = "frmSelectWL"
        Me.Text = "Select Wavelengths"
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
