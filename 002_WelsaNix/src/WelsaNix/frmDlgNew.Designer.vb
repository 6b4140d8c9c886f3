Namespace WelsaNix
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDlgNew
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

    Friend WithEvents grpModes As System.Windows.Forms.GroupBox
    Friend WithEvents chkLossTesting As System.Windows.Forms.CheckBox
    Friend WithEvents chkDataLogging As System.Windows.Forms.CheckBox
    Friend WithEvents chkLabelPrinting As System.Windows.Forms.CheckBox
    Friend WithEvents chkMeterReading As System.Windows.Forms.CheckBox
    Friend WithEvents chkMeterDump As System.Windows.Forms.CheckBox
    Friend WithEvents grpMeter As System.Windows.Forms.GroupBox
    Friend WithEvents cmdScan As System.Windows.Forms.Button
    Friend WithEvents lblPort As System.Windows.Forms.Label
    Friend WithEvents chkSecureData As System.Windows.Forms.CheckBox
    Friend WithEvents chkSecureDefault As System.Windows.Forms.CheckBox
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents ContextMenu1 As System.Windows.Forms.ContextMenu
    Friend WithEvents zzzMenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents zzzMenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents zzzMenuItem3 As System.Windows.Forms.MenuItem

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDlgNew))
        Me.grpModes = New System.Windows.Forms.GroupBox()
        Me.chkLossTesting = New System.Windows.Forms.CheckBox()
        Me.chkDataLogging = New System.Windows.Forms.CheckBox()
        Me.chkLabelPrinting = New System.Windows.Forms.CheckBox()
        Me.chkMeterReading = New System.Windows.Forms.CheckBox()
        Me.chkMeterDump = New System.Windows.Forms.CheckBox()
        Me.grpMeter = New System.Windows.Forms.GroupBox()
        Me.cmdScan = New System.Windows.Forms.Button()
        Me.lblPort = New System.Windows.Forms.Label()
        Me.chkSecureData = New System.Windows.Forms.CheckBox()
        Me.chkSecureDefault = New System.Windows.Forms.CheckBox()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.ContextMenu1 = New System.Windows.Forms.ContextMenu()
        Me.zzzMenuItem1 = New System.Windows.Forms.MenuItem()
        Me.zzzMenuItem2 = New System.Windows.Forms.MenuItem()
        Me.zzzMenuItem3 = New System.Windows.Forms.MenuItem()
        Me.grpModes.SuspendLayout()
        Me.grpMeter.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpModes
        '
        Me.grpModes.Controls.Add(Me.chkLossTesting)
        Me.grpModes.Controls.Add(Me.chkDataLogging)
        Me.grpModes.Controls.Add(Me.chkLabelPrinting)
        Me.grpModes.Controls.Add(Me.chkMeterReading)
        Me.grpModes.Controls.Add(Me.chkMeterDump)
        resources.ApplyResources(Me.grpModes, "grpModes")
        Me.grpModes.Name = "grpModes"
        Me.grpModes.TabStop = False
        resources.ApplyResources(Me.chkLossTesting, "chkLossTesting")
        Me.chkLossTesting.Name = "chkLossTesting"
        resources.ApplyResources(Me.chkDataLogging, "chkDataLogging")
        Me.chkDataLogging.Name = "chkDataLogging"
        resources.ApplyResources(Me.chkLabelPrinting, "chkLabelPrinting")
        Me.chkLabelPrinting.Name = "chkLabelPrinting"
        resources.ApplyResources(Me.chkMeterReading, "chkMeterReading")
        Me.chkMeterReading.Name = "chkMeterReading"
        resources.ApplyResources(Me.chkMeterDump, "chkMeterDump")
        Me.chkMeterDump.Name = "chkMeterDump"
        '
        'grpMeter
        '
        Me.grpMeter.Controls.Add(Me.cmdScan)
        Me.grpMeter.Controls.Add(Me.lblPort)
        resources.ApplyResources(Me.grpMeter, "grpMeter")
        Me.grpMeter.Name = "grpMeter"
        Me.grpMeter.TabStop = False
        resources.ApplyResources(Me.cmdScan, "cmdScan")
        Me.cmdScan.Name = "cmdScan"
        resources.ApplyResources(Me.lblPort, "lblPort")
        Me.lblPort.Name = "lblPort"
        '
        resources.ApplyResources(Me.chkSecureData, "chkSecureData")
        Me.chkSecureData.Name = "chkSecureData"
        resources.ApplyResources(Me.chkSecureDefault, "chkSecureDefault")
        Me.chkSecureDefault.Name = "chkSecureDefault"
        resources.ApplyResources(Me.cmdOK, "cmdOK")
        Me.cmdOK.Name = "cmdOK"
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        resources.ApplyResources(Me.cmdCancel, "cmdCancel")
        Me.cmdCancel.Name = "cmdCancel"
        '
        'ContextMenu1
        '
        Me.ContextMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.zzzMenuItem1, Me.zzzMenuItem2, Me.zzzMenuItem3})
        Me.zzzMenuItem1.Index = 0
        resources.ApplyResources(Me.zzzMenuItem1, "zzzMenuItem1")
        Me.zzzMenuItem2.Index = 1
        resources.ApplyResources(Me.zzzMenuItem2, "zzzMenuItem2")
        Me.zzzMenuItem3.Index = 2
        resources.ApplyResources(Me.zzzMenuItem3, "zzzMenuItem3")
        '
        'frmDlgNew
        '
        Me.AcceptButton = Me.cmdOK
        Me.CancelButton = Me.cmdCancel
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.grpModes)
        Me.Controls.Add(Me.grpMeter)
        Me.Controls.Add(Me.chkSecureData)
        Me.Controls.Add(Me.chkSecureDefault)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmDlgNew"
        Me.grpModes.ResumeLayout(False)
        Me.grpMeter.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
