Namespace WelsaNix
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPrintOneLabel
#Region "Windows Form Designer generated code "
    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPrintOneLabel))
        Me.cmdPrintIt = New System.Windows.Forms.Button
        Me.cmdClose = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.numLabel = New System.Windows.Forms.NumericUpDown
        CType(Me.numLabel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdPrintIt
        '
        Me.cmdPrintIt.DialogResult = System.Windows.Forms.DialogResult.OK
        resources.ApplyResources(Me.cmdPrintIt, "cmdPrintIt")
        Me.cmdPrintIt.Name = "cmdPrintIt"
        '
        'cmdClose
        '
        Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        resources.ApplyResources(Me.cmdClose, "cmdClose")
        Me.cmdClose.Name = "cmdClose"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'numLabel
        '
        resources.ApplyResources(Me.numLabel, "numLabel")
        Me.numLabel.Maximum = New Decimal(New Integer() {16000, 0, 0, 0})
        Me.numLabel.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.numLabel.Name = "numLabel"
        Me.numLabel.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'frmPrintOneLabel
        '
        Me.AcceptButton = Me.cmdPrintIt
        resources.ApplyResources(Me, "$this")
        Me.CancelButton = Me.cmdClose
        Me.Controls.Add(Me.numLabel)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.cmdPrintIt)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmPrintOneLabel"
        CType(Me.numLabel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    Friend WithEvents cmdPrintIt As System.Windows.Forms.Button
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents numLabel As System.Windows.Forms.NumericUpDown
#End Region

End Class
End Namespace
