Imports System.ComponentModel
Namespace WelsaNix
Partial Class frmPassFailSetup
    Inherits System.Windows.Forms.Form


    Friend WithEvents cmdCancel As System.Windows.Forms.Button

    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents ContextMenu1 As System.Windows.Forms.ContextMenu
    Friend WithEvents zzzMenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents zzzMenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents cmdPrev As System.Windows.Forms.Button
    Friend WithEvents zzzMenuItem5 As System.Windows.Forms.MenuItem
    Friend WithEvents zzzMenuItem7 As System.Windows.Forms.MenuItem
    Friend WithEvents tabPassFail As System.Windows.Forms.TabPage
    Friend WithEvents grpStandardSelection As System.Windows.Forms.GroupBox
    Friend WithEvents optOtherStandard As System.Windows.Forms.RadioButton
    Friend WithEvents optSimpleLimit As System.Windows.Forms.RadioButton
    Friend WithEvents optStandard As System.Windows.Forms.RadioButton
    Friend WithEvents grpStdParameters As System.Windows.Forms.GroupBox
    Friend WithEvents txtSpliceLoss As System.Windows.Forms.TextBox
    Friend WithEvents txtFibreAttenuation3 As System.Windows.Forms.TextBox
    Friend WithEvents lblFibreAtten4 As System.Windows.Forms.Label
    Friend WithEvents txtFibreAttenuation2 As System.Windows.Forms.TextBox
    Friend WithEvents lblFibreAtten3 As System.Windows.Forms.Label
    Friend WithEvents lblFibreAtten2 As System.Windows.Forms.Label
    Friend WithEvents lblFibreAtten1 As System.Windows.Forms.Label
    Friend WithEvents txtFibreAttenuation4 As System.Windows.Forms.TextBox
    Friend WithEvents txtFibreAttenuation1 As System.Windows.Forms.TextBox
    Friend WithEvents txtConnectorLossOther As System.Windows.Forms.TextBox
    Friend WithEvents lblAttenuation As System.Windows.Forms.Label
    Friend WithEvents lblConnectorLossOther As System.Windows.Forms.Label
    Friend WithEvents txtUncertainty As System.Windows.Forms.TextBox
    Friend WithEvents txtDeviceLoss As System.Windows.Forms.TextBox
    Friend WithEvents txtConnectorLoss As System.Windows.Forms.TextBox
    Friend WithEvents lblUncertainty As System.Windows.Forms.Label
    Friend WithEvents lblDeviceLoss As System.Windows.Forms.Label
    Friend WithEvents lblConnectorLoss As System.Windows.Forms.Label
    Friend WithEvents lblSpliceLoss As System.Windows.Forms.Label
    Friend WithEvents grpPassFailFormula As System.Windows.Forms.GroupBox
    Friend WithEvents txtORLLoss4 As System.Windows.Forms.TextBox
    Friend WithEvents txtORLLoss3 As System.Windows.Forms.TextBox
    Friend WithEvents txtLimitValue3 As System.Windows.Forms.TextBox
    Friend WithEvents txtLimitValue2 As System.Windows.Forms.TextBox
    Friend WithEvents lblORLLoss As System.Windows.Forms.Label
    Friend WithEvents txtORLLoss2 As System.Windows.Forms.TextBox
    Friend WithEvents txtORLLoss1 As System.Windows.Forms.TextBox
    Friend WithEvents lblLimitValue As System.Windows.Forms.Label
    Friend WithEvents txtLimitValue4 As System.Windows.Forms.TextBox
    Friend WithEvents txtLimitValue1 As System.Windows.Forms.TextBox
    Friend WithEvents mpgPassFail As System.Windows.Forms.TabControl
    Friend WithEvents lblPropagation As System.Windows.Forms.Label
    Friend WithEvents lblMaxLength As System.Windows.Forms.Label
    Friend WithEvents cboStandards As System.Windows.Forms.ComboBox
    Friend WithEvents zzzMenuItem8 As System.Windows.Forms.MenuItem
    Friend WithEvents txtPropagation As System.Windows.Forms.TextBox
    Friend WithEvents txtMaxLength As System.Windows.Forms.TextBox
    Friend WithEvents grpCableDetails As System.Windows.Forms.GroupBox
    Friend WithEvents txtDevices As System.Windows.Forms.TextBox
    Friend WithEvents txtSplices As System.Windows.Forms.TextBox
    Friend WithEvents txtConnectors As System.Windows.Forms.TextBox
    Friend WithEvents lblNumofDevides As System.Windows.Forms.Label
    Friend WithEvents lblNumofSplices As System.Windows.Forms.Label
    Friend WithEvents lblNumofConnectors As System.Windows.Forms.Label
    Friend WithEvents txtIssue As System.Windows.Forms.TextBox
    Friend WithEvents lblIssue As System.Windows.Forms.Label
    Friend WithEvents txtAllowedRefConfig As System.Windows.Forms.TextBox
    Friend WithEvents lblAllowedRefConfig As System.Windows.Forms.Label
    Friend WithEvents grpCableParameters As System.Windows.Forms.GroupBox
    Friend WithEvents txtRefMethod As System.Windows.Forms.TextBox
    Friend WithEvents txtConnectorTypeA As System.Windows.Forms.TextBox
    Friend WithEvents txtConnectorTypeB As System.Windows.Forms.TextBox
    Friend WithEvents txtFibreType As System.Windows.Forms.TextBox
    Friend WithEvents lblRefMethod As System.Windows.Forms.Label
    Friend WithEvents lblConnectorTypeA As System.Windows.Forms.Label
    Friend WithEvents lblConnectorTypeB As System.Windows.Forms.Label
    Friend WithEvents lblFibreType As System.Windows.Forms.Label
    Friend WithEvents txtNoFibres As System.Windows.Forms.TextBox
    Friend WithEvents lblNoFibres As System.Windows.Forms.Label
    Friend WithEvents txtFibreID2 As System.Windows.Forms.TextBox
    Friend WithEvents lblFibreID2 As System.Windows.Forms.Label
    Friend WithEvents txtFibreID1 As System.Windows.Forms.TextBox
    Friend WithEvents lblFibreID1 As System.Windows.Forms.Label
    Friend WithEvents txtLength As System.Windows.Forms.TextBox
    Friend WithEvents grpCableDetails2 As System.Windows.Forms.GroupBox
    Friend WithEvents zzzMenuItem9 As System.Windows.Forms.MenuItem
    Friend WithEvents zzzMenuItem10 As System.Windows.Forms.MenuItem
    Friend WithEvents zzzMenuItem11 As System.Windows.Forms.MenuItem
    Friend WithEvents zzzMenuItem12 As System.Windows.Forms.MenuItem
    Friend WithEvents optCustom As System.Windows.Forms.RadioButton
    Friend WithEvents grpStandard As System.Windows.Forms.GroupBox
    Friend WithEvents zzzMenuItem13 As System.Windows.Forms.MenuItem
    Friend WithEvents zzzMenuItem14 As System.Windows.Forms.MenuItem
    Friend WithEvents zzzMenuItem15 As System.Windows.Forms.MenuItem
    Friend WithEvents zzzMenuItem16 As System.Windows.Forms.MenuItem
    Friend WithEvents zzzMenuItem17 As System.Windows.Forms.MenuItem
    Friend WithEvents txtChanLoss4 As System.Windows.Forms.TextBox
    Friend WithEvents txtChanLoss3 As System.Windows.Forms.TextBox
    Friend WithEvents txtChanLoss2 As System.Windows.Forms.TextBox
    Friend WithEvents txtChanLoss1 As System.Windows.Forms.TextBox
    Friend WithEvents lblChanLoss As System.Windows.Forms.Label
    Friend WithEvents grpPassFailFormula2 As System.Windows.Forms.GroupBox
    Friend WithEvents zzzMenuItem18 As System.Windows.Forms.MenuItem
    Friend WithEvents grpPassFailIL As System.Windows.Forms.GroupBox
    Friend WithEvents optWorstCase As System.Windows.Forms.RadioButton
    Friend WithEvents optAverage As System.Windows.Forms.RadioButton
    Friend WithEvents optNoConsecutive As System.Windows.Forms.RadioButton
    Friend WithEvents optConsecutive As System.Windows.Forms.RadioButton
    Friend WithEvents lblFibreID As System.Windows.Forms.Label
    Friend WithEvents chkLength As System.Windows.Forms.CheckBox
    Friend WithEvents lblLength As System.Windows.Forms.Label
    Friend WithEvents zzzMenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents zzzMenuItem4 As System.Windows.Forms.MenuItem
    Friend WithEvents zzzMenuItem19 As System.Windows.Forms.MenuItem
    Friend WithEvents lblCord As System.Windows.Forms.Label
#Region " Windows Form Designer generated code "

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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As ComponentResourceManager = New ComponentResourceManager(GetType(frmPassFailSetup))
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.cmdOK = New System.Windows.Forms.Button
        Me.ContextMenu1 = New System.Windows.Forms.ContextMenu
        Me.zzzMenuItem1 = New System.Windows.Forms.MenuItem
        Me.zzzMenuItem2 = New System.Windows.Forms.MenuItem
        Me.zzzMenuItem3 = New System.Windows.Forms.MenuItem
        Me.zzzMenuItem4 = New System.Windows.Forms.MenuItem
        Me.zzzMenuItem5 = New System.Windows.Forms.MenuItem
        Me.zzzMenuItem7 = New System.Windows.Forms.MenuItem
        Me.zzzMenuItem8 = New System.Windows.Forms.MenuItem
        Me.zzzMenuItem9 = New System.Windows.Forms.MenuItem
        Me.zzzMenuItem10 = New System.Windows.Forms.MenuItem
        Me.zzzMenuItem11 = New System.Windows.Forms.MenuItem
        Me.zzzMenuItem12 = New System.Windows.Forms.MenuItem
        Me.zzzMenuItem13 = New System.Windows.Forms.MenuItem
        Me.zzzMenuItem14 = New System.Windows.Forms.MenuItem
        Me.zzzMenuItem15 = New System.Windows.Forms.MenuItem
        Me.zzzMenuItem16 = New System.Windows.Forms.MenuItem
        Me.zzzMenuItem17 = New System.Windows.Forms.MenuItem
        Me.zzzMenuItem18 = New System.Windows.Forms.MenuItem
        Me.zzzMenuItem19 = New System.Windows.Forms.MenuItem
        Me.cmdPrev = New System.Windows.Forms.Button
        Me.tabPassFail = New System.Windows.Forms.TabPage
        Me.grpPassFailIL = New System.Windows.Forms.GroupBox
        Me.optWorstCase = New System.Windows.Forms.RadioButton
        Me.optAverage = New System.Windows.Forms.RadioButton
        Me.grpCableDetails2 = New System.Windows.Forms.GroupBox
        Me.lblLength = New System.Windows.Forms.Label
        Me.chkLength = New System.Windows.Forms.CheckBox
        Me.txtDevices = New System.Windows.Forms.TextBox
        Me.lblNumofConnectors = New System.Windows.Forms.Label
        Me.lblNumofSplices = New System.Windows.Forms.Label
        Me.txtSplices = New System.Windows.Forms.TextBox
        Me.lblNumofDevides = New System.Windows.Forms.Label
        Me.txtLength = New System.Windows.Forms.TextBox
        Me.txtConnectors = New System.Windows.Forms.TextBox
        Me.grpCableDetails = New System.Windows.Forms.GroupBox
        Me.optNoConsecutive = New System.Windows.Forms.RadioButton
        Me.optConsecutive = New System.Windows.Forms.RadioButton
        Me.lblFibreID = New System.Windows.Forms.Label
        Me.txtFibreID2 = New System.Windows.Forms.TextBox
        Me.lblFibreID2 = New System.Windows.Forms.Label
        Me.txtFibreID1 = New System.Windows.Forms.TextBox
        Me.lblFibreID1 = New System.Windows.Forms.Label
        Me.txtNoFibres = New System.Windows.Forms.TextBox
        Me.lblNoFibres = New System.Windows.Forms.Label
        Me.grpStandardSelection = New System.Windows.Forms.GroupBox
        Me.optCustom = New System.Windows.Forms.RadioButton
        Me.optOtherStandard = New System.Windows.Forms.RadioButton
        Me.optSimpleLimit = New System.Windows.Forms.RadioButton
        Me.optStandard = New System.Windows.Forms.RadioButton
        Me.grpCableParameters = New System.Windows.Forms.GroupBox
        Me.lblCord = New System.Windows.Forms.Label
        Me.txtRefMethod = New System.Windows.Forms.TextBox
        Me.txtConnectorTypeA = New System.Windows.Forms.TextBox
        Me.txtConnectorTypeB = New System.Windows.Forms.TextBox
        Me.txtFibreType = New System.Windows.Forms.TextBox
        Me.lblRefMethod = New System.Windows.Forms.Label
        Me.lblConnectorTypeA = New System.Windows.Forms.Label
        Me.lblConnectorTypeB = New System.Windows.Forms.Label
        Me.lblFibreType = New System.Windows.Forms.Label
        Me.grpStandard = New System.Windows.Forms.GroupBox
        Me.cboStandards = New System.Windows.Forms.ComboBox
        Me.txtPropagation = New System.Windows.Forms.TextBox
        Me.lblMaxLength = New System.Windows.Forms.Label
        Me.txtAllowedRefConfig = New System.Windows.Forms.TextBox
        Me.txtMaxLength = New System.Windows.Forms.TextBox
        Me.lblPropagation = New System.Windows.Forms.Label
        Me.lblIssue = New System.Windows.Forms.Label
        Me.txtIssue = New System.Windows.Forms.TextBox
        Me.lblAllowedRefConfig = New System.Windows.Forms.Label
        Me.grpStdParameters = New System.Windows.Forms.GroupBox
        Me.txtSpliceLoss = New System.Windows.Forms.TextBox
        Me.txtConnectorLossOther = New System.Windows.Forms.TextBox
        Me.lblConnectorLossOther = New System.Windows.Forms.Label
        Me.txtUncertainty = New System.Windows.Forms.TextBox
        Me.txtDeviceLoss = New System.Windows.Forms.TextBox
        Me.txtConnectorLoss = New System.Windows.Forms.TextBox
        Me.lblUncertainty = New System.Windows.Forms.Label
        Me.lblDeviceLoss = New System.Windows.Forms.Label
        Me.lblConnectorLoss = New System.Windows.Forms.Label
        Me.lblSpliceLoss = New System.Windows.Forms.Label
        Me.grpPassFailFormula = New System.Windows.Forms.GroupBox
        Me.txtFibreAttenuation3 = New System.Windows.Forms.TextBox
        Me.lblFibreAtten4 = New System.Windows.Forms.Label
        Me.txtLimitValue3 = New System.Windows.Forms.TextBox
        Me.txtFibreAttenuation2 = New System.Windows.Forms.TextBox
        Me.txtLimitValue2 = New System.Windows.Forms.TextBox
        Me.lblFibreAtten3 = New System.Windows.Forms.Label
        Me.lblFibreAtten2 = New System.Windows.Forms.Label
        Me.lblFibreAtten1 = New System.Windows.Forms.Label
        Me.txtFibreAttenuation4 = New System.Windows.Forms.TextBox
        Me.txtFibreAttenuation1 = New System.Windows.Forms.TextBox
        Me.lblLimitValue = New System.Windows.Forms.Label
        Me.txtLimitValue4 = New System.Windows.Forms.TextBox
        Me.lblAttenuation = New System.Windows.Forms.Label
        Me.txtLimitValue1 = New System.Windows.Forms.TextBox
        Me.grpPassFailFormula2 = New System.Windows.Forms.GroupBox
        Me.lblChanLoss = New System.Windows.Forms.Label
        Me.txtChanLoss4 = New System.Windows.Forms.TextBox
        Me.txtORLLoss1 = New System.Windows.Forms.TextBox
        Me.txtORLLoss4 = New System.Windows.Forms.TextBox
        Me.txtORLLoss2 = New System.Windows.Forms.TextBox
        Me.lblORLLoss = New System.Windows.Forms.Label
        Me.txtChanLoss3 = New System.Windows.Forms.TextBox
        Me.txtChanLoss1 = New System.Windows.Forms.TextBox
        Me.txtORLLoss3 = New System.Windows.Forms.TextBox
        Me.txtChanLoss2 = New System.Windows.Forms.TextBox
        Me.mpgPassFail = New System.Windows.Forms.TabControl
        Me.tabPassFail.SuspendLayout()
        Me.grpPassFailIL.SuspendLayout()
        Me.grpCableDetails2.SuspendLayout()
        Me.grpCableDetails.SuspendLayout()
        Me.grpStandardSelection.SuspendLayout()
        Me.grpCableParameters.SuspendLayout()
        Me.grpStandard.SuspendLayout()
        Me.grpStdParameters.SuspendLayout()
        Me.grpPassFailFormula.SuspendLayout()
        Me.grpPassFailFormula2.SuspendLayout()
        Me.mpgPassFail.SuspendLayout()
        Me.SuspendLayout()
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
        Me.ContextMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.zzzMenuItem1, Me.zzzMenuItem2, Me.zzzMenuItem3, Me.zzzMenuItem4, Me.zzzMenuItem5, Me.zzzMenuItem7, Me.zzzMenuItem8, Me.zzzMenuItem9, Me.zzzMenuItem10, Me.zzzMenuItem11, Me.zzzMenuItem12, Me.zzzMenuItem13, Me.zzzMenuItem14, Me.zzzMenuItem15, Me.zzzMenuItem16, Me.zzzMenuItem17, Me.zzzMenuItem18, Me.zzzMenuItem19})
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
        'zzzMenuItem7
        '
        Me.zzzMenuItem7.Index = 5
        resources.ApplyResources(Me.zzzMenuItem7, "zzzMenuItem7")
        '
        'zzzMenuItem8
        '
        Me.zzzMenuItem8.Index = 6
        resources.ApplyResources(Me.zzzMenuItem8, "zzzMenuItem8")
        '
        'zzzMenuItem9
        '
        Me.zzzMenuItem9.Index = 7
        resources.ApplyResources(Me.zzzMenuItem9, "zzzMenuItem9")
        '
        'zzzMenuItem10
        '
        Me.zzzMenuItem10.Index = 8
        resources.ApplyResources(Me.zzzMenuItem10, "zzzMenuItem10")
        '
        'zzzMenuItem11
        '
        Me.zzzMenuItem11.Index = 9
        resources.ApplyResources(Me.zzzMenuItem11, "zzzMenuItem11")
        '
        'zzzMenuItem12
        '
        Me.zzzMenuItem12.Index = 10
        resources.ApplyResources(Me.zzzMenuItem12, "zzzMenuItem12")
        '
        'zzzMenuItem13
        '
        Me.zzzMenuItem13.Index = 11
        resources.ApplyResources(Me.zzzMenuItem13, "zzzMenuItem13")
        '
        'zzzMenuItem14
        '
        Me.zzzMenuItem14.Index = 12
        resources.ApplyResources(Me.zzzMenuItem14, "zzzMenuItem14")
        '
        'zzzMenuItem15
        '
        Me.zzzMenuItem15.Index = 13
        resources.ApplyResources(Me.zzzMenuItem15, "zzzMenuItem15")
        '
        'zzzMenuItem16
        '
        Me.zzzMenuItem16.Index = 14
        resources.ApplyResources(Me.zzzMenuItem16, "zzzMenuItem16")
        '
        'zzzMenuItem17
        '
        Me.zzzMenuItem17.Index = 15
        resources.ApplyResources(Me.zzzMenuItem17, "zzzMenuItem17")
        '
        'zzzMenuItem18
        '
        Me.zzzMenuItem18.Index = 16
        resources.ApplyResources(Me.zzzMenuItem18, "zzzMenuItem18")
        '
        'zzzMenuItem19
        '
        Me.zzzMenuItem19.Index = 17
        resources.ApplyResources(Me.zzzMenuItem19, "zzzMenuItem19")
        '
        'cmdPrev
        '
        Me.cmdPrev.DialogResult = System.Windows.Forms.DialogResult.Retry
        resources.ApplyResources(Me.cmdPrev, "cmdPrev")
        Me.cmdPrev.Name = "cmdPrev"
        '
        'tabPassFail
        '
        Me.tabPassFail.Controls.AddRange(New System.Windows.Forms.Control() {Me.grpPassFailIL, Me.grpCableDetails2, Me.grpCableDetails, Me.grpStandardSelection, Me.grpCableParameters, Me.grpStandard, Me.grpStdParameters, Me.grpPassFailFormula, Me.grpPassFailFormula2})
        resources.ApplyResources(Me.tabPassFail, "tabPassFail")
        Me.tabPassFail.Name = "tabPassFail"
        Me.tabPassFail.UseVisualStyleBackColor = True
        '
        'grpPassFailIL
        '
        Me.grpPassFailIL.Controls.AddRange(New System.Windows.Forms.Control() {Me.optWorstCase, Me.optAverage})
        resources.ApplyResources(Me.grpPassFailIL, "grpPassFailIL")
        Me.grpPassFailIL.Name = "grpPassFailIL"
        Me.grpPassFailIL.TabStop = False
        '
        'optWorstCase
        '
        resources.ApplyResources(Me.optWorstCase, "optWorstCase")
        Me.optWorstCase.Name = "optWorstCase"
        '
        'optAverage
        '
        resources.ApplyResources(Me.optAverage, "optAverage")
        Me.optAverage.Name = "optAverage"
        '
        'grpCableDetails2
        '
        Me.grpCableDetails2.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblLength, Me.chkLength, Me.txtDevices, Me.lblNumofConnectors, Me.lblNumofSplices, Me.txtSplices, Me.lblNumofDevides, Me.txtLength, Me.txtConnectors})
        resources.ApplyResources(Me.grpCableDetails2, "grpCableDetails2")
        Me.grpCableDetails2.Name = "grpCableDetails2"
        Me.grpCableDetails2.TabStop = False
        '
        'lblLength
        '
        resources.ApplyResources(Me.lblLength, "lblLength")
        Me.lblLength.Name = "lblLength"
        '
        'chkLength
        '
        resources.ApplyResources(Me.chkLength, "chkLength")
        Me.chkLength.Name = "chkLength"
        '
        'txtDevices
        '
        resources.ApplyResources(Me.txtDevices, "txtDevices")
        Me.txtDevices.Name = "txtDevices"
        '
        'lblNumofConnectors
        '
        resources.ApplyResources(Me.lblNumofConnectors, "lblNumofConnectors")
        Me.lblNumofConnectors.Name = "lblNumofConnectors"
        '
        'lblNumofSplices
        '
        resources.ApplyResources(Me.lblNumofSplices, "lblNumofSplices")
        Me.lblNumofSplices.Name = "lblNumofSplices"
        '
        'txtSplices
        '
        resources.ApplyResources(Me.txtSplices, "txtSplices")
        Me.txtSplices.Name = "txtSplices"
        '
        'lblNumofDevides
        '
        resources.ApplyResources(Me.lblNumofDevides, "lblNumofDevides")
        Me.lblNumofDevides.Name = "lblNumofDevides"
        '
        'txtLength
        '
        resources.ApplyResources(Me.txtLength, "txtLength")
        Me.txtLength.Name = "txtLength"
        '
        'txtConnectors
        '
        resources.ApplyResources(Me.txtConnectors, "txtConnectors")
        Me.txtConnectors.Name = "txtConnectors"
        '
        'grpCableDetails
        '
        Me.grpCableDetails.Controls.AddRange(New System.Windows.Forms.Control() {Me.optNoConsecutive, Me.optConsecutive, Me.lblFibreID, Me.txtFibreID2, Me.lblFibreID2, Me.txtFibreID1, Me.lblFibreID1, Me.txtNoFibres, Me.lblNoFibres})
        resources.ApplyResources(Me.grpCableDetails, "grpCableDetails")
        Me.grpCableDetails.Name = "grpCableDetails"
        Me.grpCableDetails.TabStop = False
        '
        'optNoConsecutive
        '
        resources.ApplyResources(Me.optNoConsecutive, "optNoConsecutive")
        Me.optNoConsecutive.Name = "optNoConsecutive"
        '
        'optConsecutive
        '
        resources.ApplyResources(Me.optConsecutive, "optConsecutive")
        Me.optConsecutive.Name = "optConsecutive"
        '
        'lblFibreID
        '
        resources.ApplyResources(Me.lblFibreID, "lblFibreID")
        Me.lblFibreID.Name = "lblFibreID"
        '
        'txtFibreID2
        '
        resources.ApplyResources(Me.txtFibreID2, "txtFibreID2")
        Me.txtFibreID2.Name = "txtFibreID2"
        '
        'lblFibreID2
        '
        resources.ApplyResources(Me.lblFibreID2, "lblFibreID2")
        Me.lblFibreID2.Name = "lblFibreID2"
        '
        'txtFibreID1
        '
        resources.ApplyResources(Me.txtFibreID1, "txtFibreID1")
        Me.txtFibreID1.Name = "txtFibreID1"
        '
        'lblFibreID1
        '
        resources.ApplyResources(Me.lblFibreID1, "lblFibreID1")
        Me.lblFibreID1.Name = "lblFibreID1"
        '
        'txtNoFibres
        '
        resources.ApplyResources(Me.txtNoFibres, "txtNoFibres")
        Me.txtNoFibres.Name = "txtNoFibres"
        '
        'lblNoFibres
        '
        resources.ApplyResources(Me.lblNoFibres, "lblNoFibres")
        Me.lblNoFibres.Name = "lblNoFibres"
        '
        'grpStandardSelection
        '
        Me.grpStandardSelection.Controls.AddRange(New System.Windows.Forms.Control() {Me.optCustom, Me.optOtherStandard, Me.optSimpleLimit, Me.optStandard})
        resources.ApplyResources(Me.grpStandardSelection, "grpStandardSelection")
        Me.grpStandardSelection.Name = "grpStandardSelection"
        Me.grpStandardSelection.TabStop = False
        '
        'optCustom
        '
        resources.ApplyResources(Me.optCustom, "optCustom")
        Me.optCustom.Name = "optCustom"
        '
        'optOtherStandard
        '
        resources.ApplyResources(Me.optOtherStandard, "optOtherStandard")
        Me.optOtherStandard.Name = "optOtherStandard"
        '
        'optSimpleLimit
        '
        resources.ApplyResources(Me.optSimpleLimit, "optSimpleLimit")
        Me.optSimpleLimit.Name = "optSimpleLimit"
        '
        'optStandard
        '
        resources.ApplyResources(Me.optStandard, "optStandard")
        Me.optStandard.Name = "optStandard"
        '
        'grpCableParameters
        '
        Me.grpCableParameters.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblCord, Me.txtRefMethod, Me.txtConnectorTypeA, Me.txtConnectorTypeB, Me.txtFibreType, Me.lblRefMethod, Me.lblConnectorTypeA, Me.lblConnectorTypeB, Me.lblFibreType})
        resources.ApplyResources(Me.grpCableParameters, "grpCableParameters")
        Me.grpCableParameters.Name = "grpCableParameters"
        Me.grpCableParameters.TabStop = False
        '
        'lblCord
        '
        resources.ApplyResources(Me.lblCord, "lblCord")
        Me.lblCord.Name = "lblCord"
        '
        'txtRefMethod
        '
        resources.ApplyResources(Me.txtRefMethod, "txtRefMethod")
        Me.txtRefMethod.Name = "txtRefMethod"
        '
        'txtConnectorTypeA
        '
        resources.ApplyResources(Me.txtConnectorTypeA, "txtConnectorTypeA")
        Me.txtConnectorTypeA.Name = "txtConnectorTypeA"
        '
        'txtConnectorTypeB
        '
        resources.ApplyResources(Me.txtConnectorTypeB, "txtConnectorTypeB")
        Me.txtConnectorTypeB.Name = "txtConnectorTypeB"
        '
        'txtFibreType
        '
        resources.ApplyResources(Me.txtFibreType, "txtFibreType")
        Me.txtFibreType.Name = "txtFibreType"
        '
        'lblRefMethod
        '
        resources.ApplyResources(Me.lblRefMethod, "lblRefMethod")
        Me.lblRefMethod.Name = "lblRefMethod"
        '
        'lblConnectorTypeA
        '
        resources.ApplyResources(Me.lblConnectorTypeA, "lblConnectorTypeA")
        Me.lblConnectorTypeA.Name = "lblConnectorTypeA"
        '
        'lblConnectorTypeB
        '
        resources.ApplyResources(Me.lblConnectorTypeB, "lblConnectorTypeB")
        Me.lblConnectorTypeB.Name = "lblConnectorTypeB"
        '
        'lblFibreType
        '
        resources.ApplyResources(Me.lblFibreType, "lblFibreType")
        Me.lblFibreType.Name = "lblFibreType"
        '
        'grpStandard
        '
        Me.grpStandard.Controls.AddRange(New System.Windows.Forms.Control() {Me.cboStandards, Me.txtPropagation, Me.lblMaxLength, Me.txtAllowedRefConfig, Me.txtMaxLength, Me.lblPropagation, Me.lblIssue, Me.txtIssue, Me.lblAllowedRefConfig})
        resources.ApplyResources(Me.grpStandard, "grpStandard")
        Me.grpStandard.Name = "grpStandard"
        Me.grpStandard.TabStop = False
        '
        'cboStandards
        '
        Me.cboStandards.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.cboStandards, "cboStandards")
        Me.cboStandards.Name = "cboStandards"
        '
        'txtPropagation
        '
        resources.ApplyResources(Me.txtPropagation, "txtPropagation")
        Me.txtPropagation.Name = "txtPropagation"
        Me.txtPropagation.ReadOnly = True
        '
        'lblMaxLength
        '
        resources.ApplyResources(Me.lblMaxLength, "lblMaxLength")
        Me.lblMaxLength.Name = "lblMaxLength"
        '
        'txtAllowedRefConfig
        '
        resources.ApplyResources(Me.txtAllowedRefConfig, "txtAllowedRefConfig")
        Me.txtAllowedRefConfig.Name = "txtAllowedRefConfig"
        Me.txtAllowedRefConfig.ReadOnly = True
        '
        'txtMaxLength
        '
        resources.ApplyResources(Me.txtMaxLength, "txtMaxLength")
        Me.txtMaxLength.Name = "txtMaxLength"
        Me.txtMaxLength.ReadOnly = True
        '
        'lblPropagation
        '
        resources.ApplyResources(Me.lblPropagation, "lblPropagation")
        Me.lblPropagation.Name = "lblPropagation"
        '
        'lblIssue
        '
        resources.ApplyResources(Me.lblIssue, "lblIssue")
        Me.lblIssue.Name = "lblIssue"
        '
        'txtIssue
        '
        resources.ApplyResources(Me.txtIssue, "txtIssue")
        Me.txtIssue.Name = "txtIssue"
        Me.txtIssue.ReadOnly = True
        '
        'lblAllowedRefConfig
        '
        resources.ApplyResources(Me.lblAllowedRefConfig, "lblAllowedRefConfig")
        Me.lblAllowedRefConfig.Name = "lblAllowedRefConfig"
        '
        'grpStdParameters
        '
        Me.grpStdParameters.Controls.AddRange(New System.Windows.Forms.Control() {Me.txtSpliceLoss, Me.txtConnectorLossOther, Me.lblConnectorLossOther, Me.txtUncertainty, Me.txtDeviceLoss, Me.txtConnectorLoss, Me.lblUncertainty, Me.lblDeviceLoss, Me.lblConnectorLoss, Me.lblSpliceLoss})
        resources.ApplyResources(Me.grpStdParameters, "grpStdParameters")
        Me.grpStdParameters.Name = "grpStdParameters"
        Me.grpStdParameters.TabStop = False
        '
        'txtSpliceLoss
        '
        resources.ApplyResources(Me.txtSpliceLoss, "txtSpliceLoss")
        Me.txtSpliceLoss.Name = "txtSpliceLoss"
        Me.txtSpliceLoss.ReadOnly = True
        '
        'txtConnectorLossOther
        '
        resources.ApplyResources(Me.txtConnectorLossOther, "txtConnectorLossOther")
        Me.txtConnectorLossOther.Name = "txtConnectorLossOther"
        Me.txtConnectorLossOther.ReadOnly = True
        '
        'lblConnectorLossOther
        '
        resources.ApplyResources(Me.lblConnectorLossOther, "lblConnectorLossOther")
        Me.lblConnectorLossOther.Name = "lblConnectorLossOther"
        '
        'txtUncertainty
        '
        resources.ApplyResources(Me.txtUncertainty, "txtUncertainty")
        Me.txtUncertainty.Name = "txtUncertainty"
        Me.txtUncertainty.ReadOnly = True
        '
        'txtDeviceLoss
        '
        resources.ApplyResources(Me.txtDeviceLoss, "txtDeviceLoss")
        Me.txtDeviceLoss.Name = "txtDeviceLoss"
        Me.txtDeviceLoss.ReadOnly = True
        '
        'txtConnectorLoss
        '
        resources.ApplyResources(Me.txtConnectorLoss, "txtConnectorLoss")
        Me.txtConnectorLoss.Name = "txtConnectorLoss"
        Me.txtConnectorLoss.ReadOnly = True
        '
        'lblUncertainty
        '
        resources.ApplyResources(Me.lblUncertainty, "lblUncertainty")
        Me.lblUncertainty.Name = "lblUncertainty"
        '
        'lblDeviceLoss
        '
        resources.ApplyResources(Me.lblDeviceLoss, "lblDeviceLoss")
        Me.lblDeviceLoss.Name = "lblDeviceLoss"
        '
        'lblConnectorLoss
        '
        resources.ApplyResources(Me.lblConnectorLoss, "lblConnectorLoss")
        Me.lblConnectorLoss.Name = "lblConnectorLoss"
        '
        'lblSpliceLoss
        '
        resources.ApplyResources(Me.lblSpliceLoss, "lblSpliceLoss")
        Me.lblSpliceLoss.Name = "lblSpliceLoss"
        '
        'grpPassFailFormula
        '
        Me.grpPassFailFormula.Controls.AddRange(New System.Windows.Forms.Control() {Me.txtFibreAttenuation3, Me.lblFibreAtten4, Me.txtLimitValue3, Me.txtFibreAttenuation2, Me.txtLimitValue2, Me.lblFibreAtten3, Me.lblFibreAtten2, Me.lblFibreAtten1, Me.txtFibreAttenuation4, Me.txtFibreAttenuation1, Me.lblLimitValue, Me.txtLimitValue4, Me.lblAttenuation, Me.txtLimitValue1})
        resources.ApplyResources(Me.grpPassFailFormula, "grpPassFailFormula")
        Me.grpPassFailFormula.Name = "grpPassFailFormula"
        Me.grpPassFailFormula.TabStop = False
        '
        'txtFibreAttenuation3
        '
        resources.ApplyResources(Me.txtFibreAttenuation3, "txtFibreAttenuation3")
        Me.txtFibreAttenuation3.Name = "txtFibreAttenuation3"
        Me.txtFibreAttenuation3.ReadOnly = True
        '
        'lblFibreAtten4
        '
        resources.ApplyResources(Me.lblFibreAtten4, "lblFibreAtten4")
        Me.lblFibreAtten4.Name = "lblFibreAtten4"
        '
        'txtLimitValue3
        '
        resources.ApplyResources(Me.txtLimitValue3, "txtLimitValue3")
        Me.txtLimitValue3.Name = "txtLimitValue3"
        '
        'txtFibreAttenuation2
        '
        resources.ApplyResources(Me.txtFibreAttenuation2, "txtFibreAttenuation2")
        Me.txtFibreAttenuation2.Name = "txtFibreAttenuation2"
        Me.txtFibreAttenuation2.ReadOnly = True
        '
        'txtLimitValue2
        '
        resources.ApplyResources(Me.txtLimitValue2, "txtLimitValue2")
        Me.txtLimitValue2.Name = "txtLimitValue2"
        '
        'lblFibreAtten3
        '
        resources.ApplyResources(Me.lblFibreAtten3, "lblFibreAtten3")
        Me.lblFibreAtten3.Name = "lblFibreAtten3"
        '
        'lblFibreAtten2
        '
        resources.ApplyResources(Me.lblFibreAtten2, "lblFibreAtten2")
        Me.lblFibreAtten2.Name = "lblFibreAtten2"
        '
        'lblFibreAtten1
        '
        resources.ApplyResources(Me.lblFibreAtten1, "lblFibreAtten1")
        Me.lblFibreAtten1.Name = "lblFibreAtten1"
        '
        'txtFibreAttenuation4
        '
        resources.ApplyResources(Me.txtFibreAttenuation4, "txtFibreAttenuation4")
        Me.txtFibreAttenuation4.Name = "txtFibreAttenuation4"
        Me.txtFibreAttenuation4.ReadOnly = True
        '
        'txtFibreAttenuation1
        '
        resources.ApplyResources(Me.txtFibreAttenuation1, "txtFibreAttenuation1")
        Me.txtFibreAttenuation1.Name = "txtFibreAttenuation1"
        Me.txtFibreAttenuation1.ReadOnly = True
        '
        'lblLimitValue
        '
        resources.ApplyResources(Me.lblLimitValue, "lblLimitValue")
        Me.lblLimitValue.Name = "lblLimitValue"
        '
        'txtLimitValue4
        '
        resources.ApplyResources(Me.txtLimitValue4, "txtLimitValue4")
        Me.txtLimitValue4.Name = "txtLimitValue4"
        '
        'lblAttenuation
        '
        resources.ApplyResources(Me.lblAttenuation, "lblAttenuation")
        Me.lblAttenuation.Name = "lblAttenuation"
        '
        'txtLimitValue1
        '
        resources.ApplyResources(Me.txtLimitValue1, "txtLimitValue1")
        Me.txtLimitValue1.Name = "txtLimitValue1"
        '
        'grpPassFailFormula2
        '
        Me.grpPassFailFormula2.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblChanLoss, Me.txtChanLoss4, Me.txtORLLoss1, Me.txtORLLoss4, Me.txtORLLoss2, Me.lblORLLoss, Me.txtChanLoss3, Me.txtChanLoss1, Me.txtORLLoss3, Me.txtChanLoss2})
        resources.ApplyResources(Me.grpPassFailFormula2, "grpPassFailFormula2")
        Me.grpPassFailFormula2.Name = "grpPassFailFormula2"
        Me.grpPassFailFormula2.TabStop = False
        '
        'lblChanLoss
        '
        resources.ApplyResources(Me.lblChanLoss, "lblChanLoss")
        Me.lblChanLoss.Name = "lblChanLoss"
        '
        'txtChanLoss4
        '
        resources.ApplyResources(Me.txtChanLoss4, "txtChanLoss4")
        Me.txtChanLoss4.Name = "txtChanLoss4"
        Me.txtChanLoss4.ReadOnly = True
        '
        'txtORLLoss1
        '
        resources.ApplyResources(Me.txtORLLoss1, "txtORLLoss1")
        Me.txtORLLoss1.Name = "txtORLLoss1"
        '
        'txtORLLoss4
        '
        resources.ApplyResources(Me.txtORLLoss4, "txtORLLoss4")
        Me.txtORLLoss4.Name = "txtORLLoss4"
        '
        'txtORLLoss2
        '
        resources.ApplyResources(Me.txtORLLoss2, "txtORLLoss2")
        Me.txtORLLoss2.Name = "txtORLLoss2"
        '
        'lblORLLoss
        '
        resources.ApplyResources(Me.lblORLLoss, "lblORLLoss")
        Me.lblORLLoss.Name = "lblORLLoss"
        '
        'txtChanLoss3
        '
        resources.ApplyResources(Me.txtChanLoss3, "txtChanLoss3")
        Me.txtChanLoss3.Name = "txtChanLoss3"
        Me.txtChanLoss3.ReadOnly = True
        '
        'txtChanLoss1
        '
        resources.ApplyResources(Me.txtChanLoss1, "txtChanLoss1")
        Me.txtChanLoss1.Name = "txtChanLoss1"
        Me.txtChanLoss1.ReadOnly = True
        '
        'txtORLLoss3
        '
        resources.ApplyResources(Me.txtORLLoss3, "txtORLLoss3")
        Me.txtORLLoss3.Name = "txtORLLoss3"
        '
        'txtChanLoss2
        '
        resources.ApplyResources(Me.txtChanLoss2, "txtChanLoss2")
        Me.txtChanLoss2.Name = "txtChanLoss2"
        Me.txtChanLoss2.ReadOnly = True
        '
        'mpgPassFail
        '
        Me.mpgPassFail.Controls.AddRange(New System.Windows.Forms.Control() {Me.tabPassFail})
        resources.ApplyResources(Me.mpgPassFail, "mpgPassFail")
        Me.mpgPassFail.Name = "mpgPassFail"
        Me.mpgPassFail.SelectedIndex = 0
        '
        'frmPassFailSetup
        '
        Me.AcceptButton = Me.cmdOK
        resources.ApplyResources(Me, "$this")
        Me.CancelButton = Me.cmdCancel
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.cmdPrev, Me.cmdCancel, Me.cmdOK, Me.mpgPassFail})
        Me.Name = "frmPassFailSetup"
        Me.tabPassFail.ResumeLayout(False)
        Me.grpPassFailIL.ResumeLayout(False)
        Me.grpCableDetails2.ResumeLayout(False)
        Me.grpCableDetails2.PerformLayout()
        Me.grpCableDetails.ResumeLayout(False)
        Me.grpCableDetails.PerformLayout()
        Me.grpStandardSelection.ResumeLayout(False)
        Me.grpCableParameters.ResumeLayout(False)
        Me.grpCableParameters.PerformLayout()
        Me.grpStandard.ResumeLayout(False)
        Me.grpStandard.PerformLayout()
        Me.grpStdParameters.ResumeLayout(False)
        Me.grpStdParameters.PerformLayout()
        Me.grpPassFailFormula.ResumeLayout(False)
        Me.grpPassFailFormula.PerformLayout()
        Me.grpPassFailFormula2.ResumeLayout(False)
        Me.grpPassFailFormula2.PerformLayout()
        Me.mpgPassFail.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
End Namespace
