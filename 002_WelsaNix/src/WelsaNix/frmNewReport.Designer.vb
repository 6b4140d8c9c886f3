Namespace WelsaNix
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmNewReport
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmNewReport))
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.mpgSections = New System.Windows.Forms.TabControl()
        Me.NewReport = New System.Windows.Forms.TabPage()
        Me.grpXSDFile = New System.Windows.Forms.GroupBox()
        Me.txtXSDFile = New System.Windows.Forms.TextBox()
        Me.lblXSDFile = New System.Windows.Forms.Label()
        Me.cmdXSD = New System.Windows.Forms.Button()
        Me.txtXMLMap = New System.Windows.Forms.TextBox()
        Me.lblXMLMap = New System.Windows.Forms.Label()
        Me.txtSheetName = New System.Windows.Forms.TextBox()
        Me.lblSheetName = New System.Windows.Forms.Label()
        Me.grpTestDataLayout = New System.Windows.Forms.GroupBox()
        Me.optTestDataLayoutA = New System.Windows.Forms.RadioButton()
        Me.optTestDataLayoutB = New System.Windows.Forms.RadioButton()
        Me.grpWavelengths = New System.Windows.Forms.GroupBox()
        Me.lblWavelength4 = New System.Windows.Forms.Label()
        Me.lblWavelength3 = New System.Windows.Forms.Label()
        Me.lblWavelength2 = New System.Windows.Forms.Label()
        Me.lblWavelength1 = New System.Windows.Forms.Label()
        Me.chkWavelength3 = New System.Windows.Forms.CheckBox()
        Me.chkWavelength4 = New System.Windows.Forms.CheckBox()
        Me.chkWavelength2 = New System.Windows.Forms.CheckBox()
        Me.chkWavelength1 = New System.Windows.Forms.CheckBox()
        Me.lblSelect = New System.Windows.Forms.Label()
        Me.ContextMenu1 = New System.Windows.Forms.ContextMenu()
        Me.zzzMenuItem1 = New System.Windows.Forms.MenuItem()
        Me.zzzMenuItem2 = New System.Windows.Forms.MenuItem()
        Me.zzzMenuItem3 = New System.Windows.Forms.MenuItem()
        Me.mpgSections.SuspendLayout()
        Me.NewReport.SuspendLayout()
        Me.grpXSDFile.SuspendLayout()
        Me.grpTestDataLayout.SuspendLayout()
        Me.grpWavelengths.SuspendLayout()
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
        'mpgSections
        '
        Me.mpgSections.Controls.Add(Me.NewReport)
        resources.ApplyResources(Me.mpgSections, "mpgSections")
        Me.mpgSections.Name = "mpgSections"
        Me.mpgSections.SelectedIndex = 0
        '
        'NewReport
        '
        Me.NewReport.Controls.Add(Me.grpXSDFile)
        Me.NewReport.Controls.Add(Me.cmdCancel)
        Me.NewReport.Controls.Add(Me.txtXMLMap)
        Me.NewReport.Controls.Add(Me.cmdOK)
        Me.NewReport.Controls.Add(Me.lblXMLMap)
        Me.NewReport.Controls.Add(Me.txtSheetName)
        Me.NewReport.Controls.Add(Me.lblSheetName)
        Me.NewReport.Controls.Add(Me.grpTestDataLayout)
        resources.ApplyResources(Me.NewReport, "NewReport")
        Me.NewReport.Name = "NewReport"
        Me.NewReport.UseVisualStyleBackColor = True
        '
        'grpXSDFile
        '
        Me.grpXSDFile.Controls.Add(Me.txtXSDFile)
        Me.grpXSDFile.Controls.Add(Me.lblXSDFile)
        Me.grpXSDFile.Controls.Add(Me.cmdXSD)
        resources.ApplyResources(Me.grpXSDFile, "grpXSDFile")
        Me.grpXSDFile.Name = "grpXSDFile"
        Me.grpXSDFile.TabStop = False
        Me.grpXSDFile.Tag = ""
        '
        'txtXSDFile
        '
        resources.ApplyResources(Me.txtXSDFile, "txtXSDFile")
        Me.txtXSDFile.Name = "txtXSDFile"
        '
        'lblXSDFile
        '
        resources.ApplyResources(Me.lblXSDFile, "lblXSDFile")
        Me.lblXSDFile.Name = "lblXSDFile"
        '
        'cmdXSD
        '
        resources.ApplyResources(Me.cmdXSD, "cmdXSD")
        Me.cmdXSD.Name = "cmdXSD"
        Me.cmdXSD.UseVisualStyleBackColor = True
        '
        'txtXMLMap
        '
        resources.ApplyResources(Me.txtXMLMap, "txtXMLMap")
        Me.txtXMLMap.Name = "txtXMLMap"
        '
        'lblXMLMap
        '
        resources.ApplyResources(Me.lblXMLMap, "lblXMLMap")
        Me.lblXMLMap.Name = "lblXMLMap"
        '
        'txtSheetName
        '
        resources.ApplyResources(Me.txtSheetName, "txtSheetName")
        Me.txtSheetName.Name = "txtSheetName"
        '
        'lblSheetName
        '
        resources.ApplyResources(Me.lblSheetName, "lblSheetName")
        Me.lblSheetName.Name = "lblSheetName"
        '
        'grpTestDataLayout
        '
        Me.grpTestDataLayout.Controls.Add(Me.optTestDataLayoutA)
        Me.grpTestDataLayout.Controls.Add(Me.optTestDataLayoutB)
        Me.grpTestDataLayout.Controls.Add(Me.grpWavelengths)
        resources.ApplyResources(Me.grpTestDataLayout, "grpTestDataLayout")
        Me.grpTestDataLayout.Name = "grpTestDataLayout"
        Me.grpTestDataLayout.TabStop = False
        '
        'optTestDataLayoutA
        '
        resources.ApplyResources(Me.optTestDataLayoutA, "optTestDataLayoutA")
        Me.optTestDataLayoutA.Name = "optTestDataLayoutA"
        '
        'optTestDataLayoutB
        '
        resources.ApplyResources(Me.optTestDataLayoutB, "optTestDataLayoutB")
        Me.optTestDataLayoutB.Name = "optTestDataLayoutB"
        '
        'grpWavelengths
        '
        Me.grpWavelengths.Controls.Add(Me.lblWavelength4)
        Me.grpWavelengths.Controls.Add(Me.lblWavelength3)
        Me.grpWavelengths.Controls.Add(Me.lblWavelength2)
        Me.grpWavelengths.Controls.Add(Me.lblWavelength1)
        Me.grpWavelengths.Controls.Add(Me.chkWavelength3)
        Me.grpWavelengths.Controls.Add(Me.chkWavelength4)
        Me.grpWavelengths.Controls.Add(Me.chkWavelength2)
        Me.grpWavelengths.Controls.Add(Me.chkWavelength1)
        Me.grpWavelengths.Controls.Add(Me.lblSelect)
        resources.ApplyResources(Me.grpWavelengths, "grpWavelengths")
        Me.grpWavelengths.Name = "grpWavelengths"
        Me.grpWavelengths.TabStop = False
        Me.grpWavelengths.Tag = ""
        '
        'lblWavelength4
        '
        resources.ApplyResources(Me.lblWavelength4, "lblWavelength4")
        Me.lblWavelength4.Name = "lblWavelength4"
        '
        'lblWavelength3
        '
        resources.ApplyResources(Me.lblWavelength3, "lblWavelength3")
        Me.lblWavelength3.Name = "lblWavelength3"
        '
        'lblWavelength2
        '
        resources.ApplyResources(Me.lblWavelength2, "lblWavelength2")
        Me.lblWavelength2.Name = "lblWavelength2"
        '
        'lblWavelength1
        '
        resources.ApplyResources(Me.lblWavelength1, "lblWavelength1")
        Me.lblWavelength1.Name = "lblWavelength1"
        '
        'chkWavelength3
        '
        Me.chkWavelength3.Checked = True
        Me.chkWavelength3.CheckState = System.Windows.Forms.CheckState.Checked
        resources.ApplyResources(Me.chkWavelength3, "chkWavelength3")
        Me.chkWavelength3.Name = "chkWavelength3"
        '
        'chkWavelength4
        '
        Me.chkWavelength4.Checked = True
        Me.chkWavelength4.CheckState = System.Windows.Forms.CheckState.Checked
        resources.ApplyResources(Me.chkWavelength4, "chkWavelength4")
        Me.chkWavelength4.Name = "chkWavelength4"
        '
        'chkWavelength2
        '
        Me.chkWavelength2.Checked = True
        Me.chkWavelength2.CheckState = System.Windows.Forms.CheckState.Checked
        resources.ApplyResources(Me.chkWavelength2, "chkWavelength2")
        Me.chkWavelength2.Name = "chkWavelength2"
        '
        'chkWavelength1
        '
        Me.chkWavelength1.Checked = True
        Me.chkWavelength1.CheckState = System.Windows.Forms.CheckState.Checked
        resources.ApplyResources(Me.chkWavelength1, "chkWavelength1")
        Me.chkWavelength1.Name = "chkWavelength1"
        '
        'lblSelect
        '
        resources.ApplyResources(Me.lblSelect, "lblSelect")
        Me.lblSelect.Name = "lblSelect"
        '
        'ContextMenu1
        '
        Me.ContextMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.zzzMenuItem1, Me.zzzMenuItem2, Me.zzzMenuItem3})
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
        'frmNewReport
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.mpgSections)
        Me.Name = "frmNewReport"
        Me.mpgSections.ResumeLayout(False)
        Me.NewReport.ResumeLayout(False)
        Me.NewReport.PerformLayout()
        Me.grpXSDFile.ResumeLayout(False)
        Me.grpXSDFile.PerformLayout()
        Me.grpTestDataLayout.ResumeLayout(False)
        Me.grpWavelengths.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents mpgSections As System.Windows.Forms.TabControl
    Friend WithEvents ContextMenu1 As System.Windows.Forms.ContextMenu
    Friend WithEvents zzzMenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents zzzMenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents zzzMenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents NewReport As System.Windows.Forms.TabPage
    Friend WithEvents txtXSDFile As System.Windows.Forms.TextBox
    Friend WithEvents lblXSDFile As System.Windows.Forms.Label
    Friend WithEvents txtSheetName As System.Windows.Forms.TextBox
    Friend WithEvents lblSheetName As System.Windows.Forms.Label
    Friend WithEvents grpTestDataLayout As System.Windows.Forms.GroupBox
    Friend WithEvents optTestDataLayoutA As System.Windows.Forms.RadioButton
    Friend WithEvents optTestDataLayoutB As System.Windows.Forms.RadioButton
    Friend WithEvents grpWavelengths As System.Windows.Forms.GroupBox
    Private WithEvents lblWavelength4 As System.Windows.Forms.Label
    Private WithEvents lblWavelength3 As System.Windows.Forms.Label
    Private WithEvents lblWavelength2 As System.Windows.Forms.Label
    Private WithEvents lblWavelength1 As System.Windows.Forms.Label
    Friend WithEvents chkWavelength3 As System.Windows.Forms.CheckBox
    Friend WithEvents chkWavelength4 As System.Windows.Forms.CheckBox
    Friend WithEvents chkWavelength2 As System.Windows.Forms.CheckBox
    Friend WithEvents chkWavelength1 As System.Windows.Forms.CheckBox
    Friend WithEvents lblSelect As System.Windows.Forms.Label
    Friend WithEvents cmdXSD As System.Windows.Forms.Button
    Friend WithEvents txtXMLMap As System.Windows.Forms.TextBox
    Friend WithEvents lblXMLMap As System.Windows.Forms.Label
    Friend WithEvents grpXSDFile As System.Windows.Forms.GroupBox
End Class
End Namespace
