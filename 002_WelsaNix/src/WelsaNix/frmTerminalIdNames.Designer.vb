Namespace WelsaNix
Partial Class frmTerminalIdNames
    Inherits System.Windows.Forms.Form
    Friend WithEvents txtNumCharDisplay As System.Windows.Forms.TextBox
    Friend WithEvents lblNumCharDisplay As System.Windows.Forms.Label

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents txtLocationAName As System.Windows.Forms.TextBox
    Friend WithEvents txtLocationBName As System.Windows.Forms.TextBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmTerminalIdNames))
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.txtNumCharDisplay = New System.Windows.Forms.TextBox()
        Me.lblNumCharDisplay = New System.Windows.Forms.Label()
        Me.txtLocationBName = New System.Windows.Forms.TextBox()
        Me.txtLocationAName = New System.Windows.Forms.TextBox()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.txtNumCharDisplay)
        Me.GroupBox1.Controls.Add(Me.lblNumCharDisplay)
        Me.GroupBox1.Controls.Add(Me.txtLocationBName)
        Me.GroupBox1.Controls.Add(Me.txtLocationAName)
        Me.GroupBox1.Controls.Add(Me.Label25)
        Me.GroupBox1.Controls.Add(Me.Label24)
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        '
        'txtNumCharDisplay
        '
        resources.ApplyResources(Me.txtNumCharDisplay, "txtNumCharDisplay")
        Me.txtNumCharDisplay.Name = "txtNumCharDisplay"
        '
        'lblNumCharDisplay
        '
        resources.ApplyResources(Me.lblNumCharDisplay, "lblNumCharDisplay")
        Me.lblNumCharDisplay.Name = "lblNumCharDisplay"
        '
        'txtLocationBName
        '
        resources.ApplyResources(Me.txtLocationBName, "txtLocationBName")
        Me.txtLocationBName.Name = "txtLocationBName"
        '
        'txtLocationAName
        '
        resources.ApplyResources(Me.txtLocationAName, "txtLocationAName")
        Me.txtLocationAName.Name = "txtLocationAName"
        '
        'Label25
        '
        resources.ApplyResources(Me.Label25, "Label25")
        Me.Label25.Name = "Label25"
        '
        'Label24
        '
        resources.ApplyResources(Me.Label24, "Label24")
        Me.Label24.Name = "Label24"
        '
        'cmdOK
        '
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        resources.ApplyResources(Me.cmdOK, "cmdOK")
        Me.cmdOK.Name = "cmdOK"
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        resources.ApplyResources(Me.cmdCancel, "cmdCancel")
        Me.cmdCancel.Name = "cmdCancel"
        '
        'frmTerminalSetup
        '
        Me.AcceptButton = Me.cmdOK
        resources.ApplyResources(Me, "$this")
        Me.CancelButton = Me.cmdCancel
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.cmdOK)
        Me.Name = "frmTerminalSetup"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
