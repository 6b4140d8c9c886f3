Namespace WelsaNix
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlSollemexToolbar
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ctlSollemexToolbar))
        Me.MainMenu = New System.Windows.Forms.ContextMenu()
        Me.SollemexMenuItem1 = New System.Windows.Forms.MenuItem()
        Me.SollemexMenuItem2 = New System.Windows.Forms.MenuItem()
        Me.SollemexMenuItem3 = New System.Windows.Forms.MenuItem()
        Me.SollemexMenuItem4 = New System.Windows.Forms.MenuItem()
        Me.SollemexMenuItem5 = New System.Windows.Forms.MenuItem()
        Me.SollemexMenuItem6 = New System.Windows.Forms.MenuItem()
        Me.SollemexMenuItem14 = New System.Windows.Forms.MenuItem()
        Me.SollemexMenuItem7 = New System.Windows.Forms.MenuItem()
        Me.SollemexMenuItem15 = New System.Windows.Forms.MenuItem()
        Me.SollemexMenuItem8 = New System.Windows.Forms.MenuItem()
        Me.SollemexMenuItem9 = New System.Windows.Forms.MenuItem()
        Me.SollemexMenuItem10 = New System.Windows.Forms.MenuItem()
        Me.SollemexMenuItem11 = New System.Windows.Forms.MenuItem()
        Me.SollemexMenuItem12 = New System.Windows.Forms.MenuItem()
        Me.SollemexMenuItem13 = New System.Windows.Forms.MenuItem()
        Me.SollemexMenuItem20 = New System.Windows.Forms.MenuItem()
        Me.SollemexMenuItem21 = New System.Windows.Forms.MenuItem()
        Me.ConnectMenu = New System.Windows.Forms.ContextMenu()
        Me.ConnectMenuItem1 = New System.Windows.Forms.MenuItem()
        Me.ConnectMenuItem2 = New System.Windows.Forms.MenuItem()
        Me.ConnectMenuItem3 = New System.Windows.Forms.MenuItem()
        Me.ConnectMenuItem4 = New System.Windows.Forms.MenuItem()
        Me.SollemexToolbarButton1 = New System.Windows.Forms.ToolBarButton()
        Me.SollemexToolbarButton2 = New System.Windows.Forms.ToolBarButton()
        Me.SollemexToolbar = New System.Windows.Forms.ToolBar()
        Me.SollemexToolbarButton3 = New System.Windows.Forms.ToolBarButton()
        Me.UserMenuMsg = New System.Windows.Forms.ContextMenu()
        Me.UIManagerMsg1 = New System.Windows.Forms.MenuItem()
        Me.UIManagerMsg2 = New System.Windows.Forms.MenuItem()
        Me.UIManagerMsg3 = New System.Windows.Forms.MenuItem()
        Me.UIManagerMsg4 = New System.Windows.Forms.MenuItem()
        Me.UIManagerMsg5 = New System.Windows.Forms.MenuItem()
        Me.UIManagerMsg6 = New System.Windows.Forms.MenuItem()
        Me.UIManagerMsg7 = New System.Windows.Forms.MenuItem()
        Me.UIManagerMsg8 = New System.Windows.Forms.MenuItem()
        Me.UIManagerMsg9 = New System.Windows.Forms.MenuItem()
        Me.UIManagerMsg10 = New System.Windows.Forms.MenuItem()
        Me.UIManagerMsg11 = New System.Windows.Forms.MenuItem()
        Me.UIManagerMsg12 = New System.Windows.Forms.MenuItem()
        Me.UIManagerMsg13 = New System.Windows.Forms.MenuItem()
        Me.UIManagerMsg14 = New System.Windows.Forms.MenuItem()
        Me.UIManagerMsg15 = New System.Windows.Forms.MenuItem()
        Me.UIManagerMsg16 = New System.Windows.Forms.MenuItem()
        Me.UIManagerMsg17 = New System.Windows.Forms.MenuItem()
        Me.UIManagerMsg18 = New System.Windows.Forms.MenuItem()
        Me.UIManagerMsg20 = New System.Windows.Forms.MenuItem()
        Me.UIManagerMsg21 = New System.Windows.Forms.MenuItem()
        Me.UIManagerMsg22 = New System.Windows.Forms.MenuItem()
        Me.UIManagerMsg23 = New System.Windows.Forms.MenuItem()
        Me.UIManagerMsg24 = New System.Windows.Forms.MenuItem()
        Me.TesterMsg = New System.Windows.Forms.ContextMenu()
        Me.TesterMsg1 = New System.Windows.Forms.MenuItem()
        Me.TesterMsg2 = New System.Windows.Forms.MenuItem()
        Me.WorkbookMsg = New System.Windows.Forms.ContextMenu()
        Me.Company_Name = New System.Windows.Forms.MenuItem()
        Me.Company_Menu = New System.Windows.Forms.MenuItem()
        Me.Company_URL = New System.Windows.Forms.MenuItem()
        Me.WorkbookClose1 = New System.Windows.Forms.MenuItem()
        Me.WorkbookClose2 = New System.Windows.Forms.MenuItem()
        Me.xlFAIL = New System.Windows.Forms.MenuItem()
        Me.xlPASS = New System.Windows.Forms.MenuItem()
        Me.PrintWarning = New System.Windows.Forms.MenuItem()
        Me.LossTestOverwrite1 = New System.Windows.Forms.MenuItem()
        Me.LossTestOverwrite2 = New System.Windows.Forms.MenuItem()
        Me.LengthUnit1 = New System.Windows.Forms.MenuItem()
        Me.LengthUnit2 = New System.Windows.Forms.MenuItem()
        Me.LengthUnit3 = New System.Windows.Forms.MenuItem()
        Me.LengthUnit4 = New System.Windows.Forms.MenuItem()
        Me.TestDirectionMsg1 = New System.Windows.Forms.MenuItem()
        Me.TestDirectionMsg2 = New System.Windows.Forms.MenuItem()
        Me.TestDirectionMsg3 = New System.Windows.Forms.MenuItem()
        Me.ReferenceEndMsg1 = New System.Windows.Forms.MenuItem()
        Me.ReferenceEndMsg2 = New System.Windows.Forms.MenuItem()
        Me.ReferenceEndMsg3 = New System.Windows.Forms.MenuItem()
        Me.SheetNames = New System.Windows.Forms.ContextMenu()
        Me.SheetName1 = New System.Windows.Forms.MenuItem()
        Me.SheetName2 = New System.Windows.Forms.MenuItem()
        Me.SheetName3 = New System.Windows.Forms.MenuItem()
        Me.SheetName4 = New System.Windows.Forms.MenuItem()
        Me.SheetName5 = New System.Windows.Forms.MenuItem()
        Me.SheetName6 = New System.Windows.Forms.MenuItem()
        Me.SheetName7 = New System.Windows.Forms.MenuItem()
        Me.KITSErrorMsg = New System.Windows.Forms.ContextMenu()
        Me.WarningText = New System.Windows.Forms.MenuItem()
        Me.GenericError1 = New System.Windows.Forms.MenuItem()
        Me.GenericError2 = New System.Windows.Forms.MenuItem()
        Me.XMLError1 = New System.Windows.Forms.MenuItem()
        Me.XMLError2 = New System.Windows.Forms.MenuItem()
        Me.XMLError3 = New System.Windows.Forms.MenuItem()
        Me.XMLError4 = New System.Windows.Forms.MenuItem()
        Me.XMLError5 = New System.Windows.Forms.MenuItem()
        Me.XMLError6 = New System.Windows.Forms.MenuItem()
        Me.RangeError1 = New System.Windows.Forms.MenuItem()
        Me.RangeError2 = New System.Windows.Forms.MenuItem()
        Me.Warning2ndWorkbook = New System.Windows.Forms.MenuItem()
        Me.FileError1 = New System.Windows.Forms.MenuItem()
        Me.FileError2 = New System.Windows.Forms.MenuItem()
        Me.ClearCellError1 = New System.Windows.Forms.MenuItem()
        Me.CultureError1 = New System.Windows.Forms.MenuItem()
        Me.SpellingError1 = New System.Windows.Forms.MenuItem()
        Me.SpellingError2 = New System.Windows.Forms.MenuItem()
        Me.xlMARGINAL = New System.Windows.Forms.MenuItem()
        Me.SuspendLayout()
        '
        'MainMenu
        '
        Me.MainMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.SollemexMenuItem1, Me.SollemexMenuItem2, Me.SollemexMenuItem3, Me.SollemexMenuItem4, Me.SollemexMenuItem5, Me.SollemexMenuItem6, Me.SollemexMenuItem14, Me.SollemexMenuItem7, Me.SollemexMenuItem15, Me.SollemexMenuItem8, Me.SollemexMenuItem9, Me.SollemexMenuItem10, Me.SollemexMenuItem11, Me.SollemexMenuItem12, Me.SollemexMenuItem13, Me.SollemexMenuItem20, Me.SollemexMenuItem21})
        Me.MainMenu.Tag = "Sollemex main menu"
        '
        'SollemexMenuItem1
        '
        Me.SollemexMenuItem1.Index = 0
        resources.ApplyResources(Me.SollemexMenuItem1, "SollemexMenuItem1")
        '
        'SollemexMenuItem2
        '
        Me.SollemexMenuItem2.Index = 1
        resources.ApplyResources(Me.SollemexMenuItem2, "SollemexMenuItem2")
        '
        'SollemexMenuItem3
        '
        Me.SollemexMenuItem3.Index = 2
        resources.ApplyResources(Me.SollemexMenuItem3, "SollemexMenuItem3")
        '
        'SollemexMenuItem4
        '
        Me.SollemexMenuItem4.Index = 3
        resources.ApplyResources(Me.SollemexMenuItem4, "SollemexMenuItem4")
        '
        'SollemexMenuItem5
        '
        Me.SollemexMenuItem5.Index = 4
        resources.ApplyResources(Me.SollemexMenuItem5, "SollemexMenuItem5")
        '
        'SollemexMenuItem6
        '
        Me.SollemexMenuItem6.Index = 5
        resources.ApplyResources(Me.SollemexMenuItem6, "SollemexMenuItem6")
        '
        'SollemexMenuItem14
        '
        Me.SollemexMenuItem14.Index = 6
        resources.ApplyResources(Me.SollemexMenuItem14, "SollemexMenuItem14")
        '
        'SollemexMenuItem7
        '
        Me.SollemexMenuItem7.Index = 7
        resources.ApplyResources(Me.SollemexMenuItem7, "SollemexMenuItem7")
        '
        'SollemexMenuItem15
        '
        Me.SollemexMenuItem15.Index = 8
        resources.ApplyResources(Me.SollemexMenuItem15, "SollemexMenuItem15")
        '
        'SollemexMenuItem8
        '
        Me.SollemexMenuItem8.Index = 9
        resources.ApplyResources(Me.SollemexMenuItem8, "SollemexMenuItem8")
        '
        'SollemexMenuItem9
        '
        Me.SollemexMenuItem9.Index = 10
        resources.ApplyResources(Me.SollemexMenuItem9, "SollemexMenuItem9")
        '
        'SollemexMenuItem10
        '
        Me.SollemexMenuItem10.Index = 11
        resources.ApplyResources(Me.SollemexMenuItem10, "SollemexMenuItem10")
        '
        'SollemexMenuItem11
        '
        Me.SollemexMenuItem11.Index = 12
        resources.ApplyResources(Me.SollemexMenuItem11, "SollemexMenuItem11")
        '
        'SollemexMenuItem12
        '
        Me.SollemexMenuItem12.Index = 13
        resources.ApplyResources(Me.SollemexMenuItem12, "SollemexMenuItem12")
        '
        'SollemexMenuItem13
        '
        Me.SollemexMenuItem13.Index = 14
        resources.ApplyResources(Me.SollemexMenuItem13, "SollemexMenuItem13")
        '
        'SollemexMenuItem20
        '
        Me.SollemexMenuItem20.Index = 15
        resources.ApplyResources(Me.SollemexMenuItem20, "SollemexMenuItem20")
        '
        'SollemexMenuItem21
        '
        Me.SollemexMenuItem21.Index = 16
        resources.ApplyResources(Me.SollemexMenuItem21, "SollemexMenuItem21")
        '
        'ConnectMenu
        '
        Me.ConnectMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.ConnectMenuItem1, Me.ConnectMenuItem2, Me.ConnectMenuItem3, Me.ConnectMenuItem4})
        Me.ConnectMenu.Tag = "Meter connect messages"
        '
        'ConnectMenuItem1
        '
        Me.ConnectMenuItem1.Index = 0
        resources.ApplyResources(Me.ConnectMenuItem1, "ConnectMenuItem1")
        '
        'ConnectMenuItem2
        '
        Me.ConnectMenuItem2.Index = 1
        resources.ApplyResources(Me.ConnectMenuItem2, "ConnectMenuItem2")
        '
        'ConnectMenuItem3
        '
        Me.ConnectMenuItem3.Index = 2
        resources.ApplyResources(Me.ConnectMenuItem3, "ConnectMenuItem3")
        '
        'ConnectMenuItem4
        '
        Me.ConnectMenuItem4.Index = 3
        resources.ApplyResources(Me.ConnectMenuItem4, "ConnectMenuItem4")
        '
        'SollemexToolbarButton1
        '
        Me.SollemexToolbarButton1.Name = "SollemexToolbarButton1"
        Me.SollemexToolbarButton1.Style = System.Windows.Forms.ToolBarButtonStyle.DropDownButton
        Me.SollemexToolbarButton1.Tag = "1"
        resources.ApplyResources(Me.SollemexToolbarButton1, "SollemexToolbarButton1")
        '
        'SollemexToolbarButton2
        '
        Me.SollemexToolbarButton2.Name = "SollemexToolbarButton2"
        Me.SollemexToolbarButton2.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.SollemexToolbarButton2.Tag = "2"
        resources.ApplyResources(Me.SollemexToolbarButton2, "SollemexToolbarButton2")
        '
        'SollemexToolbar
        '
        Me.SollemexToolbar.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.SollemexToolbarButton1, Me.SollemexToolbarButton2, Me.SollemexToolbarButton3})
        resources.ApplyResources(Me.SollemexToolbar, "SollemexToolbar")
        Me.SollemexToolbar.Name = "SollemexToolbar"
        Me.SollemexToolbar.Tag = "1002243"
        '
        'SollemexToolbarButton3
        '
        Me.SollemexToolbarButton3.Name = "SollemexToolbarButton3"
        Me.SollemexToolbarButton3.Tag = "3"
        resources.ApplyResources(Me.SollemexToolbarButton3, "SollemexToolbarButton3")
        '
        'UserMenuMsg
        '
        Me.UserMenuMsg.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.UIManagerMsg1, Me.UIManagerMsg2, Me.UIManagerMsg3, Me.UIManagerMsg4, Me.UIManagerMsg5, Me.UIManagerMsg6, Me.UIManagerMsg7, Me.UIManagerMsg8, Me.UIManagerMsg9, Me.UIManagerMsg10, Me.UIManagerMsg11, Me.UIManagerMsg12, Me.UIManagerMsg13, Me.UIManagerMsg14, Me.UIManagerMsg15, Me.UIManagerMsg16, Me.UIManagerMsg17, Me.UIManagerMsg18, Me.UIManagerMsg20, Me.UIManagerMsg21, Me.UIManagerMsg22, Me.UIManagerMsg23, Me.UIManagerMsg24})
        Me.UserMenuMsg.Tag = "User menu messages"
        '
        'UIManagerMsg1
        '
        Me.UIManagerMsg1.Index = 0
        resources.ApplyResources(Me.UIManagerMsg1, "UIManagerMsg1")
        '
        'UIManagerMsg2
        '
        Me.UIManagerMsg2.Index = 1
        resources.ApplyResources(Me.UIManagerMsg2, "UIManagerMsg2")
        '
        'UIManagerMsg3
        '
        Me.UIManagerMsg3.Index = 2
        resources.ApplyResources(Me.UIManagerMsg3, "UIManagerMsg3")
        '
        'UIManagerMsg4
        '
        Me.UIManagerMsg4.Index = 3
        resources.ApplyResources(Me.UIManagerMsg4, "UIManagerMsg4")
        '
        'UIManagerMsg5
        '
        Me.UIManagerMsg5.Index = 4
        resources.ApplyResources(Me.UIManagerMsg5, "UIManagerMsg5")
        '
        'UIManagerMsg6
        '
        Me.UIManagerMsg6.Index = 5
        resources.ApplyResources(Me.UIManagerMsg6, "UIManagerMsg6")
        '
        'UIManagerMsg7
        '
        Me.UIManagerMsg7.Index = 6
        resources.ApplyResources(Me.UIManagerMsg7, "UIManagerMsg7")
        '
        'UIManagerMsg8
        '
        Me.UIManagerMsg8.Index = 7
        resources.ApplyResources(Me.UIManagerMsg8, "UIManagerMsg8")
        '
        'UIManagerMsg9
        '
        Me.UIManagerMsg9.Index = 8
        resources.ApplyResources(Me.UIManagerMsg9, "UIManagerMsg9")
        '
        'UIManagerMsg10
        '
        Me.UIManagerMsg10.Index = 9
        resources.ApplyResources(Me.UIManagerMsg10, "UIManagerMsg10")
        '
        'UIManagerMsg11
        '
        Me.UIManagerMsg11.Index = 10
        resources.ApplyResources(Me.UIManagerMsg11, "UIManagerMsg11")
        '
        'UIManagerMsg12
        '
        Me.UIManagerMsg12.Index = 11
        resources.ApplyResources(Me.UIManagerMsg12, "UIManagerMsg12")
        '
        'UIManagerMsg13
        '
        Me.UIManagerMsg13.Index = 12
        resources.ApplyResources(Me.UIManagerMsg13, "UIManagerMsg13")
        '
        'UIManagerMsg14
        '
        Me.UIManagerMsg14.Index = 13
        resources.ApplyResources(Me.UIManagerMsg14, "UIManagerMsg14")
        '
        'UIManagerMsg15
        '
        Me.UIManagerMsg15.Index = 14
        resources.ApplyResources(Me.UIManagerMsg15, "UIManagerMsg15")
        '
        'UIManagerMsg16
        '
        Me.UIManagerMsg16.Index = 15
        resources.ApplyResources(Me.UIManagerMsg16, "UIManagerMsg16")
        '
        'UIManagerMsg17
        '
        Me.UIManagerMsg17.Index = 16
        resources.ApplyResources(Me.UIManagerMsg17, "UIManagerMsg17")
        '
        'UIManagerMsg18
        '
        Me.UIManagerMsg18.Index = 17
        resources.ApplyResources(Me.UIManagerMsg18, "UIManagerMsg18")
        '
        'UIManagerMsg20
        '
        Me.UIManagerMsg20.Index = 18
        resources.ApplyResources(Me.UIManagerMsg20, "UIManagerMsg20")
        '
        'UIManagerMsg21
        '
        Me.UIManagerMsg21.Index = 19
        resources.ApplyResources(Me.UIManagerMsg21, "UIManagerMsg21")
        '
        'UIManagerMsg22
        '
        Me.UIManagerMsg22.Index = 20
        resources.ApplyResources(Me.UIManagerMsg22, "UIManagerMsg22")
        '
        'UIManagerMsg23
        '
        Me.UIManagerMsg23.Index = 21
        resources.ApplyResources(Me.UIManagerMsg23, "UIManagerMsg23")
        '
        'UIManagerMsg24
        '
        Me.UIManagerMsg24.Index = 22
        resources.ApplyResources(Me.UIManagerMsg24, "UIManagerMsg24")
        '
        'TesterMsg
        '
        Me.TesterMsg.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.TesterMsg1, Me.TesterMsg2})
        Me.TesterMsg.Tag = "messages related to netMeter"
        '
        'TesterMsg1
        '
        Me.TesterMsg1.Index = 0
        resources.ApplyResources(Me.TesterMsg1, "TesterMsg1")
        '
        'TesterMsg2
        '
        Me.TesterMsg2.Index = 1
        resources.ApplyResources(Me.TesterMsg2, "TesterMsg2")
        '
        'WorkbookMsg
        '
        Me.WorkbookMsg.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.Company_Name, Me.Company_Menu, Me.Company_URL, Me.WorkbookClose1, Me.WorkbookClose2, Me.xlFAIL, Me.xlPASS, Me.PrintWarning, Me.LossTestOverwrite1, Me.LossTestOverwrite2, Me.LengthUnit1, Me.LengthUnit2, Me.LengthUnit3, Me.LengthUnit4, Me.TestDirectionMsg1, Me.TestDirectionMsg2, Me.TestDirectionMsg3, Me.ReferenceEndMsg1, Me.ReferenceEndMsg2, Me.ReferenceEndMsg3, Me.xlMARGINAL})
        Me.WorkbookMsg.Tag = "Texts on worksheets"
        '
        'Company_Name
        '
        Me.Company_Name.Index = 0
        resources.ApplyResources(Me.Company_Name, "Company_Name")
        '
        'Company_Menu
        '
        Me.Company_Menu.Index = 1
        resources.ApplyResources(Me.Company_Menu, "Company_Menu")
        '
        'Company_URL
        '
        Me.Company_URL.Index = 2
        resources.ApplyResources(Me.Company_URL, "Company_URL")
        '
        'WorkbookClose1
        '
        Me.WorkbookClose1.Index = 3
        resources.ApplyResources(Me.WorkbookClose1, "WorkbookClose1")
        '
        'WorkbookClose2
        '
        Me.WorkbookClose2.Index = 4
        resources.ApplyResources(Me.WorkbookClose2, "WorkbookClose2")
        '
        'xlFAIL
        '
        Me.xlFAIL.Index = 5
        resources.ApplyResources(Me.xlFAIL, "xlFAIL")
        '
        'xlPASS
        '
        Me.xlPASS.Index = 6
        resources.ApplyResources(Me.xlPASS, "xlPASS")
        '
        'PrintWarning
        '
        Me.PrintWarning.Index = 7
        resources.ApplyResources(Me.PrintWarning, "PrintWarning")
        '
        'LossTestOverwrite1
        '
        Me.LossTestOverwrite1.Index = 8
        resources.ApplyResources(Me.LossTestOverwrite1, "LossTestOverwrite1")
        '
        'LossTestOverwrite2
        '
        Me.LossTestOverwrite2.Index = 9
        resources.ApplyResources(Me.LossTestOverwrite2, "LossTestOverwrite2")
        '
        'LengthUnit1
        '
        Me.LengthUnit1.Index = 10
        resources.ApplyResources(Me.LengthUnit1, "LengthUnit1")
        '
        'LengthUnit2
        '
        Me.LengthUnit2.Index = 11
        resources.ApplyResources(Me.LengthUnit2, "LengthUnit2")
        '
        'LengthUnit3
        '
        Me.LengthUnit3.Index = 12
        resources.ApplyResources(Me.LengthUnit3, "LengthUnit3")
        '
        'LengthUnit4
        '
        Me.LengthUnit4.Index = 13
        resources.ApplyResources(Me.LengthUnit4, "LengthUnit4")
        '
        'TestDirectionMsg1
        '
        Me.TestDirectionMsg1.Index = 14
        resources.ApplyResources(Me.TestDirectionMsg1, "TestDirectionMsg1")
        '
        'TestDirectionMsg2
        '
        Me.TestDirectionMsg2.Index = 15
        resources.ApplyResources(Me.TestDirectionMsg2, "TestDirectionMsg2")
        '
        'TestDirectionMsg3
        '
        Me.TestDirectionMsg3.Index = 16
        resources.ApplyResources(Me.TestDirectionMsg3, "TestDirectionMsg3")
        '
        'ReferenceEndMsg1
        '
        Me.ReferenceEndMsg1.Index = 17
        resources.ApplyResources(Me.ReferenceEndMsg1, "ReferenceEndMsg1")
        '
        'ReferenceEndMsg2
        '
        Me.ReferenceEndMsg2.Index = 18
        resources.ApplyResources(Me.ReferenceEndMsg2, "ReferenceEndMsg2")
        '
        'ReferenceEndMsg3
        '
        Me.ReferenceEndMsg3.Index = 19
        resources.ApplyResources(Me.ReferenceEndMsg3, "ReferenceEndMsg3")
        '
        'SheetNames
        '
        Me.SheetNames.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.SheetName1, Me.SheetName2, Me.SheetName3, Me.SheetName4, Me.SheetName5, Me.SheetName6, Me.SheetName7})
        Me.SheetNames.Tag = "Customisable sheet names"
        '
        'SheetName1
        '
        Me.SheetName1.Index = 0
        resources.ApplyResources(Me.SheetName1, "SheetName1")
        '
        'SheetName2
        '
        Me.SheetName2.Index = 1
        resources.ApplyResources(Me.SheetName2, "SheetName2")
        '
        'SheetName3
        '
        Me.SheetName3.Index = 2
        resources.ApplyResources(Me.SheetName3, "SheetName3")
        '
        'SheetName4
        '
        Me.SheetName4.Index = 3
        resources.ApplyResources(Me.SheetName4, "SheetName4")
        '
        'SheetName5
        '
        Me.SheetName5.Index = 4
        resources.ApplyResources(Me.SheetName5, "SheetName5")
        '
        'SheetName6
        '
        Me.SheetName6.Index = 5
        resources.ApplyResources(Me.SheetName6, "SheetName6")
        '
        'SheetName7
        '
        Me.SheetName7.Index = 6
        resources.ApplyResources(Me.SheetName7, "SheetName7")
        '
        'KITSErrorMsg
        '
        Me.KITSErrorMsg.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.WarningText, Me.GenericError1, Me.GenericError2, Me.XMLError1, Me.XMLError2, Me.XMLError3, Me.XMLError4, Me.XMLError5, Me.XMLError6, Me.RangeError1, Me.RangeError2, Me.Warning2ndWorkbook, Me.FileError1, Me.FileError2, Me.ClearCellError1, Me.CultureError1, Me.SpellingError1, Me.SpellingError2})
        Me.KITSErrorMsg.Tag = "KITS error message"
        '
        'WarningText
        '
        Me.WarningText.Index = 0
        resources.ApplyResources(Me.WarningText, "WarningText")
        '
        'GenericError1
        '
        Me.GenericError1.Index = 1
        resources.ApplyResources(Me.GenericError1, "GenericError1")
        '
        'GenericError2
        '
        Me.GenericError2.Index = 2
        resources.ApplyResources(Me.GenericError2, "GenericError2")
        '
        'XMLError1
        '
        Me.XMLError1.Index = 3
        resources.ApplyResources(Me.XMLError1, "XMLError1")
        '
        'XMLError2
        '
        Me.XMLError2.Index = 4
        resources.ApplyResources(Me.XMLError2, "XMLError2")
        '
        'XMLError3
        '
        Me.XMLError3.Index = 5
        resources.ApplyResources(Me.XMLError3, "XMLError3")
        '
        'XMLError4
        '
        Me.XMLError4.Index = 6
        resources.ApplyResources(Me.XMLError4, "XMLError4")
        '
        'XMLError5
        '
        Me.XMLError5.Index = 7
        resources.ApplyResources(Me.XMLError5, "XMLError5")
        '
        'XMLError6
        '
        Me.XMLError6.Index = 8
        resources.ApplyResources(Me.XMLError6, "XMLError6")
        '
        'RangeError1
        '
        Me.RangeError1.Index = 9
        resources.ApplyResources(Me.RangeError1, "RangeError1")
        '
        'RangeError2
        '
        Me.RangeError2.Index = 10
        resources.ApplyResources(Me.RangeError2, "RangeError2")
        '
        'Warning2ndWorkbook
        '
        Me.Warning2ndWorkbook.Index = 11
        resources.ApplyResources(Me.Warning2ndWorkbook, "Warning2ndWorkbook")
        '
        'FileError1
        '
        Me.FileError1.Index = 12
        resources.ApplyResources(Me.FileError1, "FileError1")
        '
        'FileError2
        '
        Me.FileError2.Index = 13
        resources.ApplyResources(Me.FileError2, "FileError2")
        '
        'ClearCellError1
        '
        Me.ClearCellError1.DefaultItem = True
        Me.ClearCellError1.Index = 14
        resources.ApplyResources(Me.ClearCellError1, "ClearCellError1")
        '
        'CultureError1
        '
        Me.CultureError1.Index = 15
        resources.ApplyResources(Me.CultureError1, "CultureError1")
        '
        'SpellingError1
        '
        Me.SpellingError1.Index = 16
        resources.ApplyResources(Me.SpellingError1, "SpellingError1")
        '
        'SpellingError2
        '
        Me.SpellingError2.Index = 17
        resources.ApplyResources(Me.SpellingError2, "SpellingError2")
        '
        'xlMARGINAL
        '
        Me.xlMARGINAL.Index = 20
        resources.ApplyResources(Me.xlMARGINAL, "xlMARGINAL")
        '
        'ctlSollemexToolbar
        '
        Me.Controls.Add(Me.SollemexToolbar)
        Me.Name = "ctlSollemexToolbar"
        resources.ApplyResources(Me, "$this")
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MainMenu As System.Windows.Forms.ContextMenu
    Friend WithEvents SollemexMenuItem7 As System.Windows.Forms.MenuItem
    Friend WithEvents SollemexMenuItem10 As System.Windows.Forms.MenuItem
    Friend WithEvents SollemexMenuItem11 As System.Windows.Forms.MenuItem
    Friend WithEvents SollemexMenuItem12 As System.Windows.Forms.MenuItem
    Friend WithEvents SollemexMenuItem13 As System.Windows.Forms.MenuItem
    Friend WithEvents ConnectMenu As System.Windows.Forms.ContextMenu
    Friend WithEvents ConnectMenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents ConnectMenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents SollemexToolbarButton1 As System.Windows.Forms.ToolBarButton
    Friend WithEvents SollemexToolbarButton2 As System.Windows.Forms.ToolBarButton
    Friend WithEvents SollemexToolbar As System.Windows.Forms.ToolBar
    Friend WithEvents ConnectMenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents SollemexMenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents SollemexMenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents SollemexMenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents SollemexMenuItem4 As System.Windows.Forms.MenuItem
    Friend WithEvents SollemexMenuItem5 As System.Windows.Forms.MenuItem
    Friend WithEvents SollemexMenuItem6 As System.Windows.Forms.MenuItem
    Friend WithEvents SollemexMenuItem8 As System.Windows.Forms.MenuItem
    Friend WithEvents SollemexMenuItem9 As System.Windows.Forms.MenuItem
    Friend WithEvents SollemexMenuItem20 As System.Windows.Forms.MenuItem
    Friend WithEvents SollemexMenuItem21 As System.Windows.Forms.MenuItem
    Friend WithEvents UserMenuMsg As System.Windows.Forms.ContextMenu
    Friend WithEvents UIManagerMsg1 As System.Windows.Forms.MenuItem
    Friend WithEvents UIManagerMsg2 As System.Windows.Forms.MenuItem
    Friend WithEvents UIManagerMsg3 As System.Windows.Forms.MenuItem
    Friend WithEvents TesterMsg As System.Windows.Forms.ContextMenu
    Friend WithEvents TesterMsg1 As System.Windows.Forms.MenuItem
    Friend WithEvents WorkbookMsg As System.Windows.Forms.ContextMenu
    Friend WithEvents Company_Name As System.Windows.Forms.MenuItem
    Friend WithEvents Company_Menu As System.Windows.Forms.MenuItem
    Friend WithEvents Company_URL As System.Windows.Forms.MenuItem
    Friend WithEvents SheetNames As System.Windows.Forms.ContextMenu
    Friend WithEvents SheetName4 As System.Windows.Forms.MenuItem
    Friend WithEvents SheetName5 As System.Windows.Forms.MenuItem
    Friend WithEvents SheetName6 As System.Windows.Forms.MenuItem
    Friend WithEvents SheetName1 As System.Windows.Forms.MenuItem
    Friend WithEvents SheetName2 As System.Windows.Forms.MenuItem
    Friend WithEvents SheetName3 As System.Windows.Forms.MenuItem
    Friend WithEvents WorkbookClose1 As System.Windows.Forms.MenuItem
    Friend WithEvents WorkbookClose2 As System.Windows.Forms.MenuItem
    Friend WithEvents TesterMsg2 As System.Windows.Forms.MenuItem
    Friend WithEvents PrintWarning As System.Windows.Forms.MenuItem
    Friend WithEvents KITSErrorMsg As System.Windows.Forms.ContextMenu
    Friend WithEvents WarningText As System.Windows.Forms.MenuItem
    Friend WithEvents GenericError1 As System.Windows.Forms.MenuItem
    Friend WithEvents GenericError2 As System.Windows.Forms.MenuItem
    Friend WithEvents LossTestOverwrite1 As System.Windows.Forms.MenuItem
    Friend WithEvents LossTestOverwrite2 As System.Windows.Forms.MenuItem
    Friend WithEvents UIManagerMsg4 As System.Windows.Forms.MenuItem
    Friend WithEvents ConnectMenuItem4 As System.Windows.Forms.MenuItem
    Friend WithEvents LengthUnit1 As System.Windows.Forms.MenuItem
    Friend WithEvents LengthUnit2 As System.Windows.Forms.MenuItem
    Friend WithEvents XMLError1 As System.Windows.Forms.MenuItem
    Friend WithEvents XMLError2 As System.Windows.Forms.MenuItem
    Friend WithEvents XMLError3 As System.Windows.Forms.MenuItem
    Friend WithEvents UIManagerMsg5 As System.Windows.Forms.MenuItem
    Friend WithEvents UIManagerMsg6 As System.Windows.Forms.MenuItem
    Friend WithEvents UIManagerMsg7 As System.Windows.Forms.MenuItem
    Friend WithEvents UIManagerMsg8 As System.Windows.Forms.MenuItem
    Friend WithEvents UIManagerMsg9 As System.Windows.Forms.MenuItem
    Friend WithEvents UIManagerMsg10 As System.Windows.Forms.MenuItem
    Friend WithEvents UIManagerMsg11 As System.Windows.Forms.MenuItem
    Friend WithEvents UIManagerMsg12 As System.Windows.Forms.MenuItem
    Friend WithEvents UIManagerMsg13 As System.Windows.Forms.MenuItem
    Friend WithEvents UIManagerMsg14 As System.Windows.Forms.MenuItem
    Friend WithEvents RangeError1 As System.Windows.Forms.MenuItem
    Friend WithEvents xlFAIL As System.Windows.Forms.MenuItem
    Friend WithEvents xlPASS As System.Windows.Forms.MenuItem
    Friend WithEvents TestDirectionMsg1 As System.Windows.Forms.MenuItem
    Friend WithEvents TestDirectionMsg2 As System.Windows.Forms.MenuItem
    Friend WithEvents TestDirectionMsg3 As System.Windows.Forms.MenuItem
    Friend WithEvents ReferenceEndMsg1 As System.Windows.Forms.MenuItem
    Friend WithEvents ReferenceEndMsg2 As System.Windows.Forms.MenuItem
    Friend WithEvents ReferenceEndMsg3 As System.Windows.Forms.MenuItem
    Friend WithEvents UIManagerMsg15 As System.Windows.Forms.MenuItem
    Friend WithEvents UIManagerMsg16 As System.Windows.Forms.MenuItem
    Friend WithEvents Warning2ndWorkbook As System.Windows.Forms.MenuItem
    Friend WithEvents UIManagerMsg17 As System.Windows.Forms.MenuItem
    Friend WithEvents UIManagerMsg18 As System.Windows.Forms.MenuItem
    Friend WithEvents SheetName7 As System.Windows.Forms.MenuItem
    Friend WithEvents UIManagerMsg20 As System.Windows.Forms.MenuItem
    Friend WithEvents SollemexMenuItem14 As System.Windows.Forms.MenuItem
    Friend WithEvents XMLError4 As System.Windows.Forms.MenuItem
    Friend WithEvents UIManagerMsg21 As System.Windows.Forms.MenuItem
    Friend WithEvents FileError1 As System.Windows.Forms.MenuItem
    Friend WithEvents FileError2 As System.Windows.Forms.MenuItem
    Friend WithEvents ClearCellError1 As System.Windows.Forms.MenuItem
    Friend WithEvents XMLError5 As System.Windows.Forms.MenuItem
    Friend WithEvents LengthUnit3 As System.Windows.Forms.MenuItem
    Friend WithEvents LengthUnit4 As System.Windows.Forms.MenuItem
    Friend WithEvents UIManagerMsg22 As System.Windows.Forms.MenuItem
    Friend WithEvents UIManagerMsg23 As System.Windows.Forms.MenuItem
    Friend WithEvents UIManagerMsg24 As System.Windows.Forms.MenuItem
    Friend WithEvents SollemexMenuItem15 As System.Windows.Forms.MenuItem
    Friend WithEvents RangeError2 As System.Windows.Forms.MenuItem
    Friend WithEvents CultureError1 As System.Windows.Forms.MenuItem
    Friend WithEvents SpellingError1 As System.Windows.Forms.MenuItem
    Friend WithEvents SpellingError2 As System.Windows.Forms.MenuItem
    Friend WithEvents XMLError6 As System.Windows.Forms.MenuItem
    Friend WithEvents xlMARGINAL As System.Windows.Forms.MenuItem
    Friend WithEvents SollemexToolbarButton3 As System.Windows.Forms.ToolBarButton
End Class
End Namespace
