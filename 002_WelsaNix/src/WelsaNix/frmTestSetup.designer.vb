Namespace WelsaNix
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTestSetup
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmTestSetup))
        Me.mpgSections = New System.Windows.Forms.TabControl()
        Me.Locations = New System.Windows.Forms.TabPage()
        Me.grpDirecton = New System.Windows.Forms.GroupBox()
        Me.chkLossTest2Way = New System.Windows.Forms.CheckBox()
        Me.chkORLTestAtB = New System.Windows.Forms.CheckBox()
        Me.chkORLTestAtA = New System.Windows.Forms.CheckBox()
        Me.chkLossTestBtoA = New System.Windows.Forms.CheckBox()
        Me.chkLossTestAtoB = New System.Windows.Forms.CheckBox()
        Me.grpMeterLocation = New System.Windows.Forms.GroupBox()
        Me.optMeterLocationA = New System.Windows.Forms.RadioButton()
        Me.optMeterLocationB = New System.Windows.Forms.RadioButton()
        Me.lblMeterLocation = New System.Windows.Forms.Label()
        Me.grpCommunications = New System.Windows.Forms.GroupBox()
        Me.chkKeepSourceOn = New System.Windows.Forms.CheckBox()
        Me.chkEnableHoldForm = New System.Windows.Forms.CheckBox()
        Me.grpReference = New System.Windows.Forms.GroupBox()
        Me.optRefManual = New System.Windows.Forms.RadioButton()
        Me.optRefRemote = New System.Windows.Forms.RadioButton()
        Me.optRefLocal = New System.Windows.Forms.RadioButton()
        Me.grpWavelengths = New System.Windows.Forms.GroupBox()
        Me.chkWavelength3 = New System.Windows.Forms.CheckBox()
        Me.chkWavelength4 = New System.Windows.Forms.CheckBox()
        Me.chkWavelength2 = New System.Windows.Forms.CheckBox()
        Me.chkWavelength1 = New System.Windows.Forms.CheckBox()
        Me.cboWavelength4 = New System.Windows.Forms.ComboBox()
        Me.cboWavelength3 = New System.Windows.Forms.ComboBox()
        Me.cboWavelength2 = New System.Windows.Forms.ComboBox()
        Me.cboWavelength1 = New System.Windows.Forms.ComboBox()
        Me.lblWavelengths = New System.Windows.Forms.Label()
        Me.lblSources = New System.Windows.Forms.Label()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.ContextMenu1 = New System.Windows.Forms.ContextMenu()
        Me.zzzMenuItem1 = New System.Windows.Forms.MenuItem()
        Me.zzzMenuItem2 = New System.Windows.Forms.MenuItem()
        Me.zzzMenuItem3 = New System.Windows.Forms.MenuItem()
        Me.zzzMenuItem4 = New System.Windows.Forms.MenuItem()
        Me.zzzMenuItem5 = New System.Windows.Forms.MenuItem()
        Me.zzzMenuItem6 = New System.Windows.Forms.MenuItem()
        Me.zzzMenuItem7 = New System.Windows.Forms.MenuItem()
        Me.cmdNext = New System.Windows.Forms.Button()
        Me.mpgSections.SuspendLayout()
        Me.Locations.SuspendLayout()
        Me.grpDirecton.SuspendLayout()
        Me.grpMeterLocation.SuspendLayout()
        Me.grpCommunications.SuspendLayout()
        Me.grpReference.SuspendLayout()
        Me.grpWavelengths.SuspendLayout()
        Me.SuspendLayout()
        '
        'mpgSections
        '
        Me.mpgSections.Controls.Add(Me.Locations)
        resources.ApplyResources(Me.mpgSections, "mpgSections")
        Me.mpgSections.Name = "mpgSections"
        Me.mpgSections.SelectedIndex = 0
        '
        'Locations
        '
        Me.Locations.Controls.Add(Me.grpDirecton)
        Me.Locations.Controls.Add(Me.grpMeterLocation)
        Me.Locations.Controls.Add(Me.grpCommunications)
        Me.Locations.Controls.Add(Me.grpReference)
        Me.Locations.Controls.Add(Me.grpWavelengths)
        resources.ApplyResources(Me.Locations, "Locations")
        Me.Locations.Name = "Locations"
        Me.Locations.UseVisualStyleBackColor = True
        '
        'grpDirecton
        '
        Me.grpDirecton.Controls.Add(Me.chkLossTest2Way)
        Me.grpDirecton.Controls.Add(Me.chkORLTestAtB)
        Me.grpDirecton.Controls.Add(Me.chkORLTestAtA)
        Me.grpDirecton.Controls.Add(Me.chkLossTestBtoA)
        Me.grpDirecton.Controls.Add(Me.chkLossTestAtoB)
        resources.ApplyResources(Me.grpDirecton, "grpDirecton")
        Me.grpDirecton.Name = "grpDirecton"
        Me.grpDirecton.TabStop = False
        '
        'chkLossTest2Way
        '
        resources.ApplyResources(Me.chkLossTest2Way, "chkLossTest2Way")
        Me.chkLossTest2Way.Name = "chkLossTest2Way"
        '
        'chkORLTestAtB
        '
        resources.ApplyResources(Me.chkORLTestAtB, "chkORLTestAtB")
        Me.chkORLTestAtB.Name = "chkORLTestAtB"
        '
        'chkORLTestAtA
        '
        resources.ApplyResources(Me.chkORLTestAtA, "chkORLTestAtA")
        Me.chkORLTestAtA.Name = "chkORLTestAtA"
        '
        'chkLossTestBtoA
        '
        resources.ApplyResources(Me.chkLossTestBtoA, "chkLossTestBtoA")
        Me.chkLossTestBtoA.Name = "chkLossTestBtoA"
        '
        'chkLossTestAtoB
        '
        resources.ApplyResources(Me.chkLossTestAtoB, "chkLossTestAtoB")
        Me.chkLossTestAtoB.Name = "chkLossTestAtoB"
        '
        'grpMeterLocation
        '
        Me.grpMeterLocation.Controls.Add(Me.optMeterLocationA)
        Me.grpMeterLocation.Controls.Add(Me.optMeterLocationB)
        Me.grpMeterLocation.Controls.Add(Me.lblMeterLocation)
        resources.ApplyResources(Me.grpMeterLocation, "grpMeterLocation")
        Me.grpMeterLocation.Name = "grpMeterLocation"
        Me.grpMeterLocation.TabStop = False
        '
        'optMeterLocationA
        '
        resources.ApplyResources(Me.optMeterLocationA, "optMeterLocationA")
        Me.optMeterLocationA.Name = "optMeterLocationA"
        '
        'optMeterLocationB
        '
        resources.ApplyResources(Me.optMeterLocationB, "optMeterLocationB")
        Me.optMeterLocationB.Name = "optMeterLocationB"
        '
        'lblMeterLocation
        '
        resources.ApplyResources(Me.lblMeterLocation, "lblMeterLocation")
        Me.lblMeterLocation.Name = "lblMeterLocation"
        '
        'grpCommunications
        '
        Me.grpCommunications.Controls.Add(Me.chkKeepSourceOn)
        Me.grpCommunications.Controls.Add(Me.chkEnableHoldForm)
        resources.ApplyResources(Me.grpCommunications, "grpCommunications")
        Me.grpCommunications.Name = "grpCommunications"
        Me.grpCommunications.TabStop = False
        '
        'chkKeepSourceOn
        '
        resources.ApplyResources(Me.chkKeepSourceOn, "chkKeepSourceOn")
        Me.chkKeepSourceOn.Name = "chkKeepSourceOn"
        '
        'chkEnableHoldForm
        '
        resources.ApplyResources(Me.chkEnableHoldForm, "chkEnableHoldForm")
        Me.chkEnableHoldForm.Name = "chkEnableHoldForm"
        '
        'grpReference
        '
        Me.grpReference.Controls.Add(Me.optRefManual)
        Me.grpReference.Controls.Add(Me.optRefRemote)
        Me.grpReference.Controls.Add(Me.optRefLocal)
        resources.ApplyResources(Me.grpReference, "grpReference")
        Me.grpReference.Name = "grpReference"
        Me.grpReference.TabStop = False
        '
        'optRefManual
        '
        resources.ApplyResources(Me.optRefManual, "optRefManual")
        Me.optRefManual.Name = "optRefManual"
        '
        'optRefRemote
        '
        resources.ApplyResources(Me.optRefRemote, "optRefRemote")
        Me.optRefRemote.Name = "optRefRemote"
        '
        'optRefLocal
        '
        resources.ApplyResources(Me.optRefLocal, "optRefLocal")
        Me.optRefLocal.Name = "optRefLocal"
        '
        'grpWavelengths
        '
        Me.grpWavelengths.Controls.Add(Me.chkWavelength3)
        Me.grpWavelengths.Controls.Add(Me.chkWavelength4)
        Me.grpWavelengths.Controls.Add(Me.chkWavelength2)
        Me.grpWavelengths.Controls.Add(Me.chkWavelength1)
        Me.grpWavelengths.Controls.Add(Me.cboWavelength4)
        Me.grpWavelengths.Controls.Add(Me.cboWavelength3)
        Me.grpWavelengths.Controls.Add(Me.cboWavelength2)
        Me.grpWavelengths.Controls.Add(Me.cboWavelength1)
        Me.grpWavelengths.Controls.Add(Me.lblWavelengths)
        Me.grpWavelengths.Controls.Add(Me.lblSources)
        resources.ApplyResources(Me.grpWavelengths, "grpWavelengths")
        Me.grpWavelengths.Name = "grpWavelengths"
        Me.grpWavelengths.TabStop = False
        '
        'chkWavelength3
        '
        resources.ApplyResources(Me.chkWavelength3, "chkWavelength3")
        Me.chkWavelength3.Name = "chkWavelength3"
        '
        'chkWavelength4
        '
        resources.ApplyResources(Me.chkWavelength4, "chkWavelength4")
        Me.chkWavelength4.Name = "chkWavelength4"
        '
        'chkWavelength2
        '
        resources.ApplyResources(Me.chkWavelength2, "chkWavelength2")
        Me.chkWavelength2.Name = "chkWavelength2"
        '
        'chkWavelength1
        '
        resources.ApplyResources(Me.chkWavelength1, "chkWavelength1")
        Me.chkWavelength1.Name = "chkWavelength1"
        '
        'cboWavelength4
        '
        resources.ApplyResources(Me.cboWavelength4, "cboWavelength4")
        Me.cboWavelength4.Name = "cboWavelength4"
        '
        'cboWavelength3
        '
        resources.ApplyResources(Me.cboWavelength3, "cboWavelength3")
        Me.cboWavelength3.Name = "cboWavelength3"
        '
        'cboWavelength2
        '
        resources.ApplyResources(Me.cboWavelength2, "cboWavelength2")
        Me.cboWavelength2.Name = "cboWavelength2"
        '
        'cboWavelength1
        '
        resources.ApplyResources(Me.cboWavelength1, "cboWavelength1")
        Me.cboWavelength1.Name = "cboWavelength1"
        '
        'lblWavelengths
        '
        resources.ApplyResources(Me.lblWavelengths, "lblWavelengths")
        Me.lblWavelengths.Name = "lblWavelengths"
        '
        'lblSources
        '
        resources.ApplyResources(Me.lblSources, "lblSources")
        Me.lblSources.Name = "lblSources"
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        resources.ApplyResources(Me.cmdCancel, "cmdCancel")
        Me.cmdCancel.Name = "cmdCancel"
        '
        'cmdOK
        '
        resources.ApplyResources(Me.cmdOK, "cmdOK")
        Me.cmdOK.Name = "cmdOK"
        '
        'ContextMenu1
        '
        Me.ContextMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.zzzMenuItem1, Me.zzzMenuItem2, Me.zzzMenuItem3, Me.zzzMenuItem4, Me.zzzMenuItem5, Me.zzzMenuItem6, Me.zzzMenuItem7})
        '
        'zzzMenuItem1
        '
        Me.zzzMenuItem1.Index = 0
        resources.ApplyResources(Me.zzzMenuItem1, "zzzMenuItem1")
        '
        'zzzMenuItem2
        '
        Me.zzzMenuItem2.Index = 1
        resources.ApplyResources(Me.zzzMenuItem2, "zzzMenuItem2")
        '
        'zzzMenuItem3
        '
        Me.zzzMenuItem3.Index = 2
        resources.ApplyResources(Me.zzzMenuItem3, "zzzMenuItem3")
        '
        'zzzMenuItem4
        '
        Me.zzzMenuItem4.Index = 3
        resources.ApplyResources(Me.zzzMenuItem4, "zzzMenuItem4")
        '
        'zzzMenuItem5
        '
        Me.zzzMenuItem5.Index = 4
        resources.ApplyResources(Me.zzzMenuItem5, "zzzMenuItem5")
        '
        'zzzMenuItem6
        '
        Me.zzzMenuItem6.Index = 5
        resources.ApplyResources(Me.zzzMenuItem6, "zzzMenuItem6")
        '
        'zzzMenuItem7
        '
        Me.zzzMenuItem7.Index = 6
        resources.ApplyResources(Me.zzzMenuItem7, "zzzMenuItem7")
        '
        'cmdNext
        '
        resources.ApplyResources(Me.cmdNext, "cmdNext")
        Me.cmdNext.Name = "cmdNext"
        '
        'frmTestSetup
        '
        Me.AcceptButton = Me.cmdOK
        resources.ApplyResources(Me, "$this")
        Me.CancelButton = Me.cmdCancel
        Me.Controls.Add(Me.cmdNext)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.mpgSections)
        Me.Name = "frmTestSetup"
        Me.mpgSections.ResumeLayout(False)
        Me.Locations.ResumeLayout(False)
        Me.grpDirecton.ResumeLayout(False)
        Me.grpMeterLocation.ResumeLayout(False)
        Me.grpCommunications.ResumeLayout(False)
        Me.grpReference.ResumeLayout(False)
        Me.grpWavelengths.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Locations As System.Windows.Forms.TabPage
    Friend WithEvents mpgSections As System.Windows.Forms.TabControl
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents grpDirecton As System.Windows.Forms.GroupBox
    Friend WithEvents grpWavelengths As System.Windows.Forms.GroupBox
    Friend WithEvents grpReference As System.Windows.Forms.GroupBox
    Friend WithEvents grpCommunications As System.Windows.Forms.GroupBox
    Friend WithEvents chkORLTestAtA As System.Windows.Forms.CheckBox
    Friend WithEvents chkORLTestAtB As System.Windows.Forms.CheckBox
    Friend WithEvents optRefLocal As System.Windows.Forms.RadioButton
    Friend WithEvents optRefRemote As System.Windows.Forms.RadioButton
    Friend WithEvents chkKeepSourceOn As System.Windows.Forms.CheckBox
    Friend WithEvents chkEnableHoldForm As System.Windows.Forms.CheckBox
    Friend WithEvents chkLossTestBtoA As System.Windows.Forms.CheckBox
    Friend WithEvents chkLossTestAtoB As System.Windows.Forms.CheckBox
    Friend WithEvents cboWavelength1 As System.Windows.Forms.ComboBox
    Friend WithEvents cboWavelength2 As System.Windows.Forms.ComboBox
    Friend WithEvents lblSources As System.Windows.Forms.Label
    Friend WithEvents lblWavelengths As System.Windows.Forms.Label
    Friend WithEvents cboWavelength4 As System.Windows.Forms.ComboBox
    Friend WithEvents cboWavelength3 As System.Windows.Forms.ComboBox
    Friend WithEvents chkWavelength3 As System.Windows.Forms.CheckBox
    Friend WithEvents chkWavelength4 As System.Windows.Forms.CheckBox
    Friend WithEvents chkWavelength2 As System.Windows.Forms.CheckBox
    Friend WithEvents chkWavelength1 As System.Windows.Forms.CheckBox
    Friend WithEvents chkLossTest2Way As System.Windows.Forms.CheckBox
    Friend WithEvents ContextMenu1 As System.Windows.Forms.ContextMenu
    Friend WithEvents zzzMenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents zzzMenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents zzzMenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents zzzMenuItem4 As System.Windows.Forms.MenuItem
    Friend WithEvents cmdNext As System.Windows.Forms.Button
    Friend WithEvents zzzMenuItem5 As System.Windows.Forms.MenuItem
    Friend WithEvents zzzMenuItem6 As System.Windows.Forms.MenuItem
    Friend WithEvents optMeterLocationB As System.Windows.Forms.RadioButton
    Friend WithEvents optMeterLocationA As System.Windows.Forms.RadioButton
    Friend WithEvents lblMeterLocation As System.Windows.Forms.Label
    Friend WithEvents grpMeterLocation As System.Windows.Forms.GroupBox
    Friend WithEvents optRefManual As System.Windows.Forms.RadioButton
    Friend WithEvents zzzMenuItem7 As System.Windows.Forms.MenuItem
End Class
End Namespace
