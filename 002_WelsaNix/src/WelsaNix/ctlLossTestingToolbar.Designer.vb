Namespace WelsaNix
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlLossTestingToolbar
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
    Friend WithEvents LossTestingToolbar As System.Windows.Forms.ToolBar
    Friend WithEvents LossTestingToolbarButton1 As System.Windows.Forms.ToolBarButton
    Friend WithEvents LossTestingToolbarButton2 As System.Windows.Forms.ToolBarButton
    Friend WithEvents LossTestingToolbarButton5 As System.Windows.Forms.ToolBarButton
    Friend WithEvents ShowHideMenu As System.Windows.Forms.ContextMenu
    Friend WithEvents ShowHideMenu1 As System.Windows.Forms.MenuItem
    Friend WithEvents ShowHideMenu2 As System.Windows.Forms.MenuItem
    Friend WithEvents ShowHideMenu3 As System.Windows.Forms.MenuItem
    Friend WithEvents ShowHideMenu4 As System.Windows.Forms.MenuItem
    Friend WithEvents ShowHideMenu5 As System.Windows.Forms.MenuItem
    Friend WithEvents ShowHideMenu6 As System.Windows.Forms.MenuItem
    Friend WithEvents EditingWarning1 As System.Windows.Forms.MenuItem
    Friend WithEvents LossTestingToolbarButton3 As System.Windows.Forms.ToolBarButton
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim appReader As System.Configuration.AppSettingsReader
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ctlLossTestingToolbar))
        appReader = New System.Configuration.AppSettingsReader
        Me.LossTestingToolbar = New System.Windows.Forms.ToolBar
        Me.LossTestingToolbarButton1 = New System.Windows.Forms.ToolBarButton
        Me.LossTestingToolbarButton2 = New System.Windows.Forms.ToolBarButton
        Me.LossTestingToolbarButton5 = New System.Windows.Forms.ToolBarButton
        Me.ShowHideMenu = New System.Windows.Forms.ContextMenu
        Me.ShowHideMenu1 = New System.Windows.Forms.MenuItem
        Me.ShowHideMenu2 = New System.Windows.Forms.MenuItem
        Me.ShowHideMenu3 = New System.Windows.Forms.MenuItem
        Me.ShowHideMenu4 = New System.Windows.Forms.MenuItem
        Me.ShowHideMenu5 = New System.Windows.Forms.MenuItem
        Me.ShowHideMenu6 = New System.Windows.Forms.MenuItem
        Me.EditingWarning1 = New System.Windows.Forms.MenuItem
        Me.SuspendLayout()
        '
        'LossTestingToolbar
        '
        Me.LossTestingToolbar.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.LossTestingToolbarButton1, Me.LossTestingToolbarButton2, Me.LossTestingToolbarButton5})
        resources.ApplyResources(Me.LossTestingToolbar, "LossTestingToolbar")
        Me.LossTestingToolbar.Name = "LossTestingToolbar"
        Me.LossTestingToolbar.Tag = "1002243"
        '
        'LossTestingToolbarButton1
        '
        Me.LossTestingToolbarButton1.Name = "LossTestingToolbarButton1"
        Me.LossTestingToolbarButton1.Style = System.Windows.Forms.ToolBarButtonStyle.DropDownButton
        resources.ApplyResources(Me.LossTestingToolbarButton1, "LossTestingToolbarButton1")
        '
        'LossTestingToolbarButton2
        '
        Me.LossTestingToolbarButton2.Name = "LossTestingToolbarButton2"
        Me.LossTestingToolbarButton2.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.LossTestingToolbarButton2.Tag = "1"
        Me.LossTestingToolbarButton2.Text = CType(appReader.GetValue("Disconnect", GetType(System.String)), String)
        '
        'LossTestingToolbarButton5
        '
        Me.LossTestingToolbarButton5.Name = "LossTestingToolbarButton5"
        Me.LossTestingToolbarButton5.Style = System.Windows.Forms.ToolBarButtonStyle.DropDownButton
        Me.LossTestingToolbarButton5.Tag = "33"
        resources.ApplyResources(Me.LossTestingToolbarButton5, "LossTestingToolbarButton5")
        '
        'ShowHideMenu
        '
        Me.ShowHideMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.ShowHideMenu1, Me.ShowHideMenu2, Me.ShowHideMenu3, Me.ShowHideMenu4, Me.ShowHideMenu5, Me.ShowHideMenu6, Me.EditingWarning1})
        '
        'ShowHideMenu1
        '
        Me.ShowHideMenu1.Index = 0
        resources.ApplyResources(Me.ShowHideMenu1, "ShowHideMenu1")
        '
        'ShowHideMenu2
        '
        Me.ShowHideMenu2.Index = 1
        resources.ApplyResources(Me.ShowHideMenu2, "ShowHideMenu2")
        '
        'ShowHideMenu3
        '
        Me.ShowHideMenu3.Index = 2
        resources.ApplyResources(Me.ShowHideMenu3, "ShowHideMenu3")
        '
        'ShowHideMenu4
        '
        Me.ShowHideMenu4.Index = 3
        resources.ApplyResources(Me.ShowHideMenu4, "ShowHideMenu4")
        '
        'ShowHideMenu5
        '
        Me.ShowHideMenu5.Index = 4
        resources.ApplyResources(Me.ShowHideMenu5, "ShowHideMenu5")
        '
        'ShowHideMenu6
        '
        Me.ShowHideMenu6.Index = 5
        resources.ApplyResources(Me.ShowHideMenu6, "ShowHideMenu6")
        '
        'EditingWarning1
        '
        Me.EditingWarning1.Index = 6
        resources.ApplyResources(Me.EditingWarning1, "EditingWarning1")
        '
        'ctlLossTestingToolbar
        '
        Me.Controls.Add(Me.LossTestingToolbar)
        Me.Name = "ctlLossTestingToolbar"
        resources.ApplyResources(Me, "$this")
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
End Namespace
