Imports Microsoft.Office.Interop, Microsoft.Office.Core ' Load Excel library.
Imports LorraTra.General

Namespace SelvaRo
''' -----------------------------------------------------------------------------
''' Project	 : KITS
''' Class	 : ToolBar.ToolbarManager
''' 
''' -----------------------------------------------------------------------------
''' <summary>
''' ToolbarManager configures KITS toolbar.
''' </summary>
''' <remarks>
''' 1.  This class deals with the KITSAddin Command bar and popup menus.  It allows 
''' to add, remove, activate, deactivate buttons.
''' 
''' 2.  All buttons in the KITS command bar should be added in the KitsCommandBar
''' class.  The buttons is assigned to a workbook, bar type, and a unique numeric 
''' Id.  Before each worksheet button should be assigned with a worksheet and a 
''' ID specific for that worksheet.  So in case of two LiveData sheets, the same
''' id will have two buttons, each assigned with a specific worksheet.
''' </remarks>
''' -----------------------------------------------------------------------------
Public Class ToolbarManager

    ''' <summary>
    ''' This value identifies the module in every GerrorMessenger call. The second argument, 1 to
    ''' 13, tells the catch sites apart.
    ''' </summary>
    Private Const ModNum As Integer = 68

    ''' <summary>
    ''' The click handler copies this text into the clicked control's caption after Dispatch
    ''' returns. The dispatched command must therefore leave the control's next caption here.
    ''' </summary>
    Public sMenuItemText As String
    Private TBArray() As TBData
    Private TBCount As Integer

    Private m_FormulaBarVisible As Boolean
    Private m_SwitchButtons As Boolean      ' Rotate Labelprint buttons.
    ''' <summary>
    ''' ResetSollemexBar deletes controls from the last one down to this position.
    ''' AddSollemexBars sets it to 2 after the menu is added, so the menu at position 1 survives.
    ''' </summary>
    Private m_SheetButtonPos As Integer     ' Starting position of the Sheet buttons.
    Private m_DisplayMenu As Boolean

    Private Structure TBData
        Public Name As String
        Public Visible As Boolean
    End Structure

    ''' ----------------------------------------------------------------------------
    ''' <summary>
    ''' List of buttons (including menu) in the KITS command bar structure
    ''' </summary>
    ''' ----------------------------------------------------------------------------
    Private Class KitsCommandBars
        Inherits CollectionBase

        ''' <summary>
        ''' The index is zero-based, as in the underlying CollectionBase list, unlike the 1-based
        ''' Office Controls collection.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal Index As Integer) As KitsCbButton
            Get
                Return CType(MyBase.List.Item(Index), KitsCbButton)
            End Get
        End Property

        ''' <summary>
        ''' Linear search that returns the first entry matching sheet, action and type, or Nothing.
        ''' All three parts are needed because the same action number appears once per sheet and in
        ''' both enums.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal iSheet As Integer, ByVal iAction As Integer, _
                    ByVal ButtonOn As TbParentType) As KitsCbButton
            Get
                Dim xItem As KitsCbButton, xValue As KitsCbButton = Nothing

                For Each xItem In Me
                    If xItem.SheetIndex = iSheet And xItem.ButtonIndex = iAction _
                            And xItem.Type = ButtonOn Then
                        xValue = xItem
                        Exit For
                    End If
                Next
                Return xValue
            End Get
        End Property

        Public Function Add(ByVal cbItem As KitsCbButton) As Integer
            Return (List.Add(cbItem))
        End Function

        Public Sub Remove(ByVal cbItem As KitsCbButton)
            List.Remove(cbItem)
        End Sub
    End Class

    ''' ----------------------------------------------------------------------------
    ''' <summary>
    ''' The button class that wrapped the menu item and the command push button
    ''' </summary>
    ''' ----------------------------------------------------------------------------
    Private Class KitsCbButton
        ''' <summary>
        ''' An entry whose sheet is not loaded, or whose button is Nothing, keeps the defaults:
        ''' sheet 0, action 0, CommandBarPopup, and Item Nothing. Callers check Item before use.
        ''' </summary>
        Public SheetIndex As Integer
        Public ButtonIndex As Integer
        Public [Type] As TbParentType

        ''' <summary>
        ''' Declaring the field WithEvents hooks Click while the button is stored here. Keeping the
        ''' wrapper in m_ToolbarButtons keeps that hookup alive for as long as the button is
        ''' tracked.
        ''' </summary>
        Private WithEvents cbItem As CommandBarButton

        Public ReadOnly Property Item() As CommandBarButton
            Get
                Return (cbItem)
            End Get
        End Property

        ''' <summary>
        ''' The handler branches on Type before ButtonIndex, because one index value means different
        ''' commands in TbPopup and TbButton.
        ''' </summary>
        Private Sub cbItem_Click(ByVal Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles cbItem.Click
            ' I.The popup menu items are attached to this sub.
            If [Type] = TbParentType.CommandBarPopup Then
                Select Case ButtonIndex
                    Case TbPopup.LossTesting
                        ThisWorkbook.AddKitsSheet(ThisWorkbook.KitsSheet.SheetId.LossTesting)
                    Case TbPopup.LiveData
                        ThisWorkbook.AddKitsSheet(ThisWorkbook.KitsSheet.SheetId.LiveData)
                    Case TbPopup.MeterReading
                        ThisWorkbook.AddKitsSheet(ThisWorkbook.KitsSheet.SheetId.MeterReading)
                    Case TbPopup.DataLogging
                        ThisWorkbook.AddKitsSheet(ThisWorkbook.KitsSheet.SheetId.DataLogging)
                    Case TbPopup.MeterDump
                        ThisWorkbook.AddKitsSheet(ThisWorkbook.KitsSheet.SheetId.MeterDump)
                    Case TbPopup.NewReport
                        ThisWorkbook.AddKitsSheet(ThisWorkbook.KitsSheet.SheetId.NewReport)
                    Case TbPopup.MeterPort
                        General.OnSetupMeterPort()

                    Case TbPopup.WordManual
                        General.OnWordManual()
                    Case TbPopup.HtmlManual
                        General.OnHtmlManual()
                    Case TbPopup.AboutKits
                        General.OnAboutKITS()
                    Case TbPopup.GotoWeb
                        General.OnGotoWeb()

                    ' Dispatch receives the visible caption, not ButtonIndex, so renaming a
                    ' resource string changes the text the sheet receives.
                    Case TbPopup.DLPrintDataSummary, _
                         TbPopup.DLPrintGraph, _
                         TbPopup.DLPrintGraphSummary
                        ThisWorkbook.Dispatch(ThisWorkbook.KitsSheet.SheetId.DataLogging, Ctrl.Caption)

                    ' The show/hide items are left out of this case because they also need their
                    ' caption refreshed after dispatch.
                    Case TbPopup.LDTerminalIdNames To TbPopup.LDAutotestWait, _
                         TbPopup.LDSaveAsLog To TbPopup.LDClearDataBA
                        ThisWorkbook.Dispatch(ThisWorkbook.KitsSheet.SheetId.LiveData, Ctrl.Caption)
                    Case TbPopup.LDShowJobDetails To TbPopup.LDShowTestSummary
                        ThisWorkbook.Dispatch(ThisWorkbook.KitsSheet.SheetId.LiveData, Ctrl.Caption)
                        ' The caption is replaced after Dispatch so the item can flip between its
                        ' two texts.
                        Ctrl.Caption = ThisWorkbook.m_tbMan.sMenuItemText

                    Case TbPopup.LTShowJobDetails To TbPopup.LTShowFormula
                        ThisWorkbook.Dispatch(ThisWorkbook.KitsSheet.SheetId.LossTesting, Ctrl.Caption)
                        Ctrl.Caption = ThisWorkbook.m_tbMan.sMenuItemText

                End Select
            ElseIf [Type] = TbParentType.CommandBar Then
                Select Case ButtonIndex
                    Case TbButton.LDConnect
                        ToolbarClickConnect(ThisWorkbook.KitsSheet.SheetId.LiveData, Ctrl)
                    Case TbButton.LTConnect
                        ToolbarClickConnect(ThisWorkbook.KitsSheet.SheetId.LossTesting, Ctrl)
                    Case TbButton.MDConnect
                        ToolbarClickConnect(ThisWorkbook.KitsSheet.SheetId.MeterDump, Ctrl)
                    Case TbButton.DLConnect
                        ToolbarClickConnect(ThisWorkbook.KitsSheet.SheetId.DataLogging, Ctrl)
                    Case TbButton.NRConnect
                        ToolbarClickConnect(ThisWorkbook.KitsSheet.SheetId.NewReport, Ctrl)

                    Case TbButton.DLLoad
                        ThisWorkbook.Dispatch(ThisWorkbook.KitsSheet.SheetId.DataLogging, Ctrl.Caption)
                    Case TbButton.DLBottom
                        ThisWorkbook.Dispatch(ThisWorkbook.KitsSheet.SheetId.DataLogging, Ctrl.Caption)
                        Ctrl.Caption = ThisWorkbook.m_tbMan.sMenuItemText

                    Case TbButton.MDFill, _
                         TbButton.MDClear
                        ThisWorkbook.Dispatch(ThisWorkbook.KitsSheet.SheetId.MeterDump, Ctrl.Caption)

                    ' This range covers LPOptions, LPFill, LPPrint, LPOnebyOne and LPClear.
                    Case TbButton.LPOptions To TbButton.LPClear
                        ThisWorkbook.Dispatch(ThisWorkbook.KitsSheet.SheetId.LabelPrinting, Ctrl.Caption)

                    Case TbButton.NRSetup To TbButton.NRClear
                        ThisWorkbook.Dispatch(ThisWorkbook.KitsSheet.SheetId.NewReport, Ctrl.Caption)

                    Case TbButton.HtmlManual
                        General.OnUserManual()
                End Select
            End If
        End Sub

        ' Connect and Disconnect buttons are one button that shared a/m caption, 
        ' therefore, changing caption operates on both the displayed Connect and 
        ' Disconnect buttons
        Private Sub ToolbarClickConnect(ByVal SheetId As ThisWorkbook.KitsSheet.SheetId, _
                ByVal Ctrl As CommandBarButton)
            ' Toggle first, then read LinkState in GetConnectNameTip. The new caption then
            ' reflects the state after the toggle, not before it.
            ThisWorkbook.m_tester.ToggleConnectButton()
            ThisWorkbook.m_tbMan.GetConnectNameTip(Ctrl.Caption, Ctrl.TooltipText)
            Select Case SheetId
                Case ThisWorkbook.KitsSheet.SheetId.LiveData
                    ThisWorkbook.Dispatch(ThisWorkbook.KitsSheet.SheetId.LiveData, "UpDateSheetOnConnect")

                Case ThisWorkbook.KitsSheet.SheetId.DataLogging
                    ' DataLogging refreshes only when the meter changed and the link is up. Other
                    ' sheets apart from LiveData get no refresh.
                    If ThisWorkbook.m_tester.m_MeterChanged And ThisWorkbook.m_tester.netMeter.LinkState Then
                        ThisWorkbook.Dispatch(ThisWorkbook.KitsSheet.SheetId.DataLogging, "UpDateSheetOnConnect")
                    End If

            End Select
        End Sub

        Public Sub New(ByVal iSheet As Integer, ByVal iAction As Integer, _
                    ByVal ButtonOn As TbParentType, ByVal cbButton As CommandBarButton)
            ' A missing sheet or button leaves the wrapper unset, but the caller still adds it to
            ' the collection.
            If ThisWorkbook.m_sheets(iSheet) IsNot Nothing AndAlso cbButton IsNot Nothing Then
                SheetIndex = iSheet
                [Type] = ButtonOn
                ButtonIndex = iAction
                cbItem = cbButton
            End If
        End Sub
    End Class

    ' Create a Commandbar item collection to hold all the command bars and popup menus 
    ' we are creating, so we can track them and reference them if we want.
    Private m_ToolbarButtons As New KitsCommandBars


    ' Create the KITS toolbar and its menu items.
    Public Sub AddSollemexBars(ByVal iSheet As Integer)
        Dim cbKitsToolbar As CommandBar = Nothing

        ' Check if the Sollemex commandbar is already exist.
        Try
            ' Looking up a command bar name that does not exist raises an error. The empty catch
            ' turns that into Nothing so the bar is created below.
            cbKitsToolbar = KitsApplication.CommandBars(TOOLBAR_NAME)
        Catch ex As Exception
            ' When there is no commandbar
        End Try
        If cbKitsToolbar Is Nothing Then
            ' Create Kits buttons on Kits toolbar.
            cbKitsToolbar = CType(KitsApplication.CommandBars, _CommandBars).Add( _
                TOOLBAR_NAME, MsoBarPosition.msoBarTop, , True)
            ' Position 1 is reserved for the Sollemex menu, and sheet buttons start after it.
            ' The menu is built only when the bar is newly created, so an existing bar keeps its
            ' menu.
            m_SheetButtonPos = 1
            m_DisplayMenu = True
            AddSollemexMenu(iSheet)
            m_SheetButtonPos += 1
        End If
        cbKitsToolbar.Visible = True
    End Sub

    ' The button added to cbKitsToolbar should be cleared and rebuilt each time a 
    ' new sheet activated so I don’t accumulate so many buttons in the cbKitsToolar.
    Public Function ResetSollemexBar() As CommandBar
        Dim cbKitsToolbar As CommandBar = Nothing

        Try
            ' When the bar is missing, a new empty bar is created, so the delete loop below has
            ' nothing to remove.
            cbKitsToolbar = KitsApplication.CommandBars(TOOLBAR_NAME)
        Catch ex As Exception
            ' When there is no commandbar
            cbKitsToolbar = CType(KitsApplication.CommandBars, _CommandBars).Add( _
                TOOLBAR_NAME, MsoBarPosition.msoBarTop, , True)
        End Try
        ' Try and delete all KIT buttons and menus from the top
        For iButton As Integer = cbKitsToolbar.Controls.Count To m_SheetButtonPos Step -1
            ' The loop counts down so that each deletion leaves lower indexes unchanged. With 5
            ' controls and a start position of 2, it deletes 5, 4, 3 and 2 and leaves the menu at
            ' 1.
            cbKitsToolbar.Controls(iButton).Delete()
        Next
        Return (cbKitsToolbar)
    End Function

    ' Create the KITS menu item.
    Private Sub AddSollemexMenu(ByVal iSheet As Integer)
        Dim cbKitsToolbar As CommandBar = Nothing
        Dim cbKitsMenu As CommandBarPopup = Nothing

        ' Get the Sollemex commandbar.
        Try
            cbKitsToolbar = KitsApplication.CommandBars(TOOLBAR_NAME)
        Catch ex As Exception
            GerrorMessenger(ModNum, 1, ex.Message)
        End Try

        Try
            ' Add the Sollemex menu to the Sollemex bar.
            cbKitsMenu = CType(cbKitsToolbar.Controls.Add( _
                MsoControlType.msoControlPopup, , , , True), CommandBarPopup)
            ' The leading "&" makes the first character of the menu name its access key.
            cbKitsMenu.Caption = "&" + m_MainMenuName
            cbKitsMenu.TooltipText = KITSMsg.GetString("SollemexMenuItem20.Text") + _
                    m_CompanyName + KITSMsg.GetString("SollemexMenuItem21.Text")

            AddItemToMenu(cbKitsMenu, KITSMsg.GetString("SollemexMenuItem1.Text"), _
                    TbPopup.LossTesting, 0, iSheet, False)
            AddItemToMenu(cbKitsMenu, KITSMsg.GetString("SollemexMenuItem2.Text"), _
                    TbPopup.LiveData, 0, iSheet, False)
            AddItemToMenu(cbKitsMenu, KITSMsg.GetString("SollemexMenuItem3.Text"), _
                    TbPopup.MeterReading, 0, iSheet, False)
            AddItemToMenu(cbKitsMenu, KITSMsg.GetString("SollemexMenuItem4.Text"), _
                    TbPopup.DataLogging, 0, iSheet, False)
            AddItemToMenu(cbKitsMenu, KITSMsg.GetString("SollemexMenuItem6.Text"), _
                    TbPopup.MeterDump, 0, iSheet, False)
            AddItemToMenu(cbKitsMenu, KITSMsg.GetString("SollemexMenuItem14.Text"), _
                    TbPopup.NewReport, 8, iSheet, False)
            ' A True last argument sets BeginGroup, which draws a separator above Meter Port, the
            ' Word manual and About.
            AddItemToMenu(cbKitsMenu, KITSMsg.GetString("SollemexMenuItem7.Text"), _
                    TbPopup.MeterPort, 526, iSheet, True)

            ' Help Menu
            AddItemToMenu(cbKitsMenu, KITSMsg.GetString("SollemexMenuItem10.Text"), _
                    TbPopup.WordManual, 42, iSheet, True)
            AddItemToMenu(cbKitsMenu, KITSMsg.GetString("SollemexMenuItem12.Text") _
                    + " " + m_ProgName, TbPopup.AboutKits, 0, iSheet, True)
            AddItemToMenu(cbKitsMenu, m_CompanyName + " " + KITSMsg.GetString("SollemexMenuItem13.Text"), _
                    TbPopup.GotoWeb, 0, iSheet, False)
        Catch ex As Exception
            GerrorMessenger(ModNum, 2, ex.Message)
        End Try
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ' Add menu item to the sollemex menu and track in the m_ToolbarButtons collection
    Public Sub AddItemToMenu(ByVal objMenu As CommandBarPopup, ByVal strName As String, _
            ByVal iAction As Integer, ByVal intFaceID As Integer, ByVal iSheet As Integer, _
            Optional ByVal bGroup As Boolean = False)
        Dim objReMeter As CommandBarButton

        If objMenu Is Nothing Then Exit Sub
        Try
            ' Add the item to the menu and setup its name and behavior.
            objReMeter = CType(objMenu.Controls.Add(MsoControlType.msoControlButton), CommandBarButton)
            With objReMeter
                .Caption = strName
                .Style = MsoButtonStyle.msoButtonIconAndCaption
                .BeginGroup = bGroup
                ' A face ID of 0 keeps the default face, because FaceId is set only for positive
                ' values.
                If intFaceID > 0 Then .FaceId = intFaceID
            End With

            ' Add the reference to the newly created button to the collection 
            m_ToolbarButtons.Add(New KitsCbButton(iSheet, iAction, TbParentType.CommandBarPopup, objReMeter))
        Catch ex As Exception
            GerrorMessenger(ModNum, 3, ex.Message)
        End Try
    End Sub

    Public Sub AddButtonToBar(ByVal objBar As CommandBar, ByVal strName As String, _
            ByVal iAction As Integer, ByVal strTip As String, ByVal intFaceID As Integer, ByVal iSheet As Integer)
        Dim objReMeter As CommandBarButton

        If objBar Is Nothing Then Exit Sub
        Try
            ' Add the item to the menu and setup its name and behavior.
            objReMeter = CType(objBar.Controls.Add(MsoControlType.msoControlButton), CommandBarButton)
            With objReMeter
                .Caption = strName
                .Style = MsoButtonStyle.msoButtonIconAndCaption
                .TooltipText = strTip
                ' Every bar button starts a new group, so each one gets a separator before it.
                .BeginGroup = True
                If intFaceID > 0 Then .FaceId = intFaceID
            End With
            ' Add the reference to the newly created button to the collection.
            m_ToolbarButtons.Add(New KitsCbButton(iSheet, iAction, TbParentType.CommandBar, objReMeter))

        Catch ex As Exception
            GerrorMessenger(ModNum, 4, ex.Message)
        End Try
    End Sub

    Public Function AddMenuToBar(ByVal objBar As CommandBar, ByVal strName As String, ByVal strTip As String) As CommandBarPopup
        Dim objReMenu As CommandBarPopup

        ' Returns Nothing when the bar is Nothing or the add fails. The popup itself is not stored
        ' in m_ToolbarButtons; only items added through AddItemToMenu or AddButtonToBar are
        ' tracked.
        If objBar Is Nothing Then Exit Function
        Try
            ' Add the item to the bar and setup its name and behavior.
            objReMenu = CType(objBar.Controls.Add(MsoControlType.msoControlPopup, , , , True), CommandBarPopup)
            objReMenu.Caption = strName
            objReMenu.TooltipText = strTip
            objReMenu.BeginGroup = True
            Return objReMenu
        Catch ex As Exception
            GerrorMessenger(ModNum, 5, ex.Message)
        End Try
    End Function

    Public Sub RemoveButtonFromBar(ByVal iAction As Integer, ByVal iSheet As Integer)
        Try
            ' Only the first entry matching sheet, action and bar type is removed. An entry whose
            ' Item is Nothing stays in the collection.
            Dim cbContextE As KitsCbButton = m_ToolbarButtons.Item(iSheet, iAction, TbParentType.CommandBar)
            If cbContextE Is Nothing Then Exit Sub
            If cbContextE.Item Is Nothing Then Exit Sub
            ' The Office control is deleted before the wrapper is dropped. If Delete throws, the
            ' wrapper stays tracked.
            cbContextE.Item.Delete()
            m_ToolbarButtons.Remove(cbContextE)
        Catch ex As Exception
            GerrorMessenger(ModNum, 7, ex.Message)
        End Try
    End Sub

    Public Sub RemoveMenuItemFromBar(ByVal iAction As Integer, ByVal iSheet As Integer)
        Try
            Dim cbContextE As KitsCbButton = m_ToolbarButtons.Item(iSheet, iAction, TbParentType.CommandBarPopup)
            If cbContextE Is Nothing Then Exit Sub
            If cbContextE.Item Is Nothing Then Exit Sub
            cbContextE.Item.Delete()
            m_ToolbarButtons.Remove(cbContextE)
        Catch ex As Exception
            GerrorMessenger(ModNum, 8, ex.Message)
        End Try
    End Sub

    Public Sub RemoveSollemexBars()
        Try
            KitsApplication.CommandBars(TOOLBAR_NAME).Delete()
            m_ToolbarButtons.Clear()    ' Remove all menu buttons from the collectin.
        Catch ex As Exception
            GerrorMessenger(ModNum, 9, ex.Message)
        End Try
    End Sub

    Public Sub ExecuteBulitInCommand(ByVal strMenuName As String, ByVal strItemName As String)
        Dim civeow As CommandBarPopup

        Try
            ' The built-in menu and its item are both found by caption text. A missing item is
            ' ignored silently, while a missing menu is reported.
            civeow = CType(KitsApplication.CommandBars("Worksheet Menu Bar"). _
                     Controls(strMenuName), CommandBarPopup)
            Try
                civeow.Controls(strItemName).Execute()
            Catch ex As Exception
                ' Only a no menu found error
            End Try
        Catch ex As Exception
            GerrorMessenger(ModNum, 10, ex.Message)
        End Try
    End Sub

    ' Clear KIT toolbars.  This is called to re-initialize the bar when account status change
    Public Sub RemoveSollemexbar()
        Dim kbar As CommandBar

        ClearSollemexbar()
        Try
            kbar = KitsApplication.CommandBars(TOOLBAR_NAME)
            ' Delete the menu bar too
            If kbar IsNot Nothing Then kbar.Controls(1).Delete()
        Catch ex As Exception
            GerrorMessenger(ModNum, 11, ex.Message)
        End Try
    End Sub

    ''' ----------------------------------------------------------------------------
    ''' <summary>
    ''' Clear out the toolbar and leaving the first menu.
    ''' </summary>
    ''' <remarks>
    ''' The button added to cbKitsToolbar should be cleared and rebuilt each time a 
    ''' new sheet activated so I don’t accumulate so many buttons in the cbKitsToolar.
    ''' </remarks>
    ''' ----------------------------------------------------------------------------
    Public Sub ClearSollemexbar()
        Dim kbar As CommandBar, kbutton As KitsCbButton

        ' Try and delete all KIT buttons from the collection that is not in the menu
        For kitem As Integer = m_ToolbarButtons.Count - 1 To NUMOFSOLLEMEXMENU Step -1
            Try
                kbutton = m_ToolbarButtons.Item(kitem)
                If kbutton IsNot Nothing Then
                    If kbutton.Item IsNot Nothing Then
                        kbutton.Item.Delete()
                        m_ToolbarButtons.RemoveAt(kitem)
                    End If
                End If
            Catch ex As Exception
                GerrorMessenger(ModNum, 12, ex.Message)
            End Try
        Next

        ' Try and delete all KIT buttons from the top
        Try
            kbar = KitsApplication.CommandBars(TOOLBAR_NAME)
        Catch ex As Exception
            ' When there is no commandbar
            kbar = Nothing
        End Try
        If kbar Is Nothing Then Exit Sub
        ' The loop stops at 2 so control 1, the menu, is kept. It runs downward so each deletion
        ' does not renumber the controls still to be visited.
        For icheck As Integer = kbar.accChildCount - 1 To 2 Step -1
            Try
                kbar.Controls(icheck).Delete()
            Catch ex As Exception
                GerrorMessenger(ModNum, 13, ex.Message)
            End Try
        Next
    End Sub

    Public Sub GetConnectNameTip(ByRef sName As String, ByRef sTip As String)
        ' While linked, the button shows ConnectMenuItem2; otherwise it shows ConnectMenuItem1.
        ' The tooltip is the same in both states.
        If ThisWorkbook.m_tester.netMeter.LinkState Then
            sName = KITSMsg.GetString("ConnectMenuItem2.Text")
        Else
            sName = KITSMsg.GetString("ConnectMenuItem1.Text")
        End If
        sTip = KITSMsg.GetString("ConnectMenuItem3.Text")
    End Sub

    Public Sub GetJumpNameTip(ByRef sName As String, ByRef sTip As String)
        sName = KITSMsg.GetString("SollemexToolbarButton3.Text")
        sTip = KITSMsg.GetString("SollemexToolbarButton3.ToolTipText")
    End Sub

    ' Enable of disable the Connect button in toolbar and the setup menu in the Sollemex 
    ' menu for a worksheet.  For worksheet other than DataLogging, the toolbar button 
    ' and menu only contain the Connect button and menu; for DataLogging the setup is 
    ' a submenu item.
    Public Sub EnableLoggingConnect(ByVal iSheet As Integer, ByVal bEnable As Boolean)
        Try
            ' On a sheet without a DLConnect bar button, the lookup returns Nothing and reading
            ' Item throws. The empty catch makes the call do nothing there.
            CType(m_ToolbarButtons.Item(iSheet, TbButton.DLConnect, TbParentType.CommandBar). _
                Item, CommandBarButton).Enabled = bEnable
        Catch ex As Exception
            ' No button on current worksheet
        End Try
    End Sub

End Class
End Namespace
