Namespace WelsaNix
Partial Class frmAbout
    Inherits System.Windows.Forms.Form

    Friend WithEvents lblWebsite As System.Windows.Forms.Label
    Friend WithEvents lblCopyright As System.Windows.Forms.Label
    Friend WithEvents lblReleaseDate As System.Windows.Forms.Label

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents lblVersionNum As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAbout))
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.lblVersionNum = New System.Windows.Forms.Label
        Me.lblWebsite = New System.Windows.Forms.Label
        Me.lblCopyright = New System.Windows.Forms.Label
        Me.lblReleaseDate = New System.Windows.Forms.Label
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PictureBox1
        '
        resources.ApplyResources(Me.PictureBox1, "PictureBox1")
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.TabStop = False
        '
        'lblVersionNum
        '
        resources.ApplyResources(Me.lblVersionNum, "lblVersionNum")
        Me.lblVersionNum.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.lblVersionNum.Name = "lblVersionNum"
        '
        'lblWebsite
        '
        resources.ApplyResources(Me.lblWebsite, "lblWebsite")
        Me.lblWebsite.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.lblWebsite.Name = "lblWebsite"
        '
        'lblCopyright
        '
        resources.ApplyResources(Me.lblCopyright, "lblCopyright")
        Me.lblCopyright.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.lblCopyright.Name = "lblCopyright"
        '
        'lblReleaseDate
        '
        resources.ApplyResources(Me.lblReleaseDate, "lblReleaseDate")
        Me.lblReleaseDate.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.lblReleaseDate.Name = "lblReleaseDate"
        '
        'frmAbout
        '
        resources.ApplyResources(Me, "$this")
        Me.AccessibleRole = System.Windows.Forms.AccessibleRole.Window
        Me.CausesValidation = False
        Me.Controls.Add(Me.lblReleaseDate)
        Me.Controls.Add(Me.lblCopyright)
        Me.Controls.Add(Me.lblWebsite)
        Me.Controls.Add(Me.lblVersionNum)
        Me.Controls.Add(Me.PictureBox1)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAbout"
        Me.TopMost = True
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
End Namespace
