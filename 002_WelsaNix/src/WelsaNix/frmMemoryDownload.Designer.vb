Namespace WelsaNix
Partial Class frmMemoryDownload
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents mpgSections As System.Windows.Forms.TabControl
    Friend WithEvents Download As System.Windows.Forms.TabPage
    Friend WithEvents fraToSpreadsheet As System.Windows.Forms.GroupBox
    Friend WithEvents ContextMenu1 As System.Windows.Forms.ContextMenu
    Friend WithEvents zzzMemoryDownloadParas1 As System.Windows.Forms.MenuItem
    Friend WithEvents zzzMemoryDownloadParas2 As System.Windows.Forms.MenuItem
    Friend WithEvents zzzOrganisation1 As System.Windows.Forms.MenuItem
    Friend WithEvents zzzOrganisation2 As System.Windows.Forms.MenuItem
    Friend WithEvents zzzOrganisation3 As System.Windows.Forms.MenuItem
    Friend WithEvents zzzOrganisation4 As System.Windows.Forms.MenuItem
    Friend WithEvents zzzOrganisation5 As System.Windows.Forms.MenuItem
    Friend WithEvents zzzOrganisation6 As System.Windows.Forms.MenuItem
    Friend WithEvents zzzOrganisation7 As System.Windows.Forms.MenuItem
    Friend WithEvents zzzOrganisation8 As System.Windows.Forms.MenuItem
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
    Private WithEvents txtMemoryStart As System.Windows.Forms.TextBox
    Private WithEvents txtMemoryType As System.Windows.Forms.TextBox
    Private WithEvents lblSelectWavelenth As System.Windows.Forms.Label
    Private WithEvents lblLembda4 As System.Windows.Forms.Label
    Private WithEvents lblLembda3 As System.Windows.Forms.Label
    Private WithEvents txtLambda4 As System.Windows.Forms.TextBox
    Private WithEvents txtLambda3 As System.Windows.Forms.TextBox
    Private WithEvents chkSelect2 As System.Windows.Forms.CheckBox
    Private WithEvents chkSelect1 As System.Windows.Forms.CheckBox
    Private WithEvents chkSelect4 As System.Windows.Forms.CheckBox
    Private WithEvents chkSelect3 As System.Windows.Forms.CheckBox
    Friend WithEvents zzzDownLoadCheck1 As System.Windows.Forms.MenuItem
    Friend WithEvents zzzDownLoadCheck2 As System.Windows.Forms.MenuItem
    Friend WithEvents zzzDownLoadCheck3 As System.Windows.Forms.MenuItem
    Friend WithEvents zzzDownLoadCheck4 As System.Windows.Forms.MenuItem
    Private WithEvents txtFibreStart As System.Windows.Forms.TextBox
    Private WithEvents txtTestedFibres As System.Windows.Forms.TextBox
    Private WithEvents txtMaxMemory As System.Windows.Forms.TextBox
    Private WithEvents lblMaxMemory As System.Windows.Forms.Label
    Private WithEvents lblMemoryStart As System.Windows.Forms.Label
    Friend WithEvents fraOverwrite As System.Windows.Forms.GroupBox
    Private WithEvents lblOverwrite As System.Windows.Forms.Label
    Friend WithEvents optNoOverwrite As System.Windows.Forms.RadioButton
    Friend WithEvents optOverwrite As System.Windows.Forms.RadioButton

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMemoryDownload))
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.cmdOK = New System.Windows.Forms.Button
        Me.mpgSections = New System.Windows.Forms.TabControl
        Me.Download = New System.Windows.Forms.TabPage
        Me.fraOverwrite = New System.Windows.Forms.GroupBox
        Me.optNoOverwrite = New System.Windows.Forms.RadioButton
        Me.optOverwrite = New System.Windows.Forms.RadioButton
        Me.lblOverwrite = New System.Windows.Forms.Label
        Me.fraToSpreadsheet = New System.Windows.Forms.GroupBox
        Me.txtFibreStart = New System.Windows.Forms.TextBox
        Me.txtTestedFibres = New System.Windows.Forms.TextBox
        Me.lblStartFibre = New System.Windows.Forms.Label
        Me.lblNoFibre = New System.Windows.Forms.Label
        Me.fraFromMemory = New System.Windows.Forms.GroupBox
        Me.txtMemoryStart = New System.Windows.Forms.TextBox
        Me.lblMemoryStart = New System.Windows.Forms.Label
        Me.txtMaxMemory = New System.Windows.Forms.TextBox
        Me.lblMaxMemory = New System.Windows.Forms.Label
        Me.lblLembda4 = New System.Windows.Forms.Label
        Me.lblLembda3 = New System.Windows.Forms.Label
        Me.txtLambda4 = New System.Windows.Forms.TextBox
        Me.chkSelect4 = New System.Windows.Forms.CheckBox
        Me.chkSelect3 = New System.Windows.Forms.CheckBox
        Me.txtLambda3 = New System.Windows.Forms.TextBox
        Me.lblSelectWavelenth = New System.Windows.Forms.Label
        Me.txtMemoryType = New System.Windows.Forms.TextBox
        Me.lblLembda2 = New System.Windows.Forms.Label
        Me.lblLembda1 = New System.Windows.Forms.Label
        Me.txtLambda2 = New System.Windows.Forms.TextBox
        Me.chkSelect2 = New System.Windows.Forms.CheckBox
        Me.chkSelect1 = New System.Windows.Forms.CheckBox
        Me.txtLambda1 = New System.Windows.Forms.TextBox
        Me.lblStartMemory = New System.Windows.Forms.Label
        Me.lblMemoryType = New System.Windows.Forms.Label
        Me.ContextMenu1 = New System.Windows.Forms.ContextMenu
        Me.zzzMemoryDownloadParas1 = New System.Windows.Forms.MenuItem
        Me.zzzMemoryDownloadParas2 = New System.Windows.Forms.MenuItem
        Me.zzzOrganisation1 = New System.Windows.Forms.MenuItem
        Me.zzzOrganisation2 = New System.Windows.Forms.MenuItem
        Me.zzzOrganisation3 = New System.Windows.Forms.MenuItem
        Me.zzzOrganisation4 = New System.Windows.Forms.MenuItem
        Me.zzzOrganisation5 = New System.Windows.Forms.MenuItem
        Me.zzzOrganisation6 = New System.Windows.Forms.MenuItem
        Me.zzzOrganisation7 = New System.Windows.Forms.MenuItem
        Me.zzzOrganisation8 = New System.Windows.Forms.MenuItem
        Me.zzzDownLoadCheck1 = New System.Windows.Forms.MenuItem
        Me.zzzDownLoadCheck2 = New System.Windows.Forms.MenuItem
        Me.zzzDownLoadCheck3 = New System.Windows.Forms.MenuItem
        Me.zzzDownLoadCheck4 = New System.Windows.Forms.MenuItem
        Me.mpgSections.SuspendLayout()
        Me.Download.SuspendLayout()
        Me.fraOverwrite.SuspendLayout()
        Me.fraToSpreadsheet.SuspendLayout()
        Me.fraFromMemory.SuspendLayout()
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
        Me.Download.Controls.Add(Me.fraOverwrite)
        Me.Download.Controls.Add(Me.fraToSpreadsheet)
        Me.Download.Controls.Add(Me.fraFromMemory)
        resources.ApplyResources(Me.Download, "Download")
        Me.Download.Name = "Download"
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
        resources.ApplyResources(Me.optNoOverwrite, "optNoOverwrite")
        Me.optNoOverwrite.Name = "optNoOverwrite"
        '
        'optOverwrite
        '
        Me.optOverwrite.Checked = True
        resources.ApplyResources(Me.optOverwrite, "optOverwrite")
        Me.optOverwrite.Name = "optOverwrite"
        Me.optOverwrite.TabStop = True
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
        Me.fraFromMemory.Controls.Add(Me.txtMemoryStart)
        Me.fraFromMemory.Controls.Add(Me.lblMemoryStart)
        Me.fraFromMemory.Controls.Add(Me.txtMaxMemory)
        Me.fraFromMemory.Controls.Add(Me.lblMaxMemory)
        Me.fraFromMemory.Controls.Add(Me.lblLembda4)
        Me.fraFromMemory.Controls.Add(Me.lblLembda3)
        Me.fraFromMemory.Controls.Add(Me.txtLambda4)
        Me.fraFromMemory.Controls.Add(Me.chkSelect4)
        Me.fraFromMemory.Controls.Add(Me.chkSelect3)
        Me.fraFromMemory.Controls.Add(Me.txtLambda3)
        Me.fraFromMemory.Controls.Add(Me.lblSelectWavelenth)
        Me.fraFromMemory.Controls.Add(Me.txtMemoryType)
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
        'txtMemoryStart
        '
        resources.ApplyResources(Me.txtMemoryStart, "txtMemoryStart")
        Me.txtMemoryStart.Name = "txtMemoryStart"
        '
        'lblMemoryStart
        '
        resources.ApplyResources(Me.lblMemoryStart, "lblMemoryStart")
        Me.lblMemoryStart.Name = "lblMemoryStart"
        '
        'txtMaxMemory
        '
        resources.ApplyResources(Me.txtMaxMemory, "txtMaxMemory")
        Me.txtMaxMemory.Name = "txtMaxMemory"
        Me.txtMaxMemory.ReadOnly = True
        Me.txtMaxMemory.TabStop = False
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
        'txtMemoryType
        '
        resources.ApplyResources(Me.txtMemoryType, "txtMemoryType")
        Me.txtMemoryType.Name = "txtMemoryType"
        Me.txtMemoryType.ReadOnly = True
        Me.txtMemoryType.TabStop = False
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
        Me.ContextMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.zzzMemoryDownloadParas1, Me.zzzMemoryDownloadParas2, Me.zzzOrganisation1, Me.zzzOrganisation2, Me.zzzOrganisation3, Me.zzzOrganisation4, Me.zzzOrganisation5, Me.zzzOrganisation6, Me.zzzOrganisation7, Me.zzzOrganisation8, Me.zzzDownLoadCheck1, Me.zzzDownLoadCheck2, Me.zzzDownLoadCheck3, Me.zzzDownLoadCheck4})
        '
        'zzzMemoryDownloadParas1
        '
        Me.zzzMemoryDownloadParas1.Index = 0
        resources.ApplyResources(Me.zzzMemoryDownloadParas1, "zzzMemoryDownloadParas1")
        '
        'zzzMemoryDownloadParas2
        '
        Me.zzzMemoryDownloadParas2.Index = 1
        resources.ApplyResources(Me.zzzMemoryDownloadParas2, "zzzMemoryDownloadParas2")
        '
        'zzzOrganisation1
        '
        Me.zzzOrganisation1.Index = 2
        resources.ApplyResources(Me.zzzOrganisation1, "zzzOrganisation1")
        '
        'zzzOrganisation2
        '
        Me.zzzOrganisation2.Index = 3
        resources.ApplyResources(Me.zzzOrganisation2, "zzzOrganisation2")
        '
        'zzzOrganisation3
        '
        Me.zzzOrganisation3.Index = 4
        resources.ApplyResources(Me.zzzOrganisation3, "zzzOrganisation3")
        '
        'zzzOrganisation4
        '
        Me.zzzOrganisation4.Index = 5
        resources.ApplyResources(Me.zzzOrganisation4, "zzzOrganisation4")
        '
        'zzzOrganisation5
        '
        Me.zzzOrganisation5.Index = 6
        resources.ApplyResources(Me.zzzOrganisation5, "zzzOrganisation5")
        '
        'zzzOrganisation6
        '
        Me.zzzOrganisation6.Index = 7
        resources.ApplyResources(Me.zzzOrganisation6, "zzzOrganisation6")
        '
        'zzzOrganisation7
        '
        Me.zzzOrganisation7.Index = 8
        resources.ApplyResources(Me.zzzOrganisation7, "zzzOrganisation7")
        '
        'zzzOrganisation8
        '
        Me.zzzOrganisation8.Index = 9
        resources.ApplyResources(Me.zzzOrganisation8, "zzzOrganisation8")
        '
        'zzzDownLoadCheck1
        '
        Me.zzzDownLoadCheck1.Index = 10
        resources.ApplyResources(Me.zzzDownLoadCheck1, "zzzDownLoadCheck1")
        '
        'zzzDownLoadCheck2
        '
        Me.zzzDownLoadCheck2.Index = 11
        resources.ApplyResources(Me.zzzDownLoadCheck2, "zzzDownLoadCheck2")
        '
        'zzzDownLoadCheck3
        '
        Me.zzzDownLoadCheck3.Index = 12
        resources.ApplyResources(Me.zzzDownLoadCheck3, "zzzDownLoadCheck3")
        '
        'zzzDownLoadCheck4
        '
        Me.zzzDownLoadCheck4.Index = 13
        resources.ApplyResources(Me.zzzDownLoadCheck4, "zzzDownLoadCheck4")
        '
        'frmMemoryDownload
        '
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.mpgSections)
        Me.Name = "frmMemoryDownload"
        Me.mpgSections.ResumeLayout(False)
        Me.Download.ResumeLayout(False)
        Me.fraOverwrite.ResumeLayout(False)
        Me.fraToSpreadsheet.ResumeLayout(False)
        Me.fraToSpreadsheet.PerformLayout()
        Me.fraFromMemory.ResumeLayout(False)
        Me.fraFromMemory.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
