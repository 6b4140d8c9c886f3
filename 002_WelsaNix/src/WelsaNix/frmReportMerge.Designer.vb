#Region " Windows Form Designer generated code "
Namespace WelsaNix
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmReportMerge
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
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
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.cmdOK = New System.Windows.Forms.Button
        Me.grpStoredReport = New System.Windows.Forms.GroupBox
        Me.lblStoredReportName = New System.Windows.Forms.Label
        Me.lblStoredJobNo = New System.Windows.Forms.Label
        Me.lblStoredDate = New System.Windows.Forms.Label
        Me.txtStoredDate = New System.Windows.Forms.TextBox
        Me.txtStoredJobNo = New System.Windows.Forms.TextBox
        Me.grpCurrentReport = New System.Windows.Forms.GroupBox
        Me.lblCurrentReportName = New System.Windows.Forms.Label
        Me.lblCurrentJobNo = New System.Windows.Forms.Label
        Me.lblCurrentDate = New System.Windows.Forms.Label
        Me.txtCurrentDate = New System.Windows.Forms.TextBox
        Me.txtCurrentJobNo = New System.Windows.Forms.TextBox
        Me.grpMethod = New System.Windows.Forms.GroupBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.chkMergeParameters = New System.Windows.Forms.CheckBox
        Me.chkMergeJobDetails = New System.Windows.Forms.CheckBox
        Me.optFillIn = New System.Windows.Forms.RadioButton
        Me.optOverWrite = New System.Windows.Forms.RadioButton
        Me.grpReportMapping = New System.Windows.Forms.GroupBox
        Me.optMappingSwap = New System.Windows.Forms.RadioButton
        Me.optMappingDirect = New System.Windows.Forms.RadioButton
        Me.grpMergeDestination = New System.Windows.Forms.GroupBox
        Me.chkORLatB = New System.Windows.Forms.CheckBox
        Me.chkORLatA = New System.Windows.Forms.CheckBox
        Me.chkSelectB2A = New System.Windows.Forms.CheckBox
        Me.chkSelectA2B = New System.Windows.Forms.CheckBox
        Me.ContextMenu1 = New System.Windows.Forms.ContextMenu
        Me.zzzMenuItem1 = New System.Windows.Forms.MenuItem
        Me.zzzMenuItem2 = New System.Windows.Forms.MenuItem
        Me.zzzMenuItem3 = New System.Windows.Forms.MenuItem
        Me.zzzMenuItem4 = New System.Windows.Forms.MenuItem
        Me.zzzMenuItem5 = New System.Windows.Forms.MenuItem
        Me.zzzMenuItem6 = New System.Windows.Forms.MenuItem
        Me.zzzMenuItem7 = New System.Windows.Forms.MenuItem
        Me.zzzMenuItem8 = New System.Windows.Forms.MenuItem
        Me.mpgReportMerge = New System.Windows.Forms.TabControl
        Me.ReportMerge = New System.Windows.Forms.TabPage
        Me.grpStoredReport.SuspendLayout()
        Me.grpCurrentReport.SuspendLayout()
        Me.grpMethod.SuspendLayout()
        Me.grpReportMapping.SuspendLayout()
        Me.grpMergeDestination.SuspendLayout()
        Me.mpgReportMerge.SuspendLayout()
        Me.ReportMerge.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.cmdCancel.Location = New System.Drawing.Point(258, 443)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(72, 24)
        Me.cmdCancel.TabIndex = 2
        Me.cmdCancel.Text = "&Cancel"
        '
        'cmdOK
        '
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.cmdOK.Location = New System.Drawing.Point(105, 443)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(72, 24)
        Me.cmdOK.TabIndex = 1
        Me.cmdOK.Text = "&OK"
        '
        'grpStoredReport
        '
        Me.grpStoredReport.Controls.Add(Me.lblStoredReportName)
        Me.grpStoredReport.Controls.Add(Me.lblStoredJobNo)
        Me.grpStoredReport.Controls.Add(Me.lblStoredDate)
        Me.grpStoredReport.Controls.Add(Me.txtStoredDate)
        Me.grpStoredReport.Controls.Add(Me.txtStoredJobNo)
        Me.grpStoredReport.Location = New System.Drawing.Point(12, 13)
        Me.grpStoredReport.Name = "grpStoredReport"
        Me.grpStoredReport.Size = New System.Drawing.Size(400, 76)
        Me.grpStoredReport.TabIndex = 0
        Me.grpStoredReport.TabStop = False
        Me.grpStoredReport.Text = "Stored Report"
        '
        'lblStoredReportName
        '
        Me.lblStoredReportName.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblStoredReportName.Location = New System.Drawing.Point(62, 50)
        Me.lblStoredReportName.Name = "lblStoredReportName"
        Me.lblStoredReportName.Size = New System.Drawing.Size(257, 20)
        Me.lblStoredReportName.TabIndex = 7
        Me.lblStoredReportName.Text = "Between A and B"
        '
        'lblStoredJobNo
        '
        Me.lblStoredJobNo.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblStoredJobNo.Location = New System.Drawing.Point(14, 24)
        Me.lblStoredJobNo.Name = "lblStoredJobNo"
        Me.lblStoredJobNo.Size = New System.Drawing.Size(45, 20)
        Me.lblStoredJobNo.TabIndex = 6
        Me.lblStoredJobNo.Text = "Job No."
        '
        'lblStoredDate
        '
        Me.lblStoredDate.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblStoredDate.Location = New System.Drawing.Point(261, 24)
        Me.lblStoredDate.Name = "lblStoredDate"
        Me.lblStoredDate.Size = New System.Drawing.Size(32, 20)
        Me.lblStoredDate.TabIndex = 5
        Me.lblStoredDate.Text = "Date"
        '
        'txtStoredDate
        '
        Me.txtStoredDate.Location = New System.Drawing.Point(299, 22)
        Me.txtStoredDate.Name = "txtStoredDate"
        Me.txtStoredDate.ReadOnly = True
        Me.txtStoredDate.Size = New System.Drawing.Size(72, 20)
        Me.txtStoredDate.TabIndex = 4
        Me.txtStoredDate.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtStoredJobNo
        '
        Me.txtStoredJobNo.Location = New System.Drawing.Point(65, 22)
        Me.txtStoredJobNo.Name = "txtStoredJobNo"
        Me.txtStoredJobNo.ReadOnly = True
        Me.txtStoredJobNo.Size = New System.Drawing.Size(190, 20)
        Me.txtStoredJobNo.TabIndex = 3
        Me.txtStoredJobNo.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'grpCurrentReport
        '
        Me.grpCurrentReport.Controls.Add(Me.lblCurrentReportName)
        Me.grpCurrentReport.Controls.Add(Me.lblCurrentJobNo)
        Me.grpCurrentReport.Controls.Add(Me.lblCurrentDate)
        Me.grpCurrentReport.Controls.Add(Me.txtCurrentDate)
        Me.grpCurrentReport.Controls.Add(Me.txtCurrentJobNo)
        Me.grpCurrentReport.Location = New System.Drawing.Point(12, 95)
        Me.grpCurrentReport.Name = "grpCurrentReport"
        Me.grpCurrentReport.Size = New System.Drawing.Size(400, 76)
        Me.grpCurrentReport.TabIndex = 1
        Me.grpCurrentReport.TabStop = False
        Me.grpCurrentReport.Text = "Current Report"
        '
        'lblCurrentReportName
        '
        Me.lblCurrentReportName.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblCurrentReportName.Location = New System.Drawing.Point(62, 50)
        Me.lblCurrentReportName.Name = "lblCurrentReportName"
        Me.lblCurrentReportName.Size = New System.Drawing.Size(257, 20)
        Me.lblCurrentReportName.TabIndex = 8
        Me.lblCurrentReportName.Text = "Between A and B"
        '
        'lblCurrentJobNo
        '
        Me.lblCurrentJobNo.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblCurrentJobNo.Location = New System.Drawing.Point(14, 22)
        Me.lblCurrentJobNo.Name = "lblCurrentJobNo"
        Me.lblCurrentJobNo.Size = New System.Drawing.Size(45, 23)
        Me.lblCurrentJobNo.TabIndex = 7
        Me.lblCurrentJobNo.Text = "Job No."
        '
        'lblCurrentDate
        '
        Me.lblCurrentDate.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblCurrentDate.Location = New System.Drawing.Point(261, 22)
        Me.lblCurrentDate.Name = "lblCurrentDate"
        Me.lblCurrentDate.Size = New System.Drawing.Size(36, 23)
        Me.lblCurrentDate.TabIndex = 8
        Me.lblCurrentDate.Text = "Date"
        '
        'txtCurrentDate
        '
        Me.txtCurrentDate.Location = New System.Drawing.Point(299, 19)
        Me.txtCurrentDate.Name = "txtCurrentDate"
        Me.txtCurrentDate.ReadOnly = True
        Me.txtCurrentDate.Size = New System.Drawing.Size(72, 20)
        Me.txtCurrentDate.TabIndex = 4
        Me.txtCurrentDate.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtCurrentJobNo
        '
        Me.txtCurrentJobNo.Location = New System.Drawing.Point(65, 19)
        Me.txtCurrentJobNo.Name = "txtCurrentJobNo"
        Me.txtCurrentJobNo.ReadOnly = True
        Me.txtCurrentJobNo.Size = New System.Drawing.Size(188, 20)
        Me.txtCurrentJobNo.TabIndex = 3
        Me.txtCurrentJobNo.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'grpMethod
        '
        Me.grpMethod.Controls.Add(Me.Label1)
        Me.grpMethod.Controls.Add(Me.chkMergeParameters)
        Me.grpMethod.Controls.Add(Me.chkMergeJobDetails)
        Me.grpMethod.Controls.Add(Me.optFillIn)
        Me.grpMethod.Controls.Add(Me.optOverWrite)
        Me.grpMethod.Location = New System.Drawing.Point(12, 258)
        Me.grpMethod.Name = "grpMethod"
        Me.grpMethod.Size = New System.Drawing.Size(224, 118)
        Me.grpMethod.TabIndex = 3
        Me.grpMethod.TabStop = False
        Me.grpMethod.Text = "Method"
        '
        'Label1
        '
        Me.Label1.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label1.Location = New System.Drawing.Point(8, 73)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(116, 20)
        Me.Label1.TabIndex = 9
        Me.Label1.Text = "Use Stored Test Data"
        '
        'chkMergeParameters
        '
        Me.chkMergeParameters.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkMergeParameters.Location = New System.Drawing.Point(8, 43)
        Me.chkMergeParameters.Name = "chkMergeParameters"
        Me.chkMergeParameters.Size = New System.Drawing.Size(214, 24)
        Me.chkMergeParameters.TabIndex = 1
        Me.chkMergeParameters.Text = "Use Stored Cable/Optical Parameters"
        '
        'chkMergeJobDetails
        '
        Me.chkMergeJobDetails.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkMergeJobDetails.Location = New System.Drawing.Point(8, 19)
        Me.chkMergeJobDetails.Name = "chkMergeJobDetails"
        Me.chkMergeJobDetails.Size = New System.Drawing.Size(198, 24)
        Me.chkMergeJobDetails.TabIndex = 0
        Me.chkMergeJobDetails.Text = "Use Stored Job Details/Site Data"
        '
        'optFillIn
        '
        Me.optFillIn.Checked = True
        Me.optFillIn.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.optFillIn.Location = New System.Drawing.Point(100, 88)
        Me.optFillIn.Name = "optFillIn"
        Me.optFillIn.Size = New System.Drawing.Size(58, 24)
        Me.optFillIn.TabIndex = 3
        Me.optFillIn.TabStop = True
        Me.optFillIn.Text = "Fill-in"
        '
        'optOverWrite
        '
        Me.optOverWrite.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.optOverWrite.Location = New System.Drawing.Point(10, 88)
        Me.optOverWrite.Name = "optOverWrite"
        Me.optOverWrite.Size = New System.Drawing.Size(76, 24)
        Me.optOverWrite.TabIndex = 2
        Me.optOverWrite.Text = "OverWrite"
        '
        'grpReportMapping
        '
        Me.grpReportMapping.Controls.Add(Me.optMappingSwap)
        Me.grpReportMapping.Controls.Add(Me.optMappingDirect)
        Me.grpReportMapping.Location = New System.Drawing.Point(12, 178)
        Me.grpReportMapping.Name = "grpReportMapping"
        Me.grpReportMapping.Size = New System.Drawing.Size(400, 72)
        Me.grpReportMapping.TabIndex = 2
        Me.grpReportMapping.TabStop = False
        Me.grpReportMapping.Text = "Report Data Mapping"
        '
        'optMappingSwap
        '
        Me.optMappingSwap.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.optMappingSwap.Location = New System.Drawing.Point(18, 43)
        Me.optMappingSwap.Name = "optMappingSwap"
        Me.optMappingSwap.Size = New System.Drawing.Size(362, 24)
        Me.optMappingSwap.TabIndex = 1
        Me.optMappingSwap.Text = "Swap (A as B, B as A)"
        '
        'optMappingDirect
        '
        Me.optMappingDirect.Checked = True
        Me.optMappingDirect.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.optMappingDirect.Location = New System.Drawing.Point(18, 19)
        Me.optMappingDirect.Name = "optMappingDirect"
        Me.optMappingDirect.Size = New System.Drawing.Size(362, 24)
        Me.optMappingDirect.TabIndex = 0
        Me.optMappingDirect.TabStop = True
        Me.optMappingDirect.Text = "Direct (A as A, B as B)"
        '
        'grpMergeDestination
        '
        Me.grpMergeDestination.Controls.Add(Me.chkORLatB)
        Me.grpMergeDestination.Controls.Add(Me.chkORLatA)
        Me.grpMergeDestination.Controls.Add(Me.chkSelectB2A)
        Me.grpMergeDestination.Controls.Add(Me.chkSelectA2B)
        Me.grpMergeDestination.Location = New System.Drawing.Point(246, 258)
        Me.grpMergeDestination.Name = "grpMergeDestination"
        Me.grpMergeDestination.Size = New System.Drawing.Size(166, 118)
        Me.grpMergeDestination.TabIndex = 4
        Me.grpMergeDestination.TabStop = False
        Me.grpMergeDestination.Text = "Merge Destination Selection"
        '
        'chkORLatB
        '
        Me.chkORLatB.Checked = True
        Me.chkORLatB.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkORLatB.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkORLatB.Location = New System.Drawing.Point(12, 91)
        Me.chkORLatB.Name = "chkORLatB"
        Me.chkORLatB.Size = New System.Drawing.Size(139, 24)
        Me.chkORLatB.TabIndex = 3
        Me.chkORLatB.Text = "ORL at B"
        '
        'chkORLatA
        '
        Me.chkORLatA.Checked = True
        Me.chkORLatA.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkORLatA.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkORLatA.Location = New System.Drawing.Point(12, 67)
        Me.chkORLatA.Name = "chkORLatA"
        Me.chkORLatA.Size = New System.Drawing.Size(139, 24)
        Me.chkORLatA.TabIndex = 2
        Me.chkORLatA.Text = "ORL at A"
        '
        'chkSelectB2A
        '
        Me.chkSelectB2A.Checked = True
        Me.chkSelectB2A.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkSelectB2A.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkSelectB2A.Location = New System.Drawing.Point(12, 43)
        Me.chkSelectB2A.Name = "chkSelectB2A"
        Me.chkSelectB2A.Size = New System.Drawing.Size(139, 24)
        Me.chkSelectB2A.TabIndex = 1
        Me.chkSelectB2A.Text = "B -> A"
        '
        'chkSelectA2B
        '
        Me.chkSelectA2B.Checked = True
        Me.chkSelectA2B.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkSelectA2B.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkSelectA2B.Location = New System.Drawing.Point(12, 19)
        Me.chkSelectA2B.Name = "chkSelectA2B"
        Me.chkSelectA2B.Size = New System.Drawing.Size(139, 24)
        Me.chkSelectA2B.TabIndex = 0
        Me.chkSelectA2B.Text = "A -> B"
        '
        'ContextMenu1
        '
        Me.ContextMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.zzzMenuItem1, Me.zzzMenuItem2, Me.zzzMenuItem3, Me.zzzMenuItem4, Me.zzzMenuItem5, Me.zzzMenuItem6, Me.zzzMenuItem7, Me.zzzMenuItem8})
        '
        'zzzMenuItem1
        '
        Me.zzzMenuItem1.Index = 0
        Me.zzzMenuItem1.Text = "Direct"
        '
        'zzzMenuItem2
        '
        Me.zzzMenuItem2.Index = 1
        Me.zzzMenuItem2.Text = "Swap"
        '
        'zzzMenuItem3
        '
        Me.zzzMenuItem3.Index = 2
        Me.zzzMenuItem3.Text = "as"
        '
        'zzzMenuItem4
        '
        Me.zzzMenuItem4.Index = 3
        Me.zzzMenuItem4.Text = "data"
        '
        'zzzMenuItem5
        '
        Me.zzzMenuItem5.Index = 4
        Me.zzzMenuItem5.Text = "Between "
        '
        'zzzMenuItem6
        '
        Me.zzzMenuItem6.Index = 5
        Me.zzzMenuItem6.Text = " and "
        '
        'zzzMenuItem7
        '
        Me.zzzMenuItem7.Index = 6
        Me.zzzMenuItem7.Text = "You selected a test direction not compatible with the KITS worksheet"
        '
        'zzzMenuItem8
        '
        Me.zzzMenuItem8.Index = 7
        Me.zzzMenuItem8.Text = "ORL at "
        '
        'mpgReportMerge
        '
        Me.mpgReportMerge.Controls.Add(Me.ReportMerge)
        Me.mpgReportMerge.ItemSize = New System.Drawing.Size(104, 18)
        Me.mpgReportMerge.Location = New System.Drawing.Point(12, 12)
        Me.mpgReportMerge.Name = "mpgReportMerge"
        Me.mpgReportMerge.SelectedIndex = 0
        Me.mpgReportMerge.Size = New System.Drawing.Size(430, 416)
        Me.mpgReportMerge.TabIndex = 0
        '
        'ReportMerge
        '
        Me.ReportMerge.Controls.Add(Me.grpStoredReport)
        Me.ReportMerge.Controls.Add(Me.grpMergeDestination)
        Me.ReportMerge.Controls.Add(Me.grpReportMapping)
        Me.ReportMerge.Controls.Add(Me.grpMethod)
        Me.ReportMerge.Controls.Add(Me.grpCurrentReport)
        Me.ReportMerge.Location = New System.Drawing.Point(4, 22)
        Me.ReportMerge.Name = "ReportMerge"
        Me.ReportMerge.Size = New System.Drawing.Size(422, 390)
        Me.ReportMerge.TabIndex = 0
        Me.ReportMerge.Text = "Merge Setup"
        '
        'frmReportMerge
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(454, 479)
        Me.Controls.Add(Me.mpgReportMerge)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Name = "frmReportMerge"
        Me.Text = "Report Merge"
        Me.grpStoredReport.ResumeLayout(False)
        Me.grpStoredReport.PerformLayout()
        Me.grpCurrentReport.ResumeLayout(False)
        Me.grpCurrentReport.PerformLayout()
        Me.grpMethod.ResumeLayout(False)
        Me.grpReportMapping.ResumeLayout(False)
        Me.grpMergeDestination.ResumeLayout(False)
        Me.mpgReportMerge.ResumeLayout(False)
        Me.ReportMerge.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents grpStoredReport As System.Windows.Forms.GroupBox
    Friend WithEvents grpCurrentReport As System.Windows.Forms.GroupBox
    Friend WithEvents grpMethod As System.Windows.Forms.GroupBox
    Friend WithEvents grpReportMapping As System.Windows.Forms.GroupBox
    Friend WithEvents grpMergeDestination As System.Windows.Forms.GroupBox
    Friend WithEvents txtStoredDate As System.Windows.Forms.TextBox
    Friend WithEvents txtStoredJobNo As System.Windows.Forms.TextBox
    Friend WithEvents txtCurrentDate As System.Windows.Forms.TextBox
    Friend WithEvents txtCurrentJobNo As System.Windows.Forms.TextBox
    Friend WithEvents lblStoredReportName As System.Windows.Forms.Label
    Friend WithEvents lblStoredJobNo As System.Windows.Forms.Label
    Friend WithEvents lblStoredDate As System.Windows.Forms.Label
    Friend WithEvents lblCurrentReportName As System.Windows.Forms.Label
    Friend WithEvents lblCurrentJobNo As System.Windows.Forms.Label
    Friend WithEvents lblCurrentDate As System.Windows.Forms.Label
    Friend WithEvents optMappingSwap As System.Windows.Forms.RadioButton
    Friend WithEvents optMappingDirect As System.Windows.Forms.RadioButton
    Friend WithEvents optFillIn As System.Windows.Forms.RadioButton
    Friend WithEvents optOverWrite As System.Windows.Forms.RadioButton
    Friend WithEvents chkMergeJobDetails As System.Windows.Forms.CheckBox
    Friend WithEvents ContextMenu1 As System.Windows.Forms.ContextMenu
    Friend WithEvents zzzMenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents zzzMenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents zzzMenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents zzzMenuItem4 As System.Windows.Forms.MenuItem
    Friend WithEvents zzzMenuItem5 As System.Windows.Forms.MenuItem
    Friend WithEvents zzzMenuItem6 As System.Windows.Forms.MenuItem
    Friend WithEvents zzzMenuItem7 As System.Windows.Forms.MenuItem
    Friend WithEvents chkMergeParameters As System.Windows.Forms.CheckBox
    Friend WithEvents chkORLatB As System.Windows.Forms.CheckBox
    Friend WithEvents chkORLatA As System.Windows.Forms.CheckBox
    Friend WithEvents chkSelectB2A As System.Windows.Forms.CheckBox
    Friend WithEvents chkSelectA2B As System.Windows.Forms.CheckBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents zzzMenuItem8 As System.Windows.Forms.MenuItem
    Friend WithEvents mpgReportMerge As System.Windows.Forms.TabControl
    Friend WithEvents ReportMerge As System.Windows.Forms.TabPage
End Class
End Namespace
#End Region
