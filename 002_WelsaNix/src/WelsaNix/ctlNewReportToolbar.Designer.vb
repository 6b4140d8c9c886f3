Namespace WelsaNix
Partial Class ctlNewReportToolbar
    Inherits System.Windows.Forms.UserControl

    'UserControl1 overrides dispose to clean up the component list.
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

    Friend WithEvents NewReportToolbar As System.Windows.Forms.ToolBar
    Friend WithEvents NewReportToolBarButton1 As System.Windows.Forms.ToolBarButton
    Friend WithEvents NewReportToolBarButton2 As System.Windows.Forms.ToolBarButton
    Friend WithEvents NewReportToolBarButton3 As System.Windows.Forms.ToolBarButton
    Friend WithEvents NewReportToolBarButton4 As System.Windows.Forms.ToolBarButton
    Friend WithEvents NewReportToolBarButton5 As System.Windows.Forms.ToolBarButton
    Friend WithEvents NewReportMsg As System.Windows.Forms.ContextMenu
    Friend WithEvents NewReportCell1 As System.Windows.Forms.MenuItem

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ctlNewReportToolbar))
        Me.NewReportToolbar = New System.Windows.Forms.ToolBar
        Me.NewReportToolBarButton1 = New System.Windows.Forms.ToolBarButton
        Me.NewReportToolBarButton2 = New System.Windows.Forms.ToolBarButton
        Me.NewReportToolBarButton3 = New System.Windows.Forms.ToolBarButton
        Me.NewReportToolBarButton4 = New System.Windows.Forms.ToolBarButton
        Me.NewReportToolBarButton5 = New System.Windows.Forms.ToolBarButton
        Me.NewReportMsg = New System.Windows.Forms.ContextMenu
        Me.NewReportCell1 = New System.Windows.Forms.MenuItem
        Me.SuspendLayout()
        '
        'NewReportToolbar
        '
        Me.NewReportToolbar.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.NewReportToolBarButton1, Me.NewReportToolBarButton2, Me.NewReportToolBarButton3, Me.NewReportToolBarButton4, Me.NewReportToolBarButton5})
        resources.ApplyResources(Me.NewReportToolbar, "NewReportToolbar")
        Me.NewReportToolbar.Name = "NewReportToolbar"
        '
        'NewReportToolBarButton1
        '
        Me.NewReportToolBarButton1.Name = "NewReportToolBarButton1"
        Me.NewReportToolBarButton1.Style = System.Windows.Forms.ToolBarButtonStyle.DropDownButton
        resources.ApplyResources(Me.NewReportToolBarButton1, "NewReportToolBarButton1")
        '
        'NewReportToolBarButton2
        '
        Me.NewReportToolBarButton2.Name = "NewReportToolBarButton2"
        resources.ApplyResources(Me.NewReportToolBarButton2, "NewReportToolBarButton2")
        '
        'NewReportToolBarButton3
        '
        Me.NewReportToolBarButton3.Name = "NewReportToolBarButton3"
        resources.ApplyResources(Me.NewReportToolBarButton3, "NewReportToolBarButton3")
        '
        'NewReportToolBarButton4
        '
        Me.NewReportToolBarButton4.Name = "NewReportToolBarButton4"
        resources.ApplyResources(Me.NewReportToolBarButton4, "NewReportToolBarButton4")
        '
        'NewReportToolBarButton5
        '
        Me.NewReportToolBarButton5.Name = "NewReportToolBarButton5"
        resources.ApplyResources(Me.NewReportToolBarButton5, "NewReportToolBarButton5")
        '
        'NewReportMsg
        '
        Me.NewReportMsg.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.NewReportCell1})
        '
        'NewReportCell1
        '
        Me.NewReportCell1.Index = 0
        resources.ApplyResources(Me.NewReportCell1, "NewReportCell1")
        '
        'ctlNewReportToolbar
        '
        Me.Controls.Add(Me.NewReportToolbar)
        Me.Name = "ctlNewReportToolbar"
        resources.ApplyResources(Me, "$this")
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
End Namespace
