Namespace WelsaNix
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlDataLoggingToolbar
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ctlDataLoggingToolbar))
        Me.PrintMenu = New System.Windows.Forms.ContextMenu()
        Me.PrintMenuItem1 = New System.Windows.Forms.MenuItem()
        Me.PrintMenuItem2 = New System.Windows.Forms.MenuItem()
        Me.PrintMenuItem3 = New System.Windows.Forms.MenuItem()
        Me.DataLoggingToolbarButton1 = New System.Windows.Forms.ToolBarButton()
        Me.DataLoggingToolbarButton2 = New System.Windows.Forms.ToolBarButton()
        Me.DataLoggingToolbarButton3 = New System.Windows.Forms.ToolBarButton()
        Me.DataLoggingToolbarButton4 = New System.Windows.Forms.ToolBarButton()
        Me.DataLoggingToolbar = New System.Windows.Forms.ToolBar()
        Me.DataLoggingToolbarButton5 = New System.Windows.Forms.ToolBarButton()
        Me.OnSheetButtons = New System.Windows.Forms.ContextMenu()
        Me.DataLogSheetButton1 = New System.Windows.Forms.MenuItem()
        Me.DataLogSheetButton2 = New System.Windows.Forms.MenuItem()
        Me.DataLogSheetButton3 = New System.Windows.Forms.MenuItem()
        Me.DataLogSheetButton4 = New System.Windows.Forms.MenuItem()
        Me.DataLogSheetButton5 = New System.Windows.Forms.MenuItem()
        Me.DataLogSheetButton6 = New System.Windows.Forms.MenuItem()
        Me.DataLogSheetButton7 = New System.Windows.Forms.MenuItem()
        Me.DataLogMsg = New System.Windows.Forms.ContextMenu()
        Me.DataLogMsg1 = New System.Windows.Forms.MenuItem()
        Me.DataLogMsg2 = New System.Windows.Forms.MenuItem()
        Me.DataLogMsg3 = New System.Windows.Forms.MenuItem()
        Me.DataLogMsg4 = New System.Windows.Forms.MenuItem()
        Me.DataLogMsg5 = New System.Windows.Forms.MenuItem()
        Me.DataLogMsg6 = New System.Windows.Forms.MenuItem()
        Me.DataLogMsg7 = New System.Windows.Forms.MenuItem()
        Me.DataLogMsg8 = New System.Windows.Forms.MenuItem()
        Me.DataLogMsg9 = New System.Windows.Forms.MenuItem()
        Me.DataLogMsg10 = New System.Windows.Forms.MenuItem()
        Me.DataLogMsg11 = New System.Windows.Forms.MenuItem()
        Me.DataLogMsg12 = New System.Windows.Forms.MenuItem()
        Me.DataLogMsg13 = New System.Windows.Forms.MenuItem()
        Me.DataLogMsg14 = New System.Windows.Forms.MenuItem()
        Me.LogFileTags = New System.Windows.Forms.ContextMenu()
        Me.LogFileTag1 = New System.Windows.Forms.MenuItem()
        Me.LogFileTag2 = New System.Windows.Forms.MenuItem()
        Me.LogFileTag3 = New System.Windows.Forms.MenuItem()
        Me.LogFileTag4 = New System.Windows.Forms.MenuItem()
        Me.LogFileTag5 = New System.Windows.Forms.MenuItem()
        Me.LogFileTag6 = New System.Windows.Forms.MenuItem()
        Me.LogFileTag7 = New System.Windows.Forms.MenuItem()
        Me.LogFileTag8 = New System.Windows.Forms.MenuItem()
        Me.ShowBottomMenu = New System.Windows.Forms.ContextMenu()
        Me.ShowBottomMenuItem1 = New System.Windows.Forms.MenuItem()
        Me.ShowBottomMenuItem2 = New System.Windows.Forms.MenuItem()
        Me.SuspendLayout()
        '
        'PrintMenu
        '
        Me.PrintMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.PrintMenuItem1, Me.PrintMenuItem2, Me.PrintMenuItem3})
        '
        'PrintMenuItem1
        '
        Me.PrintMenuItem1.Index = 0
        resources.ApplyResources(Me.PrintMenuItem1, "PrintMenuItem1")
        '
        'PrintMenuItem2
        '
        Me.PrintMenuItem2.Index = 1
        resources.ApplyResources(Me.PrintMenuItem2, "PrintMenuItem2")
        '
        'PrintMenuItem3
        '
        Me.PrintMenuItem3.Index = 2
        resources.ApplyResources(Me.PrintMenuItem3, "PrintMenuItem3")
        '
        'DataLoggingToolbarButton1
        '
        Me.DataLoggingToolbarButton1.Name = "DataLoggingToolbarButton1"
        Me.DataLoggingToolbarButton1.Style = System.Windows.Forms.ToolBarButtonStyle.DropDownButton
        Me.DataLoggingToolbarButton1.Tag = "1"
        resources.ApplyResources(Me.DataLoggingToolbarButton1, "DataLoggingToolbarButton1")
        '
        'DataLoggingToolbarButton2
        '
        Me.DataLoggingToolbarButton2.Name = "DataLoggingToolbarButton2"
        Me.DataLoggingToolbarButton2.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.DataLoggingToolbarButton2.Tag = "2"
        resources.ApplyResources(Me.DataLoggingToolbarButton2, "DataLoggingToolbarButton2")
        '
        'DataLoggingToolbarButton3
        '
        Me.DataLoggingToolbarButton3.Name = "DataLoggingToolbarButton3"
        Me.DataLoggingToolbarButton3.Tag = "3"
        resources.ApplyResources(Me.DataLoggingToolbarButton3, "DataLoggingToolbarButton3")
        '
        'DataLoggingToolbarButton4
        '
        Me.DataLoggingToolbarButton4.Name = "DataLoggingToolbarButton4"
        Me.DataLoggingToolbarButton4.Tag = "4"
        resources.ApplyResources(Me.DataLoggingToolbarButton4, "DataLoggingToolbarButton4")
        '
        'DataLoggingToolbar
        '
        Me.DataLoggingToolbar.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.DataLoggingToolbarButton1, Me.DataLoggingToolbarButton2, Me.DataLoggingToolbarButton3, Me.DataLoggingToolbarButton4, Me.DataLoggingToolbarButton5})
        resources.ApplyResources(Me.DataLoggingToolbar, "DataLoggingToolbar")
        Me.DataLoggingToolbar.Name = "DataLoggingToolbar"
        Me.DataLoggingToolbar.Tag = "1002243"
        '
        'DataLoggingToolbarButton5
        '
        Me.DataLoggingToolbarButton5.Name = "DataLoggingToolbarButton5"
        Me.DataLoggingToolbarButton5.Style = System.Windows.Forms.ToolBarButtonStyle.DropDownButton
        Me.DataLoggingToolbarButton5.Tag = "5"
        resources.ApplyResources(Me.DataLoggingToolbarButton5, "DataLoggingToolbarButton5")
        '
        'OnSheetButtons
        '
        Me.OnSheetButtons.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.DataLogSheetButton1, Me.DataLogSheetButton2, Me.DataLogSheetButton3, Me.DataLogSheetButton4, Me.DataLogSheetButton5, Me.DataLogSheetButton6, Me.DataLogSheetButton7})
        '
        'DataLogSheetButton1
        '
        Me.DataLogSheetButton1.Index = 0
        resources.ApplyResources(Me.DataLogSheetButton1, "DataLogSheetButton1")
        '
        'DataLogSheetButton2
        '
        Me.DataLogSheetButton2.Index = 1
        resources.ApplyResources(Me.DataLogSheetButton2, "DataLogSheetButton2")
        '
        'DataLogSheetButton3
        '
        Me.DataLogSheetButton3.Index = 2
        resources.ApplyResources(Me.DataLogSheetButton3, "DataLogSheetButton3")
        '
        'DataLogSheetButton4
        '
        Me.DataLogSheetButton4.Index = 3
        resources.ApplyResources(Me.DataLogSheetButton4, "DataLogSheetButton4")
        '
        'DataLogSheetButton5
        '
        Me.DataLogSheetButton5.Index = 4
        resources.ApplyResources(Me.DataLogSheetButton5, "DataLogSheetButton5")
        '
        'DataLogSheetButton6
        '
        Me.DataLogSheetButton6.Index = 5
        resources.ApplyResources(Me.DataLogSheetButton6, "DataLogSheetButton6")
        '
        'DataLogSheetButton7
        '
        Me.DataLogSheetButton7.Index = 6
        resources.ApplyResources(Me.DataLogSheetButton7, "DataLogSheetButton7")
        '
        'DataLogMsg
        '
        Me.DataLogMsg.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.DataLogMsg1, Me.DataLogMsg2, Me.DataLogMsg3, Me.DataLogMsg4, Me.DataLogMsg5, Me.DataLogMsg6, Me.DataLogMsg7, Me.DataLogMsg8, Me.DataLogMsg9, Me.DataLogMsg10, Me.DataLogMsg11, Me.DataLogMsg12, Me.DataLogMsg13, Me.DataLogMsg14})
        Me.DataLogMsg.Tag = "Text to appear on sheet or msgbox"
        '
        'DataLogMsg1
        '
        Me.DataLogMsg1.Index = 0
        Me.DataLogMsg1.Tag = ""
        resources.ApplyResources(Me.DataLogMsg1, "DataLogMsg1")
        '
        'DataLogMsg2
        '
        Me.DataLogMsg2.Index = 1
        resources.ApplyResources(Me.DataLogMsg2, "DataLogMsg2")
        '
        'DataLogMsg3
        '
        Me.DataLogMsg3.Index = 2
        resources.ApplyResources(Me.DataLogMsg3, "DataLogMsg3")
        '
        'DataLogMsg4
        '
        Me.DataLogMsg4.Index = 3
        resources.ApplyResources(Me.DataLogMsg4, "DataLogMsg4")
        '
        'DataLogMsg5
        '
        Me.DataLogMsg5.Index = 4
        resources.ApplyResources(Me.DataLogMsg5, "DataLogMsg5")
        '
        'DataLogMsg6
        '
        Me.DataLogMsg6.Index = 5
        resources.ApplyResources(Me.DataLogMsg6, "DataLogMsg6")
        '
        'DataLogMsg7
        '
        Me.DataLogMsg7.Index = 6
        resources.ApplyResources(Me.DataLogMsg7, "DataLogMsg7")
        '
        'DataLogMsg8
        '
        Me.DataLogMsg8.Index = 7
        resources.ApplyResources(Me.DataLogMsg8, "DataLogMsg8")
        '
        'DataLogMsg9
        '
        Me.DataLogMsg9.Index = 8
        resources.ApplyResources(Me.DataLogMsg9, "DataLogMsg9")
        '
        'DataLogMsg10
        '
        Me.DataLogMsg10.Index = 9
        resources.ApplyResources(Me.DataLogMsg10, "DataLogMsg10")
        '
        'DataLogMsg11
        '
        Me.DataLogMsg11.Index = 10
        resources.ApplyResources(Me.DataLogMsg11, "DataLogMsg11")
        '
        'DataLogMsg12
        '
        Me.DataLogMsg12.Index = 11
        resources.ApplyResources(Me.DataLogMsg12, "DataLogMsg12")
        '
        'DataLogMsg13
        '
        Me.DataLogMsg13.Index = 12
        resources.ApplyResources(Me.DataLogMsg13, "DataLogMsg13")
        '
        'DataLogMsg14
        '
        Me.DataLogMsg14.Index = 13
        resources.ApplyResources(Me.DataLogMsg14, "DataLogMsg14")
        '
        'LogFileTags
        '
        Me.LogFileTags.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.LogFileTag1, Me.LogFileTag2, Me.LogFileTag3, Me.LogFileTag4, Me.LogFileTag5, Me.LogFileTag6, Me.LogFileTag7, Me.LogFileTag8})
        '
        'LogFileTag1
        '
        Me.LogFileTag1.Index = 0
        Me.LogFileTag1.Tag = ""
        resources.ApplyResources(Me.LogFileTag1, "LogFileTag1")
        '
        'LogFileTag2
        '
        Me.LogFileTag2.Index = 1
        resources.ApplyResources(Me.LogFileTag2, "LogFileTag2")
        '
        'LogFileTag3
        '
        Me.LogFileTag3.Index = 2
        resources.ApplyResources(Me.LogFileTag3, "LogFileTag3")
        '
        'LogFileTag4
        '
        Me.LogFileTag4.Index = 3
        resources.ApplyResources(Me.LogFileTag4, "LogFileTag4")
        '
        'LogFileTag5
        '
        Me.LogFileTag5.Index = 4
        resources.ApplyResources(Me.LogFileTag5, "LogFileTag5")
        '
        'LogFileTag6
        '
        Me.LogFileTag6.Index = 5
        resources.ApplyResources(Me.LogFileTag6, "LogFileTag6")
        '
        'LogFileTag7
        '
        Me.LogFileTag7.Index = 6
        resources.ApplyResources(Me.LogFileTag7, "LogFileTag7")
        '
        'LogFileTag8
        '
        Me.LogFileTag8.Index = 7
        resources.ApplyResources(Me.LogFileTag8, "LogFileTag8")
        '
        'ShowBottomMenu
        '
        Me.ShowBottomMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.ShowBottomMenuItem1, Me.ShowBottomMenuItem2})
        '
        'ShowBottomMenuItem1
        '
        Me.ShowBottomMenuItem1.Index = 0
        resources.ApplyResources(Me.ShowBottomMenuItem1, "ShowBottomMenuItem1")
        '
        'ShowBottomMenuItem2
        '
        Me.ShowBottomMenuItem2.Index = 1
        resources.ApplyResources(Me.ShowBottomMenuItem2, "ShowBottomMenuItem2")
        '
        'ctlDataLoggingToolbar
        '
        Me.Controls.Add(Me.DataLoggingToolbar)
        Me.Name = "ctlDataLoggingToolbar"
        resources.ApplyResources(Me, "$this")
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents PrintMenu As System.Windows.Forms.ContextMenu
    Friend WithEvents PrintMenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents PrintMenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents DataLoggingToolbarButton1 As System.Windows.Forms.ToolBarButton
    Friend WithEvents DataLoggingToolbarButton2 As System.Windows.Forms.ToolBarButton
    Friend WithEvents DataLoggingToolbarButton3 As System.Windows.Forms.ToolBarButton
    Friend WithEvents DataLoggingToolbarButton4 As System.Windows.Forms.ToolBarButton
    Friend WithEvents DataLoggingToolbar As System.Windows.Forms.ToolBar
    Friend WithEvents PrintMenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents OnSheetButtons As System.Windows.Forms.ContextMenu
    Friend WithEvents DataLogSheetButton1 As System.Windows.Forms.MenuItem
    Friend WithEvents DataLogSheetButton2 As System.Windows.Forms.MenuItem
    Friend WithEvents DataLogSheetButton3 As System.Windows.Forms.MenuItem
    Friend WithEvents DataLogSheetButton4 As System.Windows.Forms.MenuItem
    Friend WithEvents DataLogSheetButton5 As System.Windows.Forms.MenuItem
    Friend WithEvents DataLogSheetButton6 As System.Windows.Forms.MenuItem
    Friend WithEvents DataLogMsg As System.Windows.Forms.ContextMenu
    Friend WithEvents DataLogMsg1 As System.Windows.Forms.MenuItem
    Friend WithEvents DataLogMsg2 As System.Windows.Forms.MenuItem
    Friend WithEvents DataLogMsg3 As System.Windows.Forms.MenuItem
    Friend WithEvents DataLogMsg4 As System.Windows.Forms.MenuItem
    Friend WithEvents DataLogMsg5 As System.Windows.Forms.MenuItem
    Friend WithEvents DataLogMsg6 As System.Windows.Forms.MenuItem
    Friend WithEvents DataLogMsg7 As System.Windows.Forms.MenuItem
    Friend WithEvents DataLogMsg8 As System.Windows.Forms.MenuItem
    Friend WithEvents DataLogMsg9 As System.Windows.Forms.MenuItem
    Friend WithEvents DataLogMsg10 As System.Windows.Forms.MenuItem
    Friend WithEvents DataLogMsg11 As System.Windows.Forms.MenuItem
    Friend WithEvents DataLogMsg12 As System.Windows.Forms.MenuItem
    Friend WithEvents LogFileTags As System.Windows.Forms.ContextMenu
    Friend WithEvents LogFileTag1 As System.Windows.Forms.MenuItem
    Friend WithEvents LogFileTag2 As System.Windows.Forms.MenuItem
    Friend WithEvents LogFileTag3 As System.Windows.Forms.MenuItem
    Friend WithEvents LogFileTag4 As System.Windows.Forms.MenuItem
    Friend WithEvents LogFileTag5 As System.Windows.Forms.MenuItem
    Friend WithEvents LogFileTag6 As System.Windows.Forms.MenuItem
    Friend WithEvents LogFileTag7 As System.Windows.Forms.MenuItem
    Friend WithEvents DataLoggingToolbarButton5 As System.Windows.Forms.ToolBarButton
    Friend WithEvents ShowBottomMenu As System.Windows.Forms.ContextMenu
    Friend WithEvents ShowBottomMenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents ShowBottomMenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents DataLogMsg13 As System.Windows.Forms.MenuItem
    Friend WithEvents DataLogMsg14 As System.Windows.Forms.MenuItem
    Friend WithEvents LogFileTag8 As System.Windows.Forms.MenuItem
    Friend WithEvents DataLogSheetButton7 As System.Windows.Forms.MenuItem

End Class
End Namespace
