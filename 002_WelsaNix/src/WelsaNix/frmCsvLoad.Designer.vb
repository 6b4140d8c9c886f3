Namespace WelsaNix
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCsvLoad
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

    Friend WithEvents mpgSections As System.Windows.Forms.TabControl
    Friend WithEvents Download As System.Windows.Forms.TabPage
    Friend WithEvents fraToSpreadsheet As System.Windows.Forms.GroupBox
    Friend WithEvents ContextMenu1 As System.Windows.Forms.ContextMenu
    Friend WithEvents zzzCsvLoadParas1 As System.Windows.Forms.MenuItem
    Friend WithEvents zzzCsvLoadParas2 As System.Windows.Forms.MenuItem
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCsvLoad))
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.mpgSections = New System.Windows.Forms.TabControl()
        Me.Download = New System.Windows.Forms.TabPage()
        Me.chkMappingSwap = New System.Windows.Forms.CheckBox()
        Me.fraDataToLoadD = New System.Windows.Forms.GroupBox()
        Me.chkORLatB = New System.Windows.Forms.CheckBox()
        Me.chkORLatA = New System.Windows.Forms.CheckBox()
        Me.chkSelectB2A = New System.Windows.Forms.CheckBox()
        Me.chkSelectA2B = New System.Windows.Forms.CheckBox()
        Me.fraOverwrite = New System.Windows.Forms.GroupBox()
        Me.optNoOverwrite = New System.Windows.Forms.RadioButton()
        Me.optOverwrite = New System.Windows.Forms.RadioButton()
        Me.lblOverwrite = New System.Windows.Forms.Label()
        Me.fraToSpreadsheet = New System.Windows.Forms.GroupBox()
        Me.txtFibreStart = New System.Windows.Forms.TextBox()
        Me.txtTestedFibres = New System.Windows.Forms.TextBox()
        Me.lblStartFibre = New System.Windows.Forms.Label()
        Me.lblNoFibre = New System.Windows.Forms.Label()
        Me.fraFromMemory = New System.Windows.Forms.GroupBox()
        Me.txtCsvStart = New System.Windows.Forms.TextBox()
        Me.lblMemoryStart = New System.Windows.Forms.Label()
        Me.txtCsvCount = New System.Windows.Forms.TextBox()
        Me.lblMaxMemory = New System.Windows.Forms.Label()
        Me.lblLembda4 = New System.Windows.Forms.Label()
        Me.lblLembda3 = New System.Windows.Forms.Label()
        Me.txtLambda4 = New System.Windows.Forms.TextBox()
        Me.chkSelect4 = New System.Windows.Forms.CheckBox()
        Me.chkSelect3 = New System.Windows.Forms.CheckBox()
        Me.txtLambda3 = New System.Windows.Forms.TextBox()
        Me.lblSelectWavelenth = New System.Windows.Forms.Label()
        Me.txtCsvType = New System.Windows.Forms.TextBox()
        Me.lblLembda2 = New System.Windows.Forms.Label()
        Me.lblLembda1 = New System.Windows.Forms.Label()
        Me.txtLambda2 = New System.Windows.Forms.TextBox()
        Me.chkSelect2 = New System.Windows.Forms.CheckBox()
        Me.chkSelect1 = New System.Windows.Forms.CheckBox()
        Me.txtLambda1 = New System.Windows.Forms.TextBox()
        Me.lblStartMemory = New System.Windows.Forms.Label()
        Me.lblMemoryType = New System.Windows.Forms.Label()
        Me.ContextMenu1 = New System.Windows.Forms.ContextMenu()
        Me.zzzCsvLoadParas1 = New System.Windows.Forms.MenuItem()
        Me.zzzCsvLoadParas2 = New System.Windows.Forms.MenuItem()
        Me.zzzCsvLoadCheck1 = New System.Windows.Forms.MenuItem()
        Me.zzzCsvLoadCheck2 = New System.Windows.Forms.MenuItem()
        Me.zzzCsvLoadCheck3 = New System.Windows.Forms.MenuItem()
        Me.zzzCsvLoadCheck4 = New System.Windows.Forms.MenuItem()
        Me.zzzDataType1 = New System.Windows.Forms.MenuItem()
        Me.zzzDataType2 = New System.Windows.Forms.MenuItem()
        Me.zzzDataType3 = New System.Windows.Forms.MenuItem()
        Me.zzzDataType4 = New System.Windows.Forms.MenuItem()
        Me.zzzDataType5 = New System.Windows.Forms.MenuItem()
        Me.fraSwapLoad = New System.Windows.Forms.GroupBox()
        Me.mpgSections.SuspendLayout()
        Me.Download.SuspendLayout()
        Me.fraDataToLoadD.SuspendLayout()
        Me.fraOverwrite.SuspendLayout()
        Me.fraToSpreadsheet.SuspendLayout()
        Me.fraFromMemory.SuspendLayout()
        Me.fraSwapLoad.SuspendLayout()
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
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        resources.ApplyResources(Me.cmdOK, "cmdOK")
        Me.cmdOK.Name = "cmdOK"
        '
        'mpgSections
        '
        Me.mpgSections.Controls.Add(Me.Download)
        resources.ApplyResources(Me.mpgSections, "mpgSections")
        Me.mpgSections.Name = "mpgSections"
        Me.mpgSections.SelectedIndex = 0
        '
        'Download
        '
        Me.Download.Controls.Add(Me.fraDataToLoadD)
        Me.Download.Controls.Add(Me.fraOverwrite)
        Me.Download.Controls.Add(Me.fraToSpreadsheet)
        Me.Download.Controls.Add(Me.fraFromMemory)
        Me.Download.Controls.Add(Me.fraSwapLoad)
        resources.ApplyResources(Me.Download, "Download")
        Me.Download.Name = "Download"
        '
        'chkMappingSwap
        '
        resources.ApplyResources(Me.chkMappingSwap, "chkMappingSwap")
        Me.chkMappingSwap.Name = "chkMappingSwap"
        '
        'fraDataToLoadD
        '
        Me.fraDataToLoadD.Controls.Add(Me.chkORLatB)
        Me.fraDataToLoadD.Controls.Add(Me.chkORLatA)
        Me.fraDataToLoadD.Controls.Add(Me.chkSelectB2A)
        Me.fraDataToLoadD.Controls.Add(Me.chkSelectA2B)
        resources.ApplyResources(Me.fraDataToLoadD, "fraDataToLoadD")
        Me.fraDataToLoadD.Name = "fraDataToLoadD"
        Me.fraDataToLoadD.TabStop = False
        '
        'chkORLatB
        '
        resources.ApplyResources(Me.chkORLatB, "chkORLatB")
        Me.chkORLatB.Name = "chkORLatB"
        '
        'chkORLatA
        '
        resources.ApplyResources(Me.chkORLatA, "chkORLatA")
        Me.chkORLatA.Name = "chkORLatA"
        '
        'chkSelectB2A
        '
        Me.chkSelectB2A.Checked = True
        Me.chkSelectB2A.CheckState = System.Windows.Forms.CheckState.Checked
        resources.ApplyResources(Me.chkSelectB2A, "chkSelectB2A")
        Me.chkSelectB2A.Name = "chkSelectB2A"
        '
        'chkSelectA2B
        '
        Me.chkSelectA2B.Checked = True
        Me.chkSelectA2B.CheckState = System.Windows.Forms.CheckState.Checked
        resources.ApplyResources(Me.chkSelectA2B, "chkSelectA2B")
        Me.chkSelectA2B.Name = "chkSelectA2B"
        '
        'fraOverwrite
        '
        Me.fraOverwrite.Controls.Add(Me.optNoOverwrite)
        Me.fraOverwrite.Controls.Add(Me.optOverwrite)
        Me.fraOverwrite.Controls.Add(Me.lblOverwrite)
        resources.ApplyResources(Me.fraOverwrite, "fraOverwrite")
        Me.fraOverwrite.Name = "fraOverwrite"
        Me.fraOverwrite.TabStop = False
        '
        'optNoOverwrite
        '
        Me.optNoOverwrite.Checked = True
        resources.ApplyResources(Me.optNoOverwrite, "optNoOverwrite")
        Me.optNoOverwrite.Name = "optNoOverwrite"
        Me.optNoOverwrite.TabStop = True
        '
        'optOverwrite
        '
        resources.ApplyResources(Me.optOverwrite, "optOverwrite")
        Me.optOverwrite.Name = "optOverwrite"
        '
        'lblOverwrite
        '
        resources.ApplyResources(Me.lblOverwrite, "lblOverwrite")
        Me.lblOverwrite.Name = "lblOverwrite"
        '
        'fraToSpreadsheet
        '
        Me.fraToSpreadsheet.Controls.Add(Me.txtFibreStart)
        Me.fraToSpreadsheet.Controls.Add(Me.txtTestedFibres)
        Me.fraToSpreadsheet.Controls.Add(Me.lblStartFibre)
        Me.fraToSpreadsheet.Controls.Add(Me.lblNoFibre)
        resources.ApplyResources(Me.fraToSpreadsheet, "fraToSpreadsheet")
        Me.fraToSpreadsheet.Name = "fraToSpreadsheet"
        Me.fraToSpreadsheet.TabStop = False
        '
        'txtFibreStart
        '
        resources.ApplyResources(Me.txtFibreStart, "txtFibreStart")
        Me.txtFibreStart.Name = "txtFibreStart"
        '
        'txtTestedFibres
        '
        resources.ApplyResources(Me.txtTestedFibres, "txtTestedFibres")
        Me.txtTestedFibres.Name = "txtTestedFibres"
        '
        'lblStartFibre
        '
        resources.ApplyResources(Me.lblStartFibre, "lblStartFibre")
        Me.lblStartFibre.Name = "lblStartFibre"
        '
        'lblNoFibre
        '
        resources.ApplyResources(Me.lblNoFibre, "lblNoFibre")
        Me.lblNoFibre.Name = "lblNoFibre"
        '
        'fraFromMemory
        '
        Me.fraFromMemory.Controls.Add(Me.txtCsvStart)
        Me.fraFromMemory.Controls.Add(Me.lblMemoryStart)
        Me.fraFromMemory.Controls.Add(Me.txtCsvCount)
        Me.fraFromMemory.Controls.Add(Me.lblMaxMemory)
        Me.fraFromMemory.Controls.Add(Me.lblLembda4)
        Me.fraFromMemory.Controls.Add(Me.lblLembda3)
        Me.fraFromMemory.Controls.Add(Me.txtLambda4)
        Me.fraFromMemory.Controls.Add(Me.chkSelect4)
        Me.fraFromMemory.Controls.Add(Me.chkSelect3)
        Me.fraFromMemory.Controls.Add(Me.txtLambda3)
        Me.fraFromMemory.Controls.Add(Me.lblSelectWavelenth)
        Me.fraFromMemory.Controls.Add(Me.txtCsvType)
        Me.fraFromMemory.Controls.Add(Me.lblLembda2)
        Me.fraFromMemory.Controls.Add(Me.lblLembda1)
        Me.fraFromMemory.Controls.Add(Me.txtLambda2)
        Me.fraFromMemory.Controls.Add(Me.chkSelect2)
        Me.fraFromMemory.Controls.Add(Me.chkSelect1)
        Me.fraFromMemory.Controls.Add(Me.txtLambda1)
        Me.fraFromMemory.Controls.Add(Me.lblStartMemory)
        Me.fraFromMemory.Controls.Add(Me.lblMemoryType)
        resources.ApplyResources(Me.fraFromMemory, "fraFromMemory")
        Me.fraFromMemory.Name = "fraFromMemory"
        Me.fraFromMemory.TabStop = False
        '
        'txtCsvStart
        '
        resources.ApplyResources(Me.txtCsvStart, "txtCsvStart")
        Me.txtCsvStart.Name = "txtCsvStart"
        '
        'lblMemoryStart
        '
        resources.ApplyResources(Me.lblMemoryStart, "lblMemoryStart")
        Me.lblMemoryStart.Name = "lblMemoryStart"
        '
        'txtCsvCount
        '
        resources.ApplyResources(Me.txtCsvCount, "txtCsvCount")
        Me.txtCsvCount.Name = "txtCsvCount"
        Me.txtCsvCount.ReadOnly = True
        Me.txtCsvCount.TabStop = False
        '
        'lblMaxMemory
        '
        resources.ApplyResources(Me.lblMaxMemory, "lblMaxMemory")
        Me.lblMaxMemory.Name = "lblMaxMemory"
        '
        'lblLembda4
        '
        resources.ApplyResources(Me.lblLembda4, "lblLembda4")
        Me.lblLembda4.Name = "lblLembda4"
        '
        'lblLembda3
        '
        resources.ApplyResources(Me.lblLembda3, "lblLembda3")
        Me.lblLembda3.Name = "lblLembda3"
        '
        'txtLambda4
        '
        resources.ApplyResources(Me.txtLambda4, "txtLambda4")
        Me.txtLambda4.Name = "txtLambda4"
        Me.txtLambda4.ReadOnly = True
        Me.txtLambda4.TabStop = False
        '
        'chkSelect4
        '
        resources.ApplyResources(Me.chkSelect4, "chkSelect4")
        Me.chkSelect4.Name = "chkSelect4"
        '
        'chkSelect3
        '
        resources.ApplyResources(Me.chkSelect3, "chkSelect3")
        Me.chkSelect3.Name = "chkSelect3"
        '
        'txtLambda3
        '
        resources.ApplyResources(Me.txtLambda3, "txtLambda3")
        Me.txtLambda3.Name = "txtLambda3"
        Me.txtLambda3.ReadOnly = True
        Me.txtLambda3.TabStop = False
        '
        'lblSelectWavelenth
        '
        resources.ApplyResources(Me.lblSelectWavelenth, "lblSelectWavelenth")
        Me.lblSelectWavelenth.Name = "lblSelectWavelenth"
        '
        'txtCsvType
        '
        resources.ApplyResources(Me.txtCsvType, "txtCsvType")
        Me.txtCsvType.Name = "txtCsvType"
        Me.txtCsvType.ReadOnly = True
        Me.txtCsvType.TabStop = False
        '
        'lblLembda2
        '
        resources.ApplyResources(Me.lblLembda2, "lblLembda2")
        Me.lblLembda2.Name = "lblLembda2"
        '
        'lblLembda1
        '
        resources.ApplyResources(Me.lblLembda1, "lblLembda1")
        Me.lblLembda1.Name = "lblLembda1"
        '
        'txtLambda2
        '
        resources.ApplyResources(Me.txtLambda2, "txtLambda2")
        Me.txtLambda2.Name = "txtLambda2"
        Me.txtLambda2.ReadOnly = True
        Me.txtLambda2.TabStop = False
        '
        'chkSelect2
        '
        resources.ApplyResources(Me.chkSelect2, "chkSelect2")
        Me.chkSelect2.Name = "chkSelect2"
        '
        'chkSelect1
        '
        resources.ApplyResources(Me.chkSelect1, "chkSelect1")
        Me.chkSelect1.Name = "chkSelect1"
        '
        'txtLambda1
        '
        resources.ApplyResources(Me.txtLambda1, "txtLambda1")
        Me.txtLambda1.Name = "txtLambda1"
        Me.txtLambda1.ReadOnly = True
        Me.txtLambda1.TabStop = False
        '
        'lblStartMemory
        '
        resources.ApplyResources(Me.lblStartMemory, "lblStartMemory")
        Me.lblStartMemory.Name = "lblStartMemory"
        '
        'lblMemoryType
        '
        resources.ApplyResources(Me.lblMemoryType, "lblMemoryType")
        Me.lblMemoryType.Name = "lblMemoryType"
        '
        'ContextMenu1
        '
        Me.ContextMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.zzzCsvLoadParas1, Me.zzzCsvLoadParas2, Me.zzzCsvLoadCheck1, Me.zzzCsvLoadCheck2, Me.zzzCsvLoadCheck3, Me.zzzCsvLoadCheck4, Me.zzzDataType1, Me.zzzDataType2, Me.zzzDataType3, Me.zzzDataType4, Me.zzzDataType5})
        '
        'zzzCsvLoadParas1
        '
        Me.zzzCsvLoadParas1.Index = 0
        resources.ApplyResources(Me.zzzCsvLoadParas1, "zzzCsvLoadParas1")
        '
        'zzzCsvLoadParas2
        '
        Me.zzzCsvLoadParas2.Index = 1
        resources.ApplyResources(Me.zzzCsvLoadParas2, "zzzCsvLoadParas2")
        '
        'zzzCsvLoadCheck1
        '
        Me.zzzCsvLoadCheck1.Index = 2
        resources.ApplyResources(Me.zzzCsvLoadCheck1, "zzzCsvLoadCheck1")
        '
        'zzzCsvLoadCheck2
        '
        Me.zzzCsvLoadCheck2.Index = 3
        resources.ApplyResources(Me.zzzCsvLoadCheck2, "zzzCsvLoadCheck2")
        '
        'zzzCsvLoadCheck3
        '
        Me.zzzCsvLoadCheck3.Index = 4
        resources.ApplyResources(Me.zzzCsvLoadCheck3, "zzzCsvLoadCheck3")
        '
        'zzzCsvLoadCheck4
        '
        Me.zzzCsvLoadCheck4.Index = 5
        resources.ApplyResources(Me.zzzCsvLoadCheck4, "zzzCsvLoadCheck4")
        '
        'zzzDataType1
        '
        Me.zzzDataType1.Index = 6
        resources.ApplyResources(Me.zzzDataType1, "zzzDataType1")
        '
        'zzzDataType2
        '
        Me.zzzDataType2.Index = 7
        resources.ApplyResources(Me.zzzDataType2, "zzzDataType2")
        '
        'zzzDataType3
        '
        Me.zzzDataType3.Index = 8
        resources.ApplyResources(Me.zzzDataType3, "zzzDataType3")
        '
        'zzzDataType4
        '
        Me.zzzDataType4.Index = 9
        resources.ApplyResources(Me.zzzDataType4, "zzzDataType4")
        '
        'zzzDataType5
        '
        Me.zzzDataType5.Index = 10
        resources.ApplyResources(Me.zzzDataType5, "zzzDataType5")
        '
        'fraSwapLoad
        '
        Me.fraSwapLoad.Controls.Add(Me.chkMappingSwap)
        resources.ApplyResources(Me.fraSwapLoad, "fraSwapLoad")
        Me.fraSwapLoad.Name = "fraSwapLoad"
        Me.fraSwapLoad.TabStop = False
        '
        'frmCsvLoad
        '
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.mpgSections)
        Me.Name = "frmCsvLoad"
        Me.mpgSections.ResumeLayout(False)
        Me.Download.ResumeLayout(False)
        Me.fraDataToLoadD.ResumeLayout(False)
        Me.fraOverwrite.ResumeLayout(False)
        Me.fraToSpreadsheet.ResumeLayout(False)
        Me.fraToSpreadsheet.PerformLayout()
        Me.fraFromMemory.ResumeLayout(False)
        Me.fraFromMemory.PerformLayout()
        Me.fraSwapLoad.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents zzzCsvLoadCheck1 As System.Windows.Forms.MenuItem
    Friend WithEvents zzzCsvLoadCheck2 As System.Windows.Forms.MenuItem
    Friend WithEvents zzzCsvLoadCheck3 As System.Windows.Forms.MenuItem
    Friend WithEvents zzzCsvLoadCheck4 As System.Windows.Forms.MenuItem
    Private WithEvents cmdCancel As System.Windows.Forms.Button
    Private WithEvents cmdOK As System.Windows.Forms.Button
    Private WithEvents lblStartFibre As System.Windows.Forms.Label
    Private WithEvents lblNoFibre As System.Windows.Forms.Label
    Private WithEvents fraFromMemory As System.Windows.Forms.GroupBox
    Private WithEvents lblLembda2 As System.Windows.Forms.Label
    Private WithEvents lblLembda1 As System.Windows.Forms.Label
    Private WithEvents txtLambda2 As System.Windows.Forms.TextBox
    Private WithEvents txtLambda1 As System.Windows.Forms.TextBox
    Private WithEvents lblStartMemory As System.Windows.Forms.Label
    Private WithEvents lblMemoryType As System.Windows.Forms.Label
    Private WithEvents txtCsvStart As System.Windows.Forms.TextBox
    Private WithEvents txtCsvType As System.Windows.Forms.TextBox
    Private WithEvents lblSelectWavelenth As System.Windows.Forms.Label
    Private WithEvents lblLembda4 As System.Windows.Forms.Label
    Private WithEvents lblLembda3 As System.Windows.Forms.Label
    Private WithEvents txtLambda4 As System.Windows.Forms.TextBox
    Private WithEvents txtLambda3 As System.Windows.Forms.TextBox
    Private WithEvents chkSelect2 As System.Windows.Forms.CheckBox
    Private WithEvents chkSelect1 As System.Windows.Forms.CheckBox
    Private WithEvents chkSelect4 As System.Windows.Forms.CheckBox
    Private WithEvents chkSelect3 As System.Windows.Forms.CheckBox
    Private WithEvents txtFibreStart As System.Windows.Forms.TextBox
    Private WithEvents txtTestedFibres As System.Windows.Forms.TextBox
    Private WithEvents txtCsvCount As System.Windows.Forms.TextBox
    Private WithEvents lblMaxMemory As System.Windows.Forms.Label
    Private WithEvents lblMemoryStart As System.Windows.Forms.Label
    Friend WithEvents fraOverwrite As System.Windows.Forms.GroupBox
    Private WithEvents lblOverwrite As System.Windows.Forms.Label
    Friend WithEvents optNoOverwrite As System.Windows.Forms.RadioButton
    Friend WithEvents optOverwrite As System.Windows.Forms.RadioButton
    Friend WithEvents fraDataToLoadD As System.Windows.Forms.GroupBox
    Friend WithEvents chkORLatB As System.Windows.Forms.CheckBox
    Friend WithEvents chkORLatA As System.Windows.Forms.CheckBox
    Friend WithEvents chkSelectB2A As System.Windows.Forms.CheckBox
    Friend WithEvents chkSelectA2B As System.Windows.Forms.CheckBox
    Friend WithEvents zzzDataType1 As System.Windows.Forms.MenuItem
    Friend WithEvents zzzDataType2 As System.Windows.Forms.MenuItem
    Friend WithEvents zzzDataType3 As System.Windows.Forms.MenuItem
    Friend WithEvents zzzDataType4 As System.Windows.Forms.MenuItem
    Friend WithEvents zzzDataType5 As System.Windows.Forms.MenuItem
    Friend WithEvents chkMappingSwap As System.Windows.Forms.CheckBox
    Friend WithEvents fraSwapLoad As System.Windows.Forms.GroupBox
End Class
End Namespace
