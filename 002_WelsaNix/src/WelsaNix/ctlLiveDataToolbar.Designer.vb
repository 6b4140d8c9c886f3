Namespace WelsaNix
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlLiveDataToolbar
    Inherits System.Windows.Forms.UserControl

    'The UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    Friend WithEvents SetupMenu As System.Windows.Forms.ContextMenu
    Friend WithEvents SetupMenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents SetupMenuItem4 As System.Windows.Forms.MenuItem
    Friend WithEvents ClearMenu As System.Windows.Forms.ContextMenu
    Friend WithEvents ClearMenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents ClearMenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents ClearMenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents ClearMenuItem4 As System.Windows.Forms.MenuItem
    Friend WithEvents ClearMenuItem5 As System.Windows.Forms.MenuItem
    Friend WithEvents SetupMenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents LiveDataToolbar As System.Windows.Forms.ToolBar
    Friend WithEvents LiveDataToolbarButton1 As System.Windows.Forms.ToolBarButton
    Friend WithEvents LiveDataToolbarButton2 As System.Windows.Forms.ToolBarButton
    Friend WithEvents LiveDataToolbarButton3 As System.Windows.Forms.ToolBarButton
    Friend WithEvents LiveDataToolbarButton4 As System.Windows.Forms.ToolBarButton
    Friend WithEvents LiveDataMsg As System.Windows.Forms.ContextMenu
    Friend WithEvents LiveDataMsg1 As System.Windows.Forms.MenuItem
    Friend WithEvents LiveDataMsg3 As System.Windows.Forms.MenuItem
    Friend WithEvents LiveDataMsg4 As System.Windows.Forms.MenuItem
    Friend WithEvents LiveDataMsg5 As System.Windows.Forms.MenuItem
    Friend WithEvents LiveDataMsg6 As System.Windows.Forms.MenuItem
    Friend WithEvents TestDataMenu As System.Windows.Forms.ContextMenu
    Friend WithEvents TestDataMenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents TestDataMenuItem4 As System.Windows.Forms.MenuItem
    Friend WithEvents TestDataMenuItem5 As System.Windows.Forms.MenuItem
    Friend WithEvents LiveDataToolbarButton6 As System.Windows.Forms.ToolBarButton
    Friend WithEvents TestDataMenuItem6 As System.Windows.Forms.MenuItem
    Friend WithEvents LiveDataMsg7 As System.Windows.Forms.MenuItem
    Friend WithEvents LiveDataMsg8 As System.Windows.Forms.MenuItem
    Friend WithEvents LiveDataMsg9 As System.Windows.Forms.MenuItem
    Friend WithEvents LiveDataMsg10 As System.Windows.Forms.MenuItem
    Friend WithEvents LiveDataMsg11 As System.Windows.Forms.MenuItem
    Friend WithEvents LiveDataMsg12 As System.Windows.Forms.MenuItem
    Friend WithEvents LiveDataMsg13 As System.Windows.Forms.MenuItem
    Friend WithEvents LiveDataMsg14 As System.Windows.Forms.MenuItem
    Friend WithEvents LiveDataMsg15 As System.Windows.Forms.MenuItem
    Friend WithEvents LiveDataMsg16 As System.Windows.Forms.MenuItem
    Friend WithEvents LiveDataMsg17 As System.Windows.Forms.MenuItem
    Friend WithEvents SetupMenuItem5 As System.Windows.Forms.MenuItem
    Friend WithEvents SetupMenuItem6 As System.Windows.Forms.MenuItem
    Friend WithEvents LiveDataMsg18 As System.Windows.Forms.MenuItem
    Friend WithEvents LiveDataMsg19 As System.Windows.Forms.MenuItem
    Friend WithEvents LiveDataMsg20 As System.Windows.Forms.MenuItem
    Friend WithEvents LiveDataMsg21 As System.Windows.Forms.MenuItem
    Friend WithEvents LiveDataMsg22 As System.Windows.Forms.MenuItem
    Friend WithEvents ShowHideMenu As System.Windows.Forms.ContextMenu
    Friend WithEvents ShowHideMenu1 As System.Windows.Forms.MenuItem
    Friend WithEvents ShowHideMenu2 As System.Windows.Forms.MenuItem
    Friend WithEvents ShowHideMenu3 As System.Windows.Forms.MenuItem
    Friend WithEvents ShowHideMenu4 As System.Windows.Forms.MenuItem
    Friend WithEvents ShowHideMenu5 As System.Windows.Forms.MenuItem
    Friend WithEvents ShowHideMenu6 As System.Windows.Forms.MenuItem
    Friend WithEvents LiveDataMsg23 As System.Windows.Forms.MenuItem
    Friend WithEvents SetupMenuItem1 As MenuItem
    Friend WithEvents MeterLink2Way As MenuItem
    Friend WithEvents MeterLinkBtoA As MenuItem
    Friend WithEvents MeterLinkAtoB As MenuItem
    Friend WithEvents LiveDataMsg2_ As MenuItem
    Friend WithEvents MeterLinkNone As MenuItem
    Friend WithEvents LiveDataMsg24 As MenuItem
    Friend WithEvents TestDataMenuItem7 As MenuItem
    Friend WithEvents TestDataMenuItem8 As MenuItem
    Friend WithEvents TestDataMenuItem9 As MenuItem
    Friend WithEvents SetupMenuItem7 As MenuItem
    Friend WithEvents SetupMenuItem8 As MenuItem
    Friend WithEvents SetupMenuItem9 As MenuItem
    Friend WithEvents SetupMenuItem10 As MenuItem
    Friend WithEvents LiveDataMsg25 As MenuItem
    Friend WithEvents LiveDataMsg26 As MenuItem
    Friend WithEvents LiveDataMsg27 As MenuItem
    Friend WithEvents LiveDataMsg28 As MenuItem
    Friend WithEvents LiveDataMsg29 As MenuItem
    Friend WithEvents LiveDataMsg30 As MenuItem
    Friend WithEvents LiveDataMsg31 As MenuItem
    Friend WithEvents LiveDataMsg32 As MenuItem
    Friend WithEvents LiveDataMsg33 As MenuItem
    Friend WithEvents LiveDataMsg34 As MenuItem
    Friend WithEvents LiveDataMsg35 As MenuItem
    Friend WithEvents LiveDataMsg36 As MenuItem
    Friend WithEvents LiveDataMsg37 As MenuItem
    Friend WithEvents LiveDataMsg38 As MenuItem
    Friend WithEvents LiveDataMsg39 As MenuItem
    Friend WithEvents LiveDataMsg40 As MenuItem
    Friend WithEvents LiveDataToolbarButton5 As ToolBarButton
    Friend WithEvents LiveDataMsg41 As MenuItem

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim configurationAppSettings As System.Configuration.AppSettingsReader
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ctlLiveDataToolbar))
        configurationAppSettings = New System.Configuration.AppSettingsReader()
        Me.LiveDataToolbar = New System.Windows.Forms.ToolBar()
        Me.LiveDataToolbarButton1 = New System.Windows.Forms.ToolBarButton()
        Me.LiveDataToolbarButton2 = New System.Windows.Forms.ToolBarButton()
        Me.LiveDataToolbarButton3 = New System.Windows.Forms.ToolBarButton()
        Me.LiveDataToolbarButton4 = New System.Windows.Forms.ToolBarButton()
        Me.LiveDataToolbarButton5 = New System.Windows.Forms.ToolBarButton()
        Me.LiveDataToolbarButton6 = New System.Windows.Forms.ToolBarButton()
        Me.SetupMenu = New System.Windows.Forms.ContextMenu()
        Me.SetupMenuItem2 = New System.Windows.Forms.MenuItem()
        Me.SetupMenuItem3 = New System.Windows.Forms.MenuItem()
        Me.SetupMenuItem1 = New System.Windows.Forms.MenuItem()
        Me.SetupMenuItem4 = New System.Windows.Forms.MenuItem()
        Me.SetupMenuItem5 = New System.Windows.Forms.MenuItem()
        Me.SetupMenuItem6 = New System.Windows.Forms.MenuItem()
        Me.SetupMenuItem7 = New System.Windows.Forms.MenuItem()
        Me.SetupMenuItem8 = New System.Windows.Forms.MenuItem()
        Me.SetupMenuItem9 = New System.Windows.Forms.MenuItem()
        Me.SetupMenuItem10 = New System.Windows.Forms.MenuItem()
        Me.ClearMenu = New System.Windows.Forms.ContextMenu()
        Me.ClearMenuItem1 = New System.Windows.Forms.MenuItem()
        Me.ClearMenuItem2 = New System.Windows.Forms.MenuItem()
        Me.ClearMenuItem3 = New System.Windows.Forms.MenuItem()
        Me.ClearMenuItem4 = New System.Windows.Forms.MenuItem()
        Me.ClearMenuItem5 = New System.Windows.Forms.MenuItem()
        Me.LiveDataMsg = New System.Windows.Forms.ContextMenu()
        Me.LiveDataMsg1 = New System.Windows.Forms.MenuItem()
        Me.LiveDataMsg2_ = New System.Windows.Forms.MenuItem()
        Me.LiveDataMsg3 = New System.Windows.Forms.MenuItem()
        Me.LiveDataMsg4 = New System.Windows.Forms.MenuItem()
        Me.LiveDataMsg5 = New System.Windows.Forms.MenuItem()
        Me.LiveDataMsg6 = New System.Windows.Forms.MenuItem()
        Me.LiveDataMsg7 = New System.Windows.Forms.MenuItem()
        Me.LiveDataMsg8 = New System.Windows.Forms.MenuItem()
        Me.LiveDataMsg9 = New System.Windows.Forms.MenuItem()
        Me.LiveDataMsg10 = New System.Windows.Forms.MenuItem()
        Me.LiveDataMsg11 = New System.Windows.Forms.MenuItem()
        Me.LiveDataMsg12 = New System.Windows.Forms.MenuItem()
        Me.LiveDataMsg13 = New System.Windows.Forms.MenuItem()
        Me.LiveDataMsg14 = New System.Windows.Forms.MenuItem()
        Me.LiveDataMsg15 = New System.Windows.Forms.MenuItem()
        Me.LiveDataMsg16 = New System.Windows.Forms.MenuItem()
        Me.LiveDataMsg17 = New System.Windows.Forms.MenuItem()
        Me.LiveDataMsg18 = New System.Windows.Forms.MenuItem()
        Me.LiveDataMsg19 = New System.Windows.Forms.MenuItem()
        Me.LiveDataMsg20 = New System.Windows.Forms.MenuItem()
        Me.LiveDataMsg21 = New System.Windows.Forms.MenuItem()
        Me.LiveDataMsg22 = New System.Windows.Forms.MenuItem()
        Me.LiveDataMsg23 = New System.Windows.Forms.MenuItem()
        Me.MeterLink2Way = New System.Windows.Forms.MenuItem()
        Me.MeterLinkAtoB = New System.Windows.Forms.MenuItem()
        Me.MeterLinkBtoA = New System.Windows.Forms.MenuItem()
        Me.MeterLinkNone = New System.Windows.Forms.MenuItem()
        Me.LiveDataMsg24 = New System.Windows.Forms.MenuItem()
        Me.LiveDataMsg25 = New System.Windows.Forms.MenuItem()
        Me.LiveDataMsg26 = New System.Windows.Forms.MenuItem()
        Me.LiveDataMsg27 = New System.Windows.Forms.MenuItem()
        Me.LiveDataMsg28 = New System.Windows.Forms.MenuItem()
        Me.LiveDataMsg29 = New System.Windows.Forms.MenuItem()
        Me.LiveDataMsg30 = New System.Windows.Forms.MenuItem()
        Me.LiveDataMsg31 = New System.Windows.Forms.MenuItem()
        Me.LiveDataMsg32 = New System.Windows.Forms.MenuItem()
        Me.LiveDataMsg33 = New System.Windows.Forms.MenuItem()
        Me.LiveDataMsg34 = New System.Windows.Forms.MenuItem()
        Me.LiveDataMsg35 = New System.Windows.Forms.MenuItem()
        Me.LiveDataMsg36 = New System.Windows.Forms.MenuItem()
        Me.LiveDataMsg37 = New System.Windows.Forms.MenuItem()
        Me.LiveDataMsg38 = New System.Windows.Forms.MenuItem()
        Me.LiveDataMsg39 = New System.Windows.Forms.MenuItem()
        Me.LiveDataMsg40 = New System.Windows.Forms.MenuItem()
        Me.TestDataMenu = New System.Windows.Forms.ContextMenu()
        Me.TestDataMenuItem1 = New System.Windows.Forms.MenuItem()
        Me.TestDataMenuItem4 = New System.Windows.Forms.MenuItem()
        Me.TestDataMenuItem5 = New System.Windows.Forms.MenuItem()
        Me.TestDataMenuItem6 = New System.Windows.Forms.MenuItem()
        Me.TestDataMenuItem7 = New System.Windows.Forms.MenuItem()
        Me.TestDataMenuItem8 = New System.Windows.Forms.MenuItem()
        Me.TestDataMenuItem9 = New System.Windows.Forms.MenuItem()
        Me.ShowHideMenu = New System.Windows.Forms.ContextMenu()
        Me.ShowHideMenu1 = New System.Windows.Forms.MenuItem()
        Me.ShowHideMenu2 = New System.Windows.Forms.MenuItem()
        Me.ShowHideMenu3 = New System.Windows.Forms.MenuItem()
        Me.ShowHideMenu4 = New System.Windows.Forms.MenuItem()
        Me.ShowHideMenu5 = New System.Windows.Forms.MenuItem()
        Me.ShowHideMenu6 = New System.Windows.Forms.MenuItem()
        Me.LiveDataMsg41 = New System.Windows.Forms.MenuItem()
        Me.SuspendLayout()
        '
        'LiveDataToolbar
        '
        Me.LiveDataToolbar.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.LiveDataToolbarButton1, Me.LiveDataToolbarButton2, Me.LiveDataToolbarButton3, Me.LiveDataToolbarButton4, Me.LiveDataToolbarButton5, Me.LiveDataToolbarButton6})
        resources.ApplyResources(Me.LiveDataToolbar, "LiveDataToolbar")
        Me.LiveDataToolbar.Name = "LiveDataToolbar"
        Me.LiveDataToolbar.Tag = "1002243"
        '
        'LiveDataToolbarButton1
        '
        Me.LiveDataToolbarButton1.Name = "LiveDataToolbarButton1"
        Me.LiveDataToolbarButton1.Style = System.Windows.Forms.ToolBarButtonStyle.DropDownButton
        resources.ApplyResources(Me.LiveDataToolbarButton1, "LiveDataToolbarButton1")
        '
        'LiveDataToolbarButton2
        '
        Me.LiveDataToolbarButton2.Name = "LiveDataToolbarButton2"
        Me.LiveDataToolbarButton2.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.LiveDataToolbarButton2.Tag = "1"
        Me.LiveDataToolbarButton2.Text = CStr(configurationAppSettings.GetValue("Disconnect", GetType(String)))
        '
        'LiveDataToolbarButton3
        '
        Me.LiveDataToolbarButton3.Name = "LiveDataToolbarButton3"
        Me.LiveDataToolbarButton3.Style = System.Windows.Forms.ToolBarButtonStyle.DropDownButton
        Me.LiveDataToolbarButton3.Tag = "3"
        resources.ApplyResources(Me.LiveDataToolbarButton3, "LiveDataToolbarButton3")
        '
        'LiveDataToolbarButton4
        '
        Me.LiveDataToolbarButton4.Name = "LiveDataToolbarButton4"
        Me.LiveDataToolbarButton4.Style = System.Windows.Forms.ToolBarButtonStyle.DropDownButton
        Me.LiveDataToolbarButton4.Tag = "26"
        resources.ApplyResources(Me.LiveDataToolbarButton4, "LiveDataToolbarButton4")
        '
        'LiveDataToolbarButton5
        '
        Me.LiveDataToolbarButton5.Name = "LiveDataToolbarButton5"
        Me.LiveDataToolbarButton5.Style = System.Windows.Forms.ToolBarButtonStyle.DropDownButton
        Me.LiveDataToolbarButton5.Tag = "33"
        resources.ApplyResources(Me.LiveDataToolbarButton5, "LiveDataToolbarButton5")
        '
        'LiveDataToolbarButton6
        '
        Me.LiveDataToolbarButton6.Name = "LiveDataToolbarButton6"
        Me.LiveDataToolbarButton6.Style = System.Windows.Forms.ToolBarButtonStyle.DropDownButton
        resources.ApplyResources(Me.LiveDataToolbarButton6, "LiveDataToolbarButton6")
        '
        'SetupMenu
        '
        Me.SetupMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.SetupMenuItem2, Me.SetupMenuItem3, Me.SetupMenuItem1, Me.SetupMenuItem4, Me.SetupMenuItem5, Me.SetupMenuItem6, Me.SetupMenuItem7, Me.SetupMenuItem8, Me.SetupMenuItem9, Me.SetupMenuItem10})
        '
        'SetupMenuItem2
        '
        Me.SetupMenuItem2.Index = 0
        resources.ApplyResources(Me.SetupMenuItem2, "SetupMenuItem2")
        '
        'SetupMenuItem3
        '
        Me.SetupMenuItem3.Index = 1
        resources.ApplyResources(Me.SetupMenuItem3, "SetupMenuItem3")
        '
        'SetupMenuItem1
        '
        Me.SetupMenuItem1.Index = 2
        resources.ApplyResources(Me.SetupMenuItem1, "SetupMenuItem1")
        '
        'SetupMenuItem4
        '
        Me.SetupMenuItem4.Index = 3
        resources.ApplyResources(Me.SetupMenuItem4, "SetupMenuItem4")
        '
        'SetupMenuItem5
        '
        Me.SetupMenuItem5.Index = 4
        resources.ApplyResources(Me.SetupMenuItem5, "SetupMenuItem5")
        '
        'SetupMenuItem6
        '
        Me.SetupMenuItem6.Index = 5
        resources.ApplyResources(Me.SetupMenuItem6, "SetupMenuItem6")
        '
        'SetupMenuItem7
        '
        Me.SetupMenuItem7.Index = 6
        resources.ApplyResources(Me.SetupMenuItem7, "SetupMenuItem7")
        '
        'SetupMenuItem8
        '
        Me.SetupMenuItem8.Index = 7
        resources.ApplyResources(Me.SetupMenuItem8, "SetupMenuItem8")
        '
        'SetupMenuItem9
        '
        Me.SetupMenuItem9.Index = 8
        resources.ApplyResources(Me.SetupMenuItem9, "SetupMenuItem9")
        '
        'SetupMenuItem10
        '
        Me.SetupMenuItem10.Index = 9
        resources.ApplyResources(Me.SetupMenuItem10, "SetupMenuItem10")
        '
        'ClearMenu
        '
        Me.ClearMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.ClearMenuItem1, Me.ClearMenuItem2, Me.ClearMenuItem3, Me.ClearMenuItem4, Me.ClearMenuItem5})
        '
        'ClearMenuItem1
        '
        Me.ClearMenuItem1.Index = 0
        resources.ApplyResources(Me.ClearMenuItem1, "ClearMenuItem1")
        '
        'ClearMenuItem2
        '
        Me.ClearMenuItem2.Index = 1
        resources.ApplyResources(Me.ClearMenuItem2, "ClearMenuItem2")
        '
        'ClearMenuItem3
        '
        Me.ClearMenuItem3.Index = 2
        resources.ApplyResources(Me.ClearMenuItem3, "ClearMenuItem3")
        '
        'ClearMenuItem4
        '
        Me.ClearMenuItem4.Index = 3
        resources.ApplyResources(Me.ClearMenuItem4, "ClearMenuItem4")
        '
        'ClearMenuItem5
        '
        Me.ClearMenuItem5.Index = 4
        resources.ApplyResources(Me.ClearMenuItem5, "ClearMenuItem5")
        '
        'LiveDataMsg
        '
        Me.LiveDataMsg.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.LiveDataMsg1, Me.LiveDataMsg2_, Me.LiveDataMsg3, Me.LiveDataMsg4, Me.LiveDataMsg5, Me.LiveDataMsg6, Me.LiveDataMsg7, Me.LiveDataMsg8, Me.LiveDataMsg9, Me.LiveDataMsg10, Me.LiveDataMsg11, Me.LiveDataMsg12, Me.LiveDataMsg13, Me.LiveDataMsg14, Me.LiveDataMsg15, Me.LiveDataMsg16, Me.LiveDataMsg17, Me.LiveDataMsg18, Me.LiveDataMsg19, Me.LiveDataMsg20, Me.LiveDataMsg21, Me.LiveDataMsg22, Me.LiveDataMsg23, Me.MeterLink2Way, Me.MeterLinkAtoB, Me.MeterLinkBtoA, Me.MeterLinkNone, Me.LiveDataMsg24, Me.LiveDataMsg25, Me.LiveDataMsg26, Me.LiveDataMsg27, Me.LiveDataMsg28, Me.LiveDataMsg29, Me.LiveDataMsg30, Me.LiveDataMsg31, Me.LiveDataMsg32, Me.LiveDataMsg33, Me.LiveDataMsg34, Me.LiveDataMsg35, Me.LiveDataMsg36, Me.LiveDataMsg37, Me.LiveDataMsg38, Me.LiveDataMsg39, Me.LiveDataMsg40, Me.LiveDataMsg41})
        Me.LiveDataMsg.Tag = "Text to appear on sheet or msgbox"
        '
        'LiveDataMsg1
        '
        Me.LiveDataMsg1.Index = 0
        resources.ApplyResources(Me.LiveDataMsg1, "LiveDataMsg1")
        '
        'LiveDataMsg2_
        '
        Me.LiveDataMsg2_.Index = 1
        resources.ApplyResources(Me.LiveDataMsg2_, "LiveDataMsg2_")
        '
        'LiveDataMsg3
        '
        Me.LiveDataMsg3.Index = 2
        resources.ApplyResources(Me.LiveDataMsg3, "LiveDataMsg3")
        '
        'LiveDataMsg4
        '
        Me.LiveDataMsg4.Index = 3
        resources.ApplyResources(Me.LiveDataMsg4, "LiveDataMsg4")
        '
        'LiveDataMsg5
        '
        Me.LiveDataMsg5.Index = 4
        resources.ApplyResources(Me.LiveDataMsg5, "LiveDataMsg5")
        '
        'LiveDataMsg6
        '
        Me.LiveDataMsg6.Index = 5
        resources.ApplyResources(Me.LiveDataMsg6, "LiveDataMsg6")
        '
        'LiveDataMsg7
        '
        Me.LiveDataMsg7.Index = 6
        resources.ApplyResources(Me.LiveDataMsg7, "LiveDataMsg7")
        '
        'LiveDataMsg8
        '
        Me.LiveDataMsg8.Index = 7
        resources.ApplyResources(Me.LiveDataMsg8, "LiveDataMsg8")
        '
        'LiveDataMsg9
        '
        Me.LiveDataMsg9.Index = 8
        resources.ApplyResources(Me.LiveDataMsg9, "LiveDataMsg9")
        '
        'LiveDataMsg10
        '
        Me.LiveDataMsg10.Index = 9
        resources.ApplyResources(Me.LiveDataMsg10, "LiveDataMsg10")
        '
        'LiveDataMsg11
        '
        Me.LiveDataMsg11.Index = 10
        resources.ApplyResources(Me.LiveDataMsg11, "LiveDataMsg11")
        '
        'LiveDataMsg12
        '
        Me.LiveDataMsg12.Index = 11
        resources.ApplyResources(Me.LiveDataMsg12, "LiveDataMsg12")
        '
        'LiveDataMsg13
        '
        Me.LiveDataMsg13.Index = 12
        resources.ApplyResources(Me.LiveDataMsg13, "LiveDataMsg13")
        '
        'LiveDataMsg14
        '
        Me.LiveDataMsg14.Index = 13
        resources.ApplyResources(Me.LiveDataMsg14, "LiveDataMsg14")
        '
        'LiveDataMsg15
        '
        Me.LiveDataMsg15.Index = 14
        resources.ApplyResources(Me.LiveDataMsg15, "LiveDataMsg15")
        '
        'LiveDataMsg16
        '
        Me.LiveDataMsg16.Index = 15
        resources.ApplyResources(Me.LiveDataMsg16, "LiveDataMsg16")
        '
        'LiveDataMsg17
        '
        Me.LiveDataMsg17.Index = 16
        resources.ApplyResources(Me.LiveDataMsg17, "LiveDataMsg17")
        '
        'LiveDataMsg18
        '
        Me.LiveDataMsg18.Index = 17
        resources.ApplyResources(Me.LiveDataMsg18, "LiveDataMsg18")
        '
        'LiveDataMsg19
        '
        Me.LiveDataMsg19.Index = 18
        resources.ApplyResources(Me.LiveDataMsg19, "LiveDataMsg19")
        '
        'LiveDataMsg20
        '
        Me.LiveDataMsg20.Index = 19
        resources.ApplyResources(Me.LiveDataMsg20, "LiveDataMsg20")
        '
        'LiveDataMsg21
        '
        Me.LiveDataMsg21.Index = 20
        resources.ApplyResources(Me.LiveDataMsg21, "LiveDataMsg21")
        '
        'LiveDataMsg22
        '
        Me.LiveDataMsg22.Index = 21
        resources.ApplyResources(Me.LiveDataMsg22, "LiveDataMsg22")
        '
        'LiveDataMsg23
        '
        Me.LiveDataMsg23.Index = 22
        resources.ApplyResources(Me.LiveDataMsg23, "LiveDataMsg23")
        '
        'MeterLink2Way
        '
        Me.MeterLink2Way.Index = 23
        resources.ApplyResources(Me.MeterLink2Way, "MeterLink2Way")
        '
        'MeterLinkAtoB
        '
        Me.MeterLinkAtoB.Index = 24
        resources.ApplyResources(Me.MeterLinkAtoB, "MeterLinkAtoB")
        '
        'MeterLinkBtoA
        '
        Me.MeterLinkBtoA.Index = 25
        resources.ApplyResources(Me.MeterLinkBtoA, "MeterLinkBtoA")
        '
        'MeterLinkNone
        '
        Me.MeterLinkNone.Index = 26
        resources.ApplyResources(Me.MeterLinkNone, "MeterLinkNone")
        '
        'LiveDataMsg24
        '
        Me.LiveDataMsg24.Index = 27
        resources.ApplyResources(Me.LiveDataMsg24, "LiveDataMsg24")
        '
        'LiveDataMsg25
        '
        Me.LiveDataMsg25.Index = 28
        resources.ApplyResources(Me.LiveDataMsg25, "LiveDataMsg25")
        '
        'LiveDataMsg26
        '
        Me.LiveDataMsg26.Index = 29
        resources.ApplyResources(Me.LiveDataMsg26, "LiveDataMsg26")
        '
        'LiveDataMsg27
        '
        Me.LiveDataMsg27.Index = 30
        resources.ApplyResources(Me.LiveDataMsg27, "LiveDataMsg27")
        '
        'LiveDataMsg28
        '
        Me.LiveDataMsg28.Index = 31
        resources.ApplyResources(Me.LiveDataMsg28, "LiveDataMsg28")
        '
        'LiveDataMsg29
        '
        Me.LiveDataMsg29.Index = 32
        resources.ApplyResources(Me.LiveDataMsg29, "LiveDataMsg29")
        '
        'LiveDataMsg30
        '
        Me.LiveDataMsg30.Index = 33
        resources.ApplyResources(Me.LiveDataMsg30, "LiveDataMsg30")
        '
        'LiveDataMsg31
        '
        Me.LiveDataMsg31.Index = 34
        resources.ApplyResources(Me.LiveDataMsg31, "LiveDataMsg31")
        '
        'LiveDataMsg32
        '
        Me.LiveDataMsg32.Index = 35
        resources.ApplyResources(Me.LiveDataMsg32, "LiveDataMsg32")
        '
        'LiveDataMsg33
        '
        Me.LiveDataMsg33.Index = 36
        resources.ApplyResources(Me.LiveDataMsg33, "LiveDataMsg33")
        '
        'LiveDataMsg34
        '
        Me.LiveDataMsg34.Index = 37
        resources.ApplyResources(Me.LiveDataMsg34, "LiveDataMsg34")
        '
        'LiveDataMsg35
        '
        Me.LiveDataMsg35.Index = 38
        resources.ApplyResources(Me.LiveDataMsg35, "LiveDataMsg35")
        '
        'LiveDataMsg36
        '
        Me.LiveDataMsg36.Index = 39
        resources.ApplyResources(Me.LiveDataMsg36, "LiveDataMsg36")
        '
        'LiveDataMsg37
        '
        Me.LiveDataMsg37.Index = 40
        resources.ApplyResources(Me.LiveDataMsg37, "LiveDataMsg37")
        '
        'LiveDataMsg38
        '
        Me.LiveDataMsg38.Index = 41
        resources.ApplyResources(Me.LiveDataMsg38, "LiveDataMsg38")
        '
        'LiveDataMsg39
        '
        Me.LiveDataMsg39.Index = 42
        resources.ApplyResources(Me.LiveDataMsg39, "LiveDataMsg39")
        '
        'LiveDataMsg40
        '
        Me.LiveDataMsg40.Index = 43
        resources.ApplyResources(Me.LiveDataMsg40, "LiveDataMsg40")
        '
        'TestDataMenu
        '
        Me.TestDataMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.TestDataMenuItem1, Me.TestDataMenuItem4, Me.TestDataMenuItem5, Me.TestDataMenuItem6, Me.TestDataMenuItem7, Me.TestDataMenuItem8, Me.TestDataMenuItem9})
        '
        'TestDataMenuItem1
        '
        Me.TestDataMenuItem1.Index = 0
        resources.ApplyResources(Me.TestDataMenuItem1, "TestDataMenuItem1")
        '
        'TestDataMenuItem4
        '
        Me.TestDataMenuItem4.Index = 1
        resources.ApplyResources(Me.TestDataMenuItem4, "TestDataMenuItem4")
        '
        'TestDataMenuItem5
        '
        Me.TestDataMenuItem5.Index = 2
        resources.ApplyResources(Me.TestDataMenuItem5, "TestDataMenuItem5")
        '
        'TestDataMenuItem6
        '
        Me.TestDataMenuItem6.Index = 3
        resources.ApplyResources(Me.TestDataMenuItem6, "TestDataMenuItem6")
        '
        'TestDataMenuItem7
        '
        Me.TestDataMenuItem7.Index = 4
        resources.ApplyResources(Me.TestDataMenuItem7, "TestDataMenuItem7")
        '
        'TestDataMenuItem8
        '
        Me.TestDataMenuItem8.Index = 5
        resources.ApplyResources(Me.TestDataMenuItem8, "TestDataMenuItem8")
        '
        'TestDataMenuItem9
        '
        Me.TestDataMenuItem9.Index = 6
        resources.ApplyResources(Me.TestDataMenuItem9, "TestDataMenuItem9")
        '
        'ShowHideMenu
        '
        Me.ShowHideMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.ShowHideMenu1, Me.ShowHideMenu2, Me.ShowHideMenu3, Me.ShowHideMenu4, Me.ShowHideMenu5, Me.ShowHideMenu6})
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
        'LiveDataMsg41
        '
        Me.LiveDataMsg41.Index = 44
        resources.ApplyResources(Me.LiveDataMsg41, "LiveDataMsg41")
        '
        'ctlLiveDataToolbar
        '
        Me.Controls.Add(Me.LiveDataToolbar)
        Me.Name = "ctlLiveDataToolbar"
        resources.ApplyResources(Me, "$this")
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
End Namespace
