Namespace WelsaNix
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmOnHold
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Label1 As Label
    Friend WithEvents cmdCancel As Button
    Friend WithEvents cmdClearHold As Button
    Friend WithEvents chkEnableRemoteHold As CheckBox
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmOnHold))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdClearHold = New System.Windows.Forms.Button()
        Me.chkEnableRemoteHold = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.CausesValidation = False
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        resources.ApplyResources(Me.cmdCancel, "cmdCancel")
        Me.cmdCancel.Name = "cmdCancel"
        '
        'cmdClearHold
        '
        Me.cmdClearHold.DialogResult = System.Windows.Forms.DialogResult.OK
        resources.ApplyResources(Me.cmdClearHold, "cmdClearHold")
        Me.cmdClearHold.Name = "cmdClearHold"
        '
        'chkEnableRemoteHold
        '
        resources.ApplyResources(Me.chkEnableRemoteHold, "chkEnableRemoteHold")
        Me.chkEnableRemoteHold.Name = "chkEnableRemoteHold"
        '
        'frmOnHold
        '
        Me.AcceptButton = Me.cmdClearHold
        resources.ApplyResources(Me, "$this")
        Me.CancelButton = Me.cmdCancel
        Me.Controls.Add(Me.chkEnableRemoteHold)
        Me.Controls.Add(Me.cmdClearHold)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.Label1)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmOnHold"
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
