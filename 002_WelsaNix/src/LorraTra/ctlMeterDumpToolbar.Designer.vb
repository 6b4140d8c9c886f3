Namespace LorraTra
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlMeterDumpToolbar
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

    Friend WithEvents MeterDumpToolbar As System.Windows.Forms.ToolBar
    Friend WithEvents MeterDumpToolBarButton1 As System.Windows.Forms.ToolBarButton
    Friend WithEvents MeterDumpToolBarButton2 As System.Windows.Forms.ToolBarButton
    Friend WithEvents MeterDumpToolBarButton3 As System.Windows.Forms.ToolBarButton
    Friend WithEvents MeterDumpMsg As System.Windows.Forms.ContextMenu
    Friend WithEvents MeterDumpCell1 As System.Windows.Forms.MenuItem
    Friend WithEvents MeterDumpCell2 As System.Windows.Forms.MenuItem
    Friend WithEvents MeterDumpCell3 As System.Windows.Forms.MenuItem
    Friend WithEvents MeterDumpCell4 As System.Windows.Forms.MenuItem
    Friend WithEvents MeterDumpCell5 As System.Windows.Forms.MenuItem
    Friend WithEvents MeterDumpCell6 As System.Windows.Forms.MenuItem
    Friend WithEvents MeterDumpCell7 As System.Windows.Forms.MenuItem
    Friend WithEvents MeterDumpCell8 As System.Windows.Forms.MenuItem
    Friend WithEvents MeterDumpCell9 As System.Windows.Forms.MenuItem
    Friend WithEvents MeterDumpHeading1 As System.Windows.Forms.MenuItem
    Friend WithEvents MeterDumpHeading2 As System.Windows.Forms.MenuItem
    Friend WithEvents MeterDumpToolBarButton4 As System.Windows.Forms.ToolBarButton

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ctlMeterDumpToolbar))
        Me.MeterDumpToolbar = New System.Windows.Forms.ToolBar
        Me.MeterDumpToolBarButton1 = New System.Windows.Forms.ToolBarButton
        Me.MeterDumpToolBarButton2 = New System.Windows.Forms.ToolBarButton
        Me.MeterDumpToolBarButton3 = New System.Windows.Forms.ToolBarButton
        Me.MeterDumpToolBarButton4 = New System.Windows.Forms.ToolBarButton
        Me.MeterDumpMsg = New System.Windows.Forms.ContextMenu
        Me.MeterDumpCell1 = New System.Windows.Forms.MenuItem
        Me.MeterDumpCell2 = New System.Windows.Forms.MenuItem
        Me.MeterDumpCell3 = New System.Windows.Forms.MenuItem
        Me.MeterDumpCell4 = New System.Windows.Forms.MenuItem
        Me.MeterDumpCell5 = New System.Windows.Forms.MenuItem
        Me.MeterDumpCell6 = New System.Windows.Forms.MenuItem
        Me.MeterDumpCell7 = New System.Windows.Forms.MenuItem
        Me.MeterDumpCell8 = New System.Windows.Forms.MenuItem
        Me.MeterDumpCell9 = New System.Windows.Forms.MenuItem
        Me.MeterDumpHeading1 = New System.Windows.Forms.MenuItem
        Me.MeterDumpHeading2 = New System.Windows.Forms.MenuItem
        Me.SuspendLayout()
        '
        'MeterDumpToolbar
        '
        Me.MeterDumpToolbar.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.MeterDumpToolBarButton1, Me.MeterDumpToolBarButton2, Me.MeterDumpToolBarButton3, Me.MeterDumpToolBarButton4})
        resources.ApplyResources(Me.MeterDumpToolbar, "MeterDumpToolbar")
        Me.MeterDumpToolbar.Name = "MeterDumpToolbar"
        '
        'MeterDumpToolBarButton1
        '
        Me.MeterDumpToolBarButton1.Name = "MeterDumpToolBarButton1"
        Me.MeterDumpToolBarButton1.Style = System.Windows.Forms.ToolBarButtonStyle.DropDownButton
        resources.ApplyResources(Me.MeterDumpToolBarButton1, "MeterDumpToolBarButton1")
        '
        'MeterDumpToolBarButton2
        '
        Me.MeterDumpToolBarButton2.Name = "MeterDumpToolBarButton2"
        resources.ApplyResources(Me.MeterDumpToolBarButton2, "MeterDumpToolBarButton2")
        '
        'MeterDumpToolBarButton3
        '
        Me.MeterDumpToolBarButton3.Name = "MeterDumpToolBarButton3"
        resources.ApplyResources(Me.MeterDumpToolBarButton3, "MeterDumpToolBarButton3")
        '
        'MeterDumpToolBarButton4
        '
        Me.MeterDumpToolBarButton4.Name = "MeterDumpToolBarButton4"
        resources.ApplyResources(Me.MeterDumpToolBarButton4, "MeterDumpToolBarButton4")
        '
        'MeterDumpMsg
        '
        Me.MeterDumpMsg.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MeterDumpCell1, Me.MeterDumpCell2, Me.MeterDumpCell3, Me.MeterDumpCell4, Me.MeterDumpCell5, Me.MeterDumpCell6, Me.MeterDumpCell7, Me.MeterDumpCell8, Me.MeterDumpCell9, Me.MeterDumpHeading1, Me.MeterDumpHeading2})
        '
        'MeterDumpCell1
        '
        Me.MeterDumpCell1.Index = 0
        resources.ApplyResources(Me.MeterDumpCell1, "MeterDumpCell1")
        '
        'MeterDumpCell2
        '
        Me.MeterDumpCell2.Index = 1
        resources.ApplyResources(Me.MeterDumpCell2, "MeterDumpCell2")
        '
        'MeterDumpCell3
        '
        Me.MeterDumpCell3.Index = 2
        resources.ApplyResources(Me.MeterDumpCell3, "MeterDumpCell3")
        '
        'MeterDumpCell4
        '
        Me.MeterDumpCell4.Index = 3
        resources.ApplyResources(Me.MeterDumpCell4, "MeterDumpCell4")
        '
        'MeterDumpCell5
        '
        Me.MeterDumpCell5.Index = 4
        resources.ApplyResources(Me.MeterDumpCell5, "MeterDumpCell5")
        '
        'MeterDumpCell6
        '
        Me.MeterDumpCell6.Index = 5
        resources.ApplyResources(Me.MeterDumpCell6, "MeterDumpCell6")
        '
        'MeterDumpCell7
        '
        Me.MeterDumpCell7.Index = 6
        resources.ApplyResources(Me.MeterDumpCell7, "MeterDumpCell7")
        '
        'MeterDumpCell8
        '
        Me.MeterDumpCell8.Index = 7
        resources.ApplyResources(Me.MeterDumpCell8, "MeterDumpCell8")
        '
        'MeterDumpCell9
        '
        Me.MeterDumpCell9.Index = 8
        resources.ApplyResources(Me.MeterDumpCell9, "MeterDumpCell9")
        '
        'MeterDumpHeading1
        '
        Me.MeterDumpHeading1.Index = 9
        resources.ApplyResources(Me.MeterDumpHeading1, "MeterDumpHeading1")
        '
        'MeterDumpHeading2
        '
        Me.MeterDumpHeading2.Index = 10
        resources.ApplyResources(Me.MeterDumpHeading2, "MeterDumpHeading2")
        '
        'ctlMeterDumpToolbar
        '
        Me.Controls.Add(Me.MeterDumpToolbar)
        Me.Name = "ctlMeterDumpToolbar"
        resources.ApplyResources(Me, "$this")
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
End Namespace
