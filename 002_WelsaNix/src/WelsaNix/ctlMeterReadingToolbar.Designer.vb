Namespace WelsaNix
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlMeterReadingToolbar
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ctlMeterReadingToolbar))
        Me.MeterReadingToolbarButton1 = New System.Windows.Forms.ToolBarButton()
        Me.MeterReadingToolbar = New System.Windows.Forms.ToolBar()
        Me.OnSheetButtons = New System.Windows.Forms.ContextMenu()
        Me.MeterReadingSheetButton1 = New System.Windows.Forms.MenuItem()
        Me.MeterReadingSheetButton2 = New System.Windows.Forms.MenuItem()
        Me.MeterReadingSheetButton3 = New System.Windows.Forms.MenuItem()
        Me.MeterReadingSheetButton4 = New System.Windows.Forms.MenuItem()
        Me.MeterReadingSheetButton5 = New System.Windows.Forms.MenuItem()
        Me.MeterReadingSheetButton6 = New System.Windows.Forms.MenuItem()
        Me.OnSheetTexts = New System.Windows.Forms.ContextMenu()
        Me.MeterReadingSheetText1 = New System.Windows.Forms.MenuItem()
        Me.MeterReadingSheetText2 = New System.Windows.Forms.MenuItem()
        Me.MeterReadingSheetText3 = New System.Windows.Forms.MenuItem()
        Me.MeterReadingSheetText4 = New System.Windows.Forms.MenuItem()
        Me.MeterReadingSheetText5 = New System.Windows.Forms.MenuItem()
        Me.MeterReadingSheetText6 = New System.Windows.Forms.MenuItem()
        Me.MeterReadingSheetText7 = New System.Windows.Forms.MenuItem()
        Me.MeterReadingSheetText8 = New System.Windows.Forms.MenuItem()
        Me.MeterReadingSheetText9 = New System.Windows.Forms.MenuItem()
        Me.MeterReadingSheetText10 = New System.Windows.Forms.MenuItem()
        Me.MeterReadingSheetText11 = New System.Windows.Forms.MenuItem()
        Me.OnSheetDisplay = New System.Windows.Forms.ContextMenu()
        Me.MeterReadingDisplay1 = New System.Windows.Forms.MenuItem()
        Me.MeterReadingDisplay2 = New System.Windows.Forms.MenuItem()
        Me.MeterReadingDisplay3 = New System.Windows.Forms.MenuItem()
        Me.MeterReadingDisplay4 = New System.Windows.Forms.MenuItem()
        Me.MeterReadingDisplay5 = New System.Windows.Forms.MenuItem()
        Me.MeterReadingDisplay6 = New System.Windows.Forms.MenuItem()
        Me.MeterReadingDisplay7 = New System.Windows.Forms.MenuItem()
        Me.MeterReadingDisplay8 = New System.Windows.Forms.MenuItem()
        Me.MeterReadingDisplay9 = New System.Windows.Forms.MenuItem()
        Me.MeterReadingDisplay10 = New System.Windows.Forms.MenuItem()
        Me.MeterReadingDisplay11 = New System.Windows.Forms.MenuItem()
        Me.MeterReadingDisplay12 = New System.Windows.Forms.MenuItem()
        Me.MeterReadingDisplay13 = New System.Windows.Forms.MenuItem()
        Me.OnSheetATData = New System.Windows.Forms.ContextMenu()
        Me.MeterReadingATData1 = New System.Windows.Forms.MenuItem()
        Me.MeterReadingATData2 = New System.Windows.Forms.MenuItem()
        Me.MeterReadingATData3 = New System.Windows.Forms.MenuItem()
        Me.MeterReadingATData4 = New System.Windows.Forms.MenuItem()
        Me.MeterReadingATData5 = New System.Windows.Forms.MenuItem()
        Me.MeterReadingATData6 = New System.Windows.Forms.MenuItem()
        Me.MeterReadingATData7 = New System.Windows.Forms.MenuItem()
        Me.MeterReadingATData8 = New System.Windows.Forms.MenuItem()
        Me.OnSheetDiag = New System.Windows.Forms.ContextMenu()
        Me.MeterReadingDiag1 = New System.Windows.Forms.MenuItem()
        Me.MeterReadingDiag2 = New System.Windows.Forms.MenuItem()
        Me.MeterReadingDiag3 = New System.Windows.Forms.MenuItem()
        Me.MeterReadingDiag4 = New System.Windows.Forms.MenuItem()
        Me.SuspendLayout()
        '
        'MeterReadingToolbarButton1
        '
        Me.MeterReadingToolbarButton1.Name = "MeterReadingToolbarButton1"
        Me.MeterReadingToolbarButton1.Style = System.Windows.Forms.ToolBarButtonStyle.DropDownButton
        resources.ApplyResources(Me.MeterReadingToolbarButton1, "MeterReadingToolbarButton1")
        '
        'MeterReadingToolbar
        '
        Me.MeterReadingToolbar.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.MeterReadingToolbarButton1})
        resources.ApplyResources(Me.MeterReadingToolbar, "MeterReadingToolbar")
        Me.MeterReadingToolbar.Name = "MeterReadingToolbar"
        Me.MeterReadingToolbar.Tag = "1002243"
        '
        'OnSheetButtons
        '
        Me.OnSheetButtons.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MeterReadingSheetButton1, Me.MeterReadingSheetButton2, Me.MeterReadingSheetButton3, Me.MeterReadingSheetButton4, Me.MeterReadingSheetButton5, Me.MeterReadingSheetButton6})
        '
        'MeterReadingSheetButton1
        '
        Me.MeterReadingSheetButton1.Index = 0
        resources.ApplyResources(Me.MeterReadingSheetButton1, "MeterReadingSheetButton1")
        '
        'MeterReadingSheetButton2
        '
        Me.MeterReadingSheetButton2.Index = 1
        resources.ApplyResources(Me.MeterReadingSheetButton2, "MeterReadingSheetButton2")
        '
        'MeterReadingSheetButton3
        '
        Me.MeterReadingSheetButton3.Index = 2
        resources.ApplyResources(Me.MeterReadingSheetButton3, "MeterReadingSheetButton3")
        '
        'MeterReadingSheetButton4
        '
        Me.MeterReadingSheetButton4.Index = 3
        resources.ApplyResources(Me.MeterReadingSheetButton4, "MeterReadingSheetButton4")
        '
        'MeterReadingSheetButton5
        '
        Me.MeterReadingSheetButton5.Index = 4
        resources.ApplyResources(Me.MeterReadingSheetButton5, "MeterReadingSheetButton5")
        '
        'MeterReadingSheetButton6
        '
        Me.MeterReadingSheetButton6.Index = 5
        resources.ApplyResources(Me.MeterReadingSheetButton6, "MeterReadingSheetButton6")
        '
        'OnSheetTexts
        '
        Me.OnSheetTexts.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MeterReadingSheetText1, Me.MeterReadingSheetText2, Me.MeterReadingSheetText3, Me.MeterReadingSheetText4, Me.MeterReadingSheetText5, Me.MeterReadingSheetText6, Me.MeterReadingSheetText7, Me.MeterReadingSheetText8, Me.MeterReadingSheetText9, Me.MeterReadingSheetText10, Me.MeterReadingSheetText11})
        '
        'MeterReadingSheetText1
        '
        Me.MeterReadingSheetText1.Index = 0
        resources.ApplyResources(Me.MeterReadingSheetText1, "MeterReadingSheetText1")
        '
        'MeterReadingSheetText2
        '
        Me.MeterReadingSheetText2.Index = 1
        resources.ApplyResources(Me.MeterReadingSheetText2, "MeterReadingSheetText2")
        '
        'MeterReadingSheetText3
        '
        Me.MeterReadingSheetText3.Index = 2
        resources.ApplyResources(Me.MeterReadingSheetText3, "MeterReadingSheetText3")
        '
        'MeterReadingSheetText4
        '
        Me.MeterReadingSheetText4.Index = 3
        resources.ApplyResources(Me.MeterReadingSheetText4, "MeterReadingSheetText4")
        '
        'MeterReadingSheetText5
        '
        Me.MeterReadingSheetText5.Index = 4
        resources.ApplyResources(Me.MeterReadingSheetText5, "MeterReadingSheetText5")
        '
        'MeterReadingSheetText6
        '
        Me.MeterReadingSheetText6.Index = 5
        resources.ApplyResources(Me.MeterReadingSheetText6, "MeterReadingSheetText6")
        '
        'MeterReadingSheetText7
        '
        Me.MeterReadingSheetText7.Index = 6
        resources.ApplyResources(Me.MeterReadingSheetText7, "MeterReadingSheetText7")
        '
        'MeterReadingSheetText8
        '
        Me.MeterReadingSheetText8.Index = 7
        resources.ApplyResources(Me.MeterReadingSheetText8, "MeterReadingSheetText8")
        '
        'MeterReadingSheetText9
        '
        Me.MeterReadingSheetText9.Index = 8
        resources.ApplyResources(Me.MeterReadingSheetText9, "MeterReadingSheetText9")
        '
        'MeterReadingSheetText10
        '
        Me.MeterReadingSheetText10.Index = 9
        resources.ApplyResources(Me.MeterReadingSheetText10, "MeterReadingSheetText10")
        '
        'MeterReadingSheetText11
        '
        Me.MeterReadingSheetText11.Index = 10
        resources.ApplyResources(Me.MeterReadingSheetText11, "MeterReadingSheetText11")
        '
        'OnSheetDisplay
        '
        Me.OnSheetDisplay.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MeterReadingDisplay1, Me.MeterReadingDisplay2, Me.MeterReadingDisplay3, Me.MeterReadingDisplay4, Me.MeterReadingDisplay5, Me.MeterReadingDisplay6, Me.MeterReadingDisplay7, Me.MeterReadingDisplay8, Me.MeterReadingDisplay9, Me.MeterReadingDisplay10, Me.MeterReadingDisplay11, Me.MeterReadingDisplay12, Me.MeterReadingDisplay13})
        '
        'MeterReadingDisplay1
        '
        Me.MeterReadingDisplay1.Index = 0
        resources.ApplyResources(Me.MeterReadingDisplay1, "MeterReadingDisplay1")
        '
        'MeterReadingDisplay2
        '
        Me.MeterReadingDisplay2.Index = 1
        resources.ApplyResources(Me.MeterReadingDisplay2, "MeterReadingDisplay2")
        '
        'MeterReadingDisplay3
        '
        Me.MeterReadingDisplay3.Index = 2
        resources.ApplyResources(Me.MeterReadingDisplay3, "MeterReadingDisplay3")
        '
        'MeterReadingDisplay4
        '
        Me.MeterReadingDisplay4.Index = 3
        resources.ApplyResources(Me.MeterReadingDisplay4, "MeterReadingDisplay4")
        '
        'MeterReadingDisplay5
        '
        Me.MeterReadingDisplay5.Index = 4
        resources.ApplyResources(Me.MeterReadingDisplay5, "MeterReadingDisplay5")
        '
        'MeterReadingDisplay6
        '
        Me.MeterReadingDisplay6.Index = 5
        resources.ApplyResources(Me.MeterReadingDisplay6, "MeterReadingDisplay6")
        '
        'MeterReadingDisplay7
        '
        Me.MeterReadingDisplay7.Index = 6
        resources.ApplyResources(Me.MeterReadingDisplay7, "MeterReadingDisplay7")
        '
        'MeterReadingDisplay8
        '
        Me.MeterReadingDisplay8.Index = 7
        resources.ApplyResources(Me.MeterReadingDisplay8, "MeterReadingDisplay8")
        '
        'MeterReadingDisplay9
        '
        Me.MeterReadingDisplay9.Index = 8
        resources.ApplyResources(Me.MeterReadingDisplay9, "MeterReadingDisplay9")
        '
        'MeterReadingDisplay10
        '
        Me.MeterReadingDisplay10.Index = 9
        resources.ApplyResources(Me.MeterReadingDisplay10, "MeterReadingDisplay10")
        '
        'MeterReadingDisplay11
        '
        Me.MeterReadingDisplay11.Index = 10
        resources.ApplyResources(Me.MeterReadingDisplay11, "MeterReadingDisplay11")
        '
        'MeterReadingDisplay12
        '
        Me.MeterReadingDisplay12.Index = 11
        resources.ApplyResources(Me.MeterReadingDisplay12, "MeterReadingDisplay12")
        '
        'MeterReadingDisplay13
        '
        Me.MeterReadingDisplay13.Index = 12
        resources.ApplyResources(Me.MeterReadingDisplay13, "MeterReadingDisplay13")
        '
        'OnSheetATData
        '
        Me.OnSheetATData.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MeterReadingATData1, Me.MeterReadingATData2, Me.MeterReadingATData3, Me.MeterReadingATData4, Me.MeterReadingATData5, Me.MeterReadingATData6, Me.MeterReadingATData7, Me.MeterReadingATData8})
        '
        'MeterReadingATData1
        '
        Me.MeterReadingATData1.Index = 0
        resources.ApplyResources(Me.MeterReadingATData1, "MeterReadingATData1")
        '
        'MeterReadingATData2
        '
        Me.MeterReadingATData2.Index = 1
        resources.ApplyResources(Me.MeterReadingATData2, "MeterReadingATData2")
        '
        'MeterReadingATData3
        '
        Me.MeterReadingATData3.Index = 2
        resources.ApplyResources(Me.MeterReadingATData3, "MeterReadingATData3")
        '
        'MeterReadingATData4
        '
        Me.MeterReadingATData4.Index = 3
        resources.ApplyResources(Me.MeterReadingATData4, "MeterReadingATData4")
        '
        'MeterReadingATData5
        '
        Me.MeterReadingATData5.Index = 4
        resources.ApplyResources(Me.MeterReadingATData5, "MeterReadingATData5")
        '
        'MeterReadingATData6
        '
        Me.MeterReadingATData6.Index = 5
        resources.ApplyResources(Me.MeterReadingATData6, "MeterReadingATData6")
        '
        'MeterReadingATData7
        '
        Me.MeterReadingATData7.Index = 6
        resources.ApplyResources(Me.MeterReadingATData7, "MeterReadingATData7")
        '
        'MeterReadingATData8
        '
        Me.MeterReadingATData8.Index = 7
        resources.ApplyResources(Me.MeterReadingATData8, "MeterReadingATData8")
        '
        'OnSheetDiag
        '
        Me.OnSheetDiag.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MeterReadingDiag1, Me.MeterReadingDiag2, Me.MeterReadingDiag3, Me.MeterReadingDiag4})
        '
        'MeterReadingDiag1
        '
        Me.MeterReadingDiag1.Index = 0
        resources.ApplyResources(Me.MeterReadingDiag1, "MeterReadingDiag1")
        '
        'MeterReadingDiag2
        '
        Me.MeterReadingDiag2.Index = 1
        resources.ApplyResources(Me.MeterReadingDiag2, "MeterReadingDiag2")
        '
        'MeterReadingDiag3
        '
        Me.MeterReadingDiag3.Index = 2
        resources.ApplyResources(Me.MeterReadingDiag3, "MeterReadingDiag3")
        '
        'MeterReadingDiag4
        '
        Me.MeterReadingDiag4.Index = 3
        resources.ApplyResources(Me.MeterReadingDiag4, "MeterReadingDiag4")
        '
        'ctlMeterReadingToolbar
        '
        Me.Controls.Add(Me.MeterReadingToolbar)
        Me.Name = "ctlMeterReadingToolbar"
        resources.ApplyResources(Me, "$this")
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MeterReadingToolbarButton1 As System.Windows.Forms.ToolBarButton
    Friend WithEvents MeterReadingToolbar As System.Windows.Forms.ToolBar
    Friend WithEvents OnSheetButtons As System.Windows.Forms.ContextMenu
    Friend WithEvents MeterReadingSheetButton1 As System.Windows.Forms.MenuItem
    Friend WithEvents MeterReadingSheetButton2 As System.Windows.Forms.MenuItem
    Friend WithEvents MeterReadingSheetButton3 As System.Windows.Forms.MenuItem
    Friend WithEvents MeterReadingSheetButton4 As System.Windows.Forms.MenuItem
    Friend WithEvents MeterReadingSheetButton5 As System.Windows.Forms.MenuItem
    Friend WithEvents OnSheetTexts As System.Windows.Forms.ContextMenu
    Friend WithEvents MeterReadingSheetText1 As System.Windows.Forms.MenuItem
    Friend WithEvents MeterReadingSheetText2 As System.Windows.Forms.MenuItem
    Friend WithEvents MeterReadingSheetText3 As System.Windows.Forms.MenuItem
    Friend WithEvents MeterReadingSheetText4 As System.Windows.Forms.MenuItem
    Friend WithEvents MeterReadingSheetText5 As System.Windows.Forms.MenuItem
    Friend WithEvents MeterReadingSheetText6 As System.Windows.Forms.MenuItem
    Friend WithEvents OnSheetDisplay As System.Windows.Forms.ContextMenu
    Friend WithEvents MeterReadingDisplay1 As System.Windows.Forms.MenuItem
    Friend WithEvents MeterReadingDisplay2 As System.Windows.Forms.MenuItem
    Friend WithEvents MeterReadingDisplay3 As System.Windows.Forms.MenuItem
    Friend WithEvents MeterReadingDisplay6 As System.Windows.Forms.MenuItem
    Friend WithEvents MeterReadingDisplay4 As System.Windows.Forms.MenuItem
    Friend WithEvents MeterReadingDisplay7 As System.Windows.Forms.MenuItem
    Friend WithEvents MeterReadingDisplay8 As System.Windows.Forms.MenuItem
    Friend WithEvents MeterReadingDisplay9 As System.Windows.Forms.MenuItem
    Friend WithEvents MeterReadingDisplay5 As System.Windows.Forms.MenuItem
    Friend WithEvents OnSheetATData As System.Windows.Forms.ContextMenu
    Friend WithEvents MeterReadingATData1 As System.Windows.Forms.MenuItem
    Friend WithEvents MeterReadingATData2 As System.Windows.Forms.MenuItem
    Friend WithEvents MeterReadingATData3 As System.Windows.Forms.MenuItem
    Friend WithEvents MeterReadingATData4 As System.Windows.Forms.MenuItem
    Friend WithEvents MeterReadingATData5 As System.Windows.Forms.MenuItem
    Friend WithEvents MeterReadingATData6 As System.Windows.Forms.MenuItem
    Friend WithEvents OnSheetDiag As System.Windows.Forms.ContextMenu
    Friend WithEvents MeterReadingDiag1 As System.Windows.Forms.MenuItem
    Friend WithEvents MeterReadingDiag2 As System.Windows.Forms.MenuItem
    Friend WithEvents MeterReadingDiag3 As System.Windows.Forms.MenuItem
    Friend WithEvents MeterReadingDisplay10 As System.Windows.Forms.MenuItem
    Friend WithEvents MeterReadingDisplay11 As System.Windows.Forms.MenuItem
    Friend WithEvents MeterReadingDiag4 As System.Windows.Forms.MenuItem
    Friend WithEvents MeterReadingDisplay12 As System.Windows.Forms.MenuItem
    Friend WithEvents MeterReadingDisplay13 As System.Windows.Forms.MenuItem
    Friend WithEvents MeterReadingSheetText7 As System.Windows.Forms.MenuItem
    Friend WithEvents MeterReadingATData7 As System.Windows.Forms.MenuItem
    Friend WithEvents MeterReadingATData8 As System.Windows.Forms.MenuItem
    Friend WithEvents MeterReadingSheetText8 As System.Windows.Forms.MenuItem
    Friend WithEvents MeterReadingSheetText9 As System.Windows.Forms.MenuItem
    Friend WithEvents MeterReadingSheetText10 As System.Windows.Forms.MenuItem
    Friend WithEvents MeterReadingSheetText11 As System.Windows.Forms.MenuItem
    Friend WithEvents MeterReadingSheetButton6 As System.Windows.Forms.MenuItem

End Class
End Namespace
