Namespace WelsaNix
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLabelSetup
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

    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents cmdApply As System.Windows.Forms.Button
    Friend WithEvents mpgSetup As System.Windows.Forms.TabControl
    Friend WithEvents Page1 As System.Windows.Forms.TabPage
    Friend WithEvents Frame1 As System.Windows.Forms.GroupBox
    Friend WithEvents cboPaperTypes As System.Windows.Forms.ComboBox
    Friend WithEvents chkFineTuning As System.Windows.Forms.CheckBox
    Friend WithEvents cmdNew As System.Windows.Forms.Button
    Friend WithEvents cmdDelete As System.Windows.Forms.Button
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Page4 As System.Windows.Forms.TabPage
    Friend WithEvents Frame5 As System.Windows.Forms.GroupBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents chkFineTuning2 As System.Windows.Forms.CheckBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Page2 As System.Windows.Forms.TabPage
    Friend WithEvents Frame3 As System.Windows.Forms.GroupBox
    Friend WithEvents cboItemNames As System.Windows.Forms.ComboBox
    Friend WithEvents cmdChangeFont As System.Windows.Forms.Button
    Friend WithEvents chkPrintable As System.Windows.Forms.CheckBox
    Friend WithEvents chkNewLine As System.Windows.Forms.CheckBox
    Friend WithEvents txtFontSize As System.Windows.Forms.TextBox
    Friend WithEvents txtFontStyle As System.Windows.Forms.TextBox
    Friend WithEvents txtFontName As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Page3 As System.Windows.Forms.TabPage
    Friend WithEvents cboLossTypes As System.Windows.Forms.ComboBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Frame4 As System.Windows.Forms.GroupBox
    Friend WithEvents txtBatchNumber As System.Windows.Forms.TextBox
    Friend WithEvents txtCompanyLogo As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents cmdPreview As System.Windows.Forms.Button
    Friend WithEvents numLabelsPerRow As System.Windows.Forms.NumericUpDown
    Friend WithEvents numTopMargin As System.Windows.Forms.NumericUpDown
    Friend WithEvents numSideMargin As System.Windows.Forms.NumericUpDown
    Friend WithEvents numPitchH As System.Windows.Forms.NumericUpDown
    Friend WithEvents numPitchV As System.Windows.Forms.NumericUpDown
    Friend WithEvents numWidth As System.Windows.Forms.NumericUpDown
    Friend WithEvents numHeight As System.Windows.Forms.NumericUpDown
    Friend WithEvents txtPitchH As System.Windows.Forms.TextBox
    Friend WithEvents txtPitchV As System.Windows.Forms.TextBox
    Friend WithEvents txtWidth As System.Windows.Forms.TextBox
    Friend WithEvents txtHeight As System.Windows.Forms.TextBox
    Friend WithEvents txtSideMargin As System.Windows.Forms.TextBox
    Friend WithEvents txtTopMargin As System.Windows.Forms.TextBox
    Friend WithEvents ContextMenu1 As System.Windows.Forms.ContextMenu
    Friend WithEvents zzzLabelNames1 As System.Windows.Forms.MenuItem
    Friend WithEvents zzzLabelNames2 As System.Windows.Forms.MenuItem
    Friend WithEvents zzzLabelNames3 As System.Windows.Forms.MenuItem
    Friend WithEvents zzzLabelNames4 As System.Windows.Forms.MenuItem
    Friend WithEvents zzzLabelNames5 As System.Windows.Forms.MenuItem
    Friend WithEvents zzzItemNames1 As System.Windows.Forms.MenuItem
    Friend WithEvents zzzItemNames2 As System.Windows.Forms.MenuItem
    Friend WithEvents zzzItemNames3 As System.Windows.Forms.MenuItem
    Friend WithEvents zzzItemNames4 As System.Windows.Forms.MenuItem
    Friend WithEvents zzzItemNames5 As System.Windows.Forms.MenuItem
    Friend WithEvents zzzItemNames6 As System.Windows.Forms.MenuItem
    Friend WithEvents zzzItemNames7 As System.Windows.Forms.MenuItem
    Friend WithEvents zzzItemNames8 As System.Windows.Forms.MenuItem
    Friend WithEvents zzzLossTypes1 As System.Windows.Forms.MenuItem
    Friend WithEvents zzzLossTypes2 As System.Windows.Forms.MenuItem
    Friend WithEvents zzzLossTypes3 As System.Windows.Forms.MenuItem
    Friend WithEvents zzzLabelFormat1 As System.Windows.Forms.MenuItem
    Friend WithEvents zzzLabelFormat2 As System.Windows.Forms.MenuItem
    Friend WithEvents FontDialog1 As System.Windows.Forms.FontDialog

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmLabelSetup))
        Me.cmdClose = New System.Windows.Forms.Button
        Me.cmdApply = New System.Windows.Forms.Button
        Me.mpgSetup = New System.Windows.Forms.TabControl
        Me.Page1 = New System.Windows.Forms.TabPage
        Me.Frame1 = New System.Windows.Forms.GroupBox
        Me.txtSideMargin = New System.Windows.Forms.TextBox
        Me.txtTopMargin = New System.Windows.Forms.TextBox
        Me.numSideMargin = New System.Windows.Forms.NumericUpDown
        Me.numTopMargin = New System.Windows.Forms.NumericUpDown
        Me.numLabelsPerRow = New System.Windows.Forms.NumericUpDown
        Me.cboPaperTypes = New System.Windows.Forms.ComboBox
        Me.chkFineTuning = New System.Windows.Forms.CheckBox
        Me.cmdNew = New System.Windows.Forms.Button
        Me.cmdDelete = New System.Windows.Forms.Button
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label11 = New System.Windows.Forms.Label
        Me.Page4 = New System.Windows.Forms.TabPage
        Me.Frame5 = New System.Windows.Forms.GroupBox
        Me.txtHeight = New System.Windows.Forms.TextBox
        Me.txtWidth = New System.Windows.Forms.TextBox
        Me.txtPitchV = New System.Windows.Forms.TextBox
        Me.txtPitchH = New System.Windows.Forms.TextBox
        Me.numHeight = New System.Windows.Forms.NumericUpDown
        Me.numWidth = New System.Windows.Forms.NumericUpDown
        Me.numPitchV = New System.Windows.Forms.NumericUpDown
        Me.numPitchH = New System.Windows.Forms.NumericUpDown
        Me.Label13 = New System.Windows.Forms.Label
        Me.chkFineTuning2 = New System.Windows.Forms.CheckBox
        Me.Label15 = New System.Windows.Forms.Label
        Me.Label14 = New System.Windows.Forms.Label
        Me.Label16 = New System.Windows.Forms.Label
        Me.Page2 = New System.Windows.Forms.TabPage
        Me.Frame3 = New System.Windows.Forms.GroupBox
        Me.cboItemNames = New System.Windows.Forms.ComboBox
        Me.cmdChangeFont = New System.Windows.Forms.Button
        Me.chkPrintable = New System.Windows.Forms.CheckBox
        Me.chkNewLine = New System.Windows.Forms.CheckBox
        Me.txtFontSize = New System.Windows.Forms.TextBox
        Me.txtFontStyle = New System.Windows.Forms.TextBox
        Me.txtFontName = New System.Windows.Forms.TextBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.Page3 = New System.Windows.Forms.TabPage
        Me.cboLossTypes = New System.Windows.Forms.ComboBox
        Me.Label12 = New System.Windows.Forms.Label
        Me.Frame4 = New System.Windows.Forms.GroupBox
        Me.txtBatchNumber = New System.Windows.Forms.TextBox
        Me.txtCompanyLogo = New System.Windows.Forms.TextBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.cmdPreview = New System.Windows.Forms.Button
        Me.ContextMenu1 = New System.Windows.Forms.ContextMenu
        Me.zzzLabelNames1 = New System.Windows.Forms.MenuItem
        Me.zzzLabelNames2 = New System.Windows.Forms.MenuItem
        Me.zzzLabelNames3 = New System.Windows.Forms.MenuItem
        Me.zzzLabelNames4 = New System.Windows.Forms.MenuItem
        Me.zzzLabelNames5 = New System.Windows.Forms.MenuItem
        Me.zzzItemNames1 = New System.Windows.Forms.MenuItem
        Me.zzzItemNames2 = New System.Windows.Forms.MenuItem
        Me.zzzItemNames3 = New System.Windows.Forms.MenuItem
        Me.zzzItemNames4 = New System.Windows.Forms.MenuItem
        Me.zzzItemNames5 = New System.Windows.Forms.MenuItem
        Me.zzzItemNames6 = New System.Windows.Forms.MenuItem
        Me.zzzItemNames7 = New System.Windows.Forms.MenuItem
        Me.zzzItemNames8 = New System.Windows.Forms.MenuItem
        Me.zzzLossTypes1 = New System.Windows.Forms.MenuItem
        Me.zzzLossTypes2 = New System.Windows.Forms.MenuItem
        Me.zzzLossTypes3 = New System.Windows.Forms.MenuItem
        Me.zzzLabelFormat1 = New System.Windows.Forms.MenuItem
        Me.zzzLabelFormat2 = New System.Windows.Forms.MenuItem
        Me.FontDialog1 = New System.Windows.Forms.FontDialog
        Me.mpgSetup.SuspendLayout()
        Me.Page1.SuspendLayout()
        Me.Frame1.SuspendLayout()
        CType(Me.numSideMargin, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numTopMargin, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numLabelsPerRow, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Page4.SuspendLayout()
        Me.Frame5.SuspendLayout()
        CType(Me.numHeight, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numWidth, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numPitchV, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numPitchH, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Page2.SuspendLayout()
        Me.Frame3.SuspendLayout()
        Me.Page3.SuspendLayout()
        Me.Frame4.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdClose
        '
        Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        resources.ApplyResources(Me.cmdClose, "cmdClose")
        Me.cmdClose.Name = "cmdClose"
        '
        'cmdApply
        '
        Me.cmdApply.DialogResult = System.Windows.Forms.DialogResult.OK
        resources.ApplyResources(Me.cmdApply, "cmdApply")
        Me.cmdApply.Name = "cmdApply"
        '
        'mpgSetup
        '
        Me.mpgSetup.Controls.Add(Me.Page1)
        Me.mpgSetup.Controls.Add(Me.Page4)
        Me.mpgSetup.Controls.Add(Me.Page2)
        Me.mpgSetup.Controls.Add(Me.Page3)
        resources.ApplyResources(Me.mpgSetup, "mpgSetup")
        Me.mpgSetup.Name = "mpgSetup"
        Me.mpgSetup.SelectedIndex = 0
        '
        'Page1
        '
        Me.Page1.Controls.Add(Me.Frame1)
        resources.ApplyResources(Me.Page1, "Page1")
        Me.Page1.Name = "Page1"
        '
        'Frame1
        '
        Me.Frame1.Controls.Add(Me.txtSideMargin)
        Me.Frame1.Controls.Add(Me.txtTopMargin)
        Me.Frame1.Controls.Add(Me.numSideMargin)
        Me.Frame1.Controls.Add(Me.numTopMargin)
        Me.Frame1.Controls.Add(Me.numLabelsPerRow)
        Me.Frame1.Controls.Add(Me.cboPaperTypes)
        Me.Frame1.Controls.Add(Me.chkFineTuning)
        Me.Frame1.Controls.Add(Me.cmdNew)
        Me.Frame1.Controls.Add(Me.cmdDelete)
        Me.Frame1.Controls.Add(Me.Label4)
        Me.Frame1.Controls.Add(Me.Label3)
        Me.Frame1.Controls.Add(Me.Label1)
        Me.Frame1.Controls.Add(Me.Label11)
        resources.ApplyResources(Me.Frame1, "Frame1")
        Me.Frame1.Name = "Frame1"
        Me.Frame1.TabStop = False
        '
        'txtSideMargin
        '
        resources.ApplyResources(Me.txtSideMargin, "txtSideMargin")
        Me.txtSideMargin.Name = "txtSideMargin"
        '
        'txtTopMargin
        '
        resources.ApplyResources(Me.txtTopMargin, "txtTopMargin")
        Me.txtTopMargin.Name = "txtTopMargin"
        '
        'numSideMargin
        '
        resources.ApplyResources(Me.numSideMargin, "numSideMargin")
        Me.numSideMargin.Maximum = New Decimal(New Integer() {200, 0, 0, 0})
        Me.numSideMargin.Name = "numSideMargin"
        '
        'numTopMargin
        '
        resources.ApplyResources(Me.numTopMargin, "numTopMargin")
        Me.numTopMargin.Maximum = New Decimal(New Integer() {200, 0, 0, 0})
        Me.numTopMargin.Name = "numTopMargin"
        '
        'numLabelsPerRow
        '
        resources.ApplyResources(Me.numLabelsPerRow, "numLabelsPerRow")
        Me.numLabelsPerRow.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.numLabelsPerRow.Name = "numLabelsPerRow"
        '
        'cboPaperTypes
        '
        resources.ApplyResources(Me.cboPaperTypes, "cboPaperTypes")
        Me.cboPaperTypes.Name = "cboPaperTypes"
        '
        'chkFineTuning
        '
        resources.ApplyResources(Me.chkFineTuning, "chkFineTuning")
        Me.chkFineTuning.Name = "chkFineTuning"
        '
        'cmdNew
        '
        resources.ApplyResources(Me.cmdNew, "cmdNew")
        Me.cmdNew.Name = "cmdNew"
        '
        'cmdDelete
        '
        resources.ApplyResources(Me.cmdDelete, "cmdDelete")
        Me.cmdDelete.Name = "cmdDelete"
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'Label11
        '
        resources.ApplyResources(Me.Label11, "Label11")
        Me.Label11.Name = "Label11"
        '
        'Page4
        '
        Me.Page4.Controls.Add(Me.Frame5)
        resources.ApplyResources(Me.Page4, "Page4")
        Me.Page4.Name = "Page4"
        '
        'Frame5
        '
        Me.Frame5.Controls.Add(Me.txtHeight)
        Me.Frame5.Controls.Add(Me.txtWidth)
        Me.Frame5.Controls.Add(Me.txtPitchV)
        Me.Frame5.Controls.Add(Me.txtPitchH)
        Me.Frame5.Controls.Add(Me.numHeight)
        Me.Frame5.Controls.Add(Me.numWidth)
        Me.Frame5.Controls.Add(Me.numPitchV)
        Me.Frame5.Controls.Add(Me.numPitchH)
        Me.Frame5.Controls.Add(Me.Label13)
        Me.Frame5.Controls.Add(Me.chkFineTuning2)
        Me.Frame5.Controls.Add(Me.Label15)
        Me.Frame5.Controls.Add(Me.Label14)
        Me.Frame5.Controls.Add(Me.Label16)
        resources.ApplyResources(Me.Frame5, "Frame5")
        Me.Frame5.Name = "Frame5"
        Me.Frame5.TabStop = False
        '
        'txtHeight
        '
        resources.ApplyResources(Me.txtHeight, "txtHeight")
        Me.txtHeight.Name = "txtHeight"
        '
        'txtWidth
        '
        resources.ApplyResources(Me.txtWidth, "txtWidth")
        Me.txtWidth.Name = "txtWidth"
        '
        'txtPitchV
        '
        resources.ApplyResources(Me.txtPitchV, "txtPitchV")
        Me.txtPitchV.Name = "txtPitchV"
        '
        'txtPitchH
        '
        resources.ApplyResources(Me.txtPitchH, "txtPitchH")
        Me.txtPitchH.Name = "txtPitchH"
        '
        'numHeight
        '
        resources.ApplyResources(Me.numHeight, "numHeight")
        Me.numHeight.Maximum = New Decimal(New Integer() {500, 0, 0, 0})
        Me.numHeight.Name = "numHeight"
        '
        'numWidth
        '
        resources.ApplyResources(Me.numWidth, "numWidth")
        Me.numWidth.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.numWidth.Name = "numWidth"
        '
        'numPitchV
        '
        resources.ApplyResources(Me.numPitchV, "numPitchV")
        Me.numPitchV.Maximum = New Decimal(New Integer() {500, 0, 0, 0})
        Me.numPitchV.Name = "numPitchV"
        '
        'numPitchH
        '
        resources.ApplyResources(Me.numPitchH, "numPitchH")
        Me.numPitchH.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.numPitchH.Name = "numPitchH"
        '
        'Label13
        '
        resources.ApplyResources(Me.Label13, "Label13")
        Me.Label13.Name = "Label13"
        '
        'chkFineTuning2
        '
        resources.ApplyResources(Me.chkFineTuning2, "chkFineTuning2")
        Me.chkFineTuning2.Name = "chkFineTuning2"
        '
        'Label15
        '
        resources.ApplyResources(Me.Label15, "Label15")
        Me.Label15.Name = "Label15"
        '
        'Label14
        '
        resources.ApplyResources(Me.Label14, "Label14")
        Me.Label14.Name = "Label14"
        '
        'Label16
        '
        resources.ApplyResources(Me.Label16, "Label16")
        Me.Label16.Name = "Label16"
        '
        'Page2
        '
        Me.Page2.Controls.Add(Me.Frame3)
        resources.ApplyResources(Me.Page2, "Page2")
        Me.Page2.Name = "Page2"
        '
        'Frame3
        '
        Me.Frame3.Controls.Add(Me.cboItemNames)
        Me.Frame3.Controls.Add(Me.cmdChangeFont)
        Me.Frame3.Controls.Add(Me.chkPrintable)
        Me.Frame3.Controls.Add(Me.chkNewLine)
        Me.Frame3.Controls.Add(Me.txtFontSize)
        Me.Frame3.Controls.Add(Me.txtFontStyle)
        Me.Frame3.Controls.Add(Me.txtFontName)
        Me.Frame3.Controls.Add(Me.Label9)
        Me.Frame3.Controls.Add(Me.Label8)
        Me.Frame3.Controls.Add(Me.Label2)
        Me.Frame3.Controls.Add(Me.Label10)
        resources.ApplyResources(Me.Frame3, "Frame3")
        Me.Frame3.Name = "Frame3"
        Me.Frame3.TabStop = False
        '
        'cboItemNames
        '
        resources.ApplyResources(Me.cboItemNames, "cboItemNames")
        Me.cboItemNames.Name = "cboItemNames"
        '
        'cmdChangeFont
        '
        resources.ApplyResources(Me.cmdChangeFont, "cmdChangeFont")
        Me.cmdChangeFont.Name = "cmdChangeFont"
        '
        'chkPrintable
        '
        resources.ApplyResources(Me.chkPrintable, "chkPrintable")
        Me.chkPrintable.Name = "chkPrintable"
        '
        'chkNewLine
        '
        resources.ApplyResources(Me.chkNewLine, "chkNewLine")
        Me.chkNewLine.Name = "chkNewLine"
        '
        'txtFontSize
        '
        resources.ApplyResources(Me.txtFontSize, "txtFontSize")
        Me.txtFontSize.Name = "txtFontSize"
        Me.txtFontSize.ReadOnly = True
        '
        'txtFontStyle
        '
        resources.ApplyResources(Me.txtFontStyle, "txtFontStyle")
        Me.txtFontStyle.Name = "txtFontStyle"
        Me.txtFontStyle.ReadOnly = True
        '
        'txtFontName
        '
        resources.ApplyResources(Me.txtFontName, "txtFontName")
        Me.txtFontName.Name = "txtFontName"
        Me.txtFontName.ReadOnly = True
        '
        'Label9
        '
        resources.ApplyResources(Me.Label9, "Label9")
        Me.Label9.Name = "Label9"
        '
        'Label8
        '
        resources.ApplyResources(Me.Label8, "Label8")
        Me.Label8.Name = "Label8"
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'Label10
        '
        resources.ApplyResources(Me.Label10, "Label10")
        Me.Label10.Name = "Label10"
        '
        'Page3
        '
        Me.Page3.Controls.Add(Me.cboLossTypes)
        Me.Page3.Controls.Add(Me.Label12)
        Me.Page3.Controls.Add(Me.Frame4)
        resources.ApplyResources(Me.Page3, "Page3")
        Me.Page3.Name = "Page3"
        '
        'cboLossTypes
        '
        resources.ApplyResources(Me.cboLossTypes, "cboLossTypes")
        Me.cboLossTypes.Name = "cboLossTypes"
        '
        'Label12
        '
        resources.ApplyResources(Me.Label12, "Label12")
        Me.Label12.Name = "Label12"
        '
        'Frame4
        '
        Me.Frame4.Controls.Add(Me.txtBatchNumber)
        Me.Frame4.Controls.Add(Me.txtCompanyLogo)
        Me.Frame4.Controls.Add(Me.Label6)
        Me.Frame4.Controls.Add(Me.Label7)
        resources.ApplyResources(Me.Frame4, "Frame4")
        Me.Frame4.Name = "Frame4"
        Me.Frame4.TabStop = False
        '
        'txtBatchNumber
        '
        resources.ApplyResources(Me.txtBatchNumber, "txtBatchNumber")
        Me.txtBatchNumber.Name = "txtBatchNumber"
        '
        'txtCompanyLogo
        '
        resources.ApplyResources(Me.txtCompanyLogo, "txtCompanyLogo")
        Me.txtCompanyLogo.Name = "txtCompanyLogo"
        '
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.Name = "Label6"
        '
        'Label7
        '
        resources.ApplyResources(Me.Label7, "Label7")
        Me.Label7.Name = "Label7"
        '
        'cmdPreview
        '
        resources.ApplyResources(Me.cmdPreview, "cmdPreview")
        Me.cmdPreview.Name = "cmdPreview"
        '
        'ContextMenu1
        '
        Me.ContextMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.zzzLabelNames1, Me.zzzLabelNames2, Me.zzzLabelNames3, Me.zzzLabelNames4, Me.zzzLabelNames5, Me.zzzItemNames1, Me.zzzItemNames2, Me.zzzItemNames3, Me.zzzItemNames4, Me.zzzItemNames5, Me.zzzItemNames6, Me.zzzItemNames7, Me.zzzItemNames8, Me.zzzLossTypes1, Me.zzzLossTypes2, Me.zzzLossTypes3, Me.zzzLabelFormat1, Me.zzzLabelFormat2})
        '
        'zzzLabelNames1
        '
        Me.zzzLabelNames1.Index = 0
        resources.ApplyResources(Me.zzzLabelNames1, "zzzLabelNames1")
        '
        'zzzLabelNames2
        '
        Me.zzzLabelNames2.Index = 1
        resources.ApplyResources(Me.zzzLabelNames2, "zzzLabelNames2")
        '
        'zzzLabelNames3
        '
        Me.zzzLabelNames3.Index = 2
        resources.ApplyResources(Me.zzzLabelNames3, "zzzLabelNames3")
        '
        'zzzLabelNames4
        '
        Me.zzzLabelNames4.Index = 3
        resources.ApplyResources(Me.zzzLabelNames4, "zzzLabelNames4")
        '
        'zzzLabelNames5
        '
        Me.zzzLabelNames5.Index = 4
        resources.ApplyResources(Me.zzzLabelNames5, "zzzLabelNames5")
        '
        'zzzItemNames1
        '
        Me.zzzItemNames1.Index = 5
        resources.ApplyResources(Me.zzzItemNames1, "zzzItemNames1")
        '
        'zzzItemNames2
        '
        Me.zzzItemNames2.Index = 6
        resources.ApplyResources(Me.zzzItemNames2, "zzzItemNames2")
        '
        'zzzItemNames3
        '
        Me.zzzItemNames3.Index = 7
        resources.ApplyResources(Me.zzzItemNames3, "zzzItemNames3")
        '
        'zzzItemNames4
        '
        Me.zzzItemNames4.Index = 8
        resources.ApplyResources(Me.zzzItemNames4, "zzzItemNames4")
        '
        'zzzItemNames5
        '
        Me.zzzItemNames5.Index = 9
        resources.ApplyResources(Me.zzzItemNames5, "zzzItemNames5")
        '
        'zzzItemNames6
        '
        Me.zzzItemNames6.Index = 10
        resources.ApplyResources(Me.zzzItemNames6, "zzzItemNames6")
        '
        'zzzItemNames7
        '
        Me.zzzItemNames7.Index = 11
        resources.ApplyResources(Me.zzzItemNames7, "zzzItemNames7")
        '
        'zzzItemNames8
        '
        Me.zzzItemNames8.Index = 12
        resources.ApplyResources(Me.zzzItemNames8, "zzzItemNames8")
        '
        'zzzLossTypes1
        '
        Me.zzzLossTypes1.Index = 13
        resources.ApplyResources(Me.zzzLossTypes1, "zzzLossTypes1")
        '
        'zzzLossTypes2
        '
        Me.zzzLossTypes2.Index = 14
        resources.ApplyResources(Me.zzzLossTypes2, "zzzLossTypes2")
        '
        'zzzLossTypes3
        '
        Me.zzzLossTypes3.Index = 15
        resources.ApplyResources(Me.zzzLossTypes3, "zzzLossTypes3")
        '
        'zzzLabelFormat1
        '
        Me.zzzLabelFormat1.Index = 16
        resources.ApplyResources(Me.zzzLabelFormat1, "zzzLabelFormat1")
        '
        'zzzLabelFormat2
        '
        Me.zzzLabelFormat2.Index = 17
        resources.ApplyResources(Me.zzzLabelFormat2, "zzzLabelFormat2")
        '
        'frmLabelSetup
        '
        Me.AcceptButton = Me.cmdApply
        resources.ApplyResources(Me, "$this")
        Me.CancelButton = Me.cmdClose
        Me.Controls.Add(Me.cmdPreview)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.cmdApply)
        Me.Controls.Add(Me.mpgSetup)
        Me.Name = "frmLabelSetup"
        Me.mpgSetup.ResumeLayout(False)
        Me.Page1.ResumeLayout(False)
        Me.Frame1.ResumeLayout(False)
        Me.Frame1.PerformLayout()
        CType(Me.numSideMargin, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numTopMargin, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numLabelsPerRow, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Page4.ResumeLayout(False)
        Me.Frame5.ResumeLayout(False)
        Me.Frame5.PerformLayout()
        CType(Me.numHeight, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numWidth, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numPitchV, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numPitchH, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Page2.ResumeLayout(False)
        Me.Frame3.ResumeLayout(False)
        Me.Frame3.PerformLayout()
        Me.Page3.ResumeLayout(False)
        Me.Frame4.ResumeLayout(False)
        Me.Frame4.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
