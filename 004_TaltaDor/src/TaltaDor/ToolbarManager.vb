' Builds, updates and tears down one temporary Office command bar named by TOOLBAR_NAME, and
' routes clicks on its controls to the matching sheet actions. Each button or menu item that is
' added gets wrapped in a KitsCbButton with a sheet index, an action number and a parent type, and
' the wrapper is stored in m_ToolbarButtons. The click handler uses the parent type and action
' number to choose what to call, so the numbers passed when adding a control must match the Select
' Case branches. Position 1 on the bar holds the main popup menu, and later controls start at
' m_SheetButtonPos, which the reset, refresh and clear routines rely on.
Imports Microsoft.Office.Core
Imports [Microsoft].Office.Interop.Excel

Imports LanreLix.KIDrv
Imports WelsaNix

Namespace TaltaDor
Public Class ToolbarManager
    ''' <summary>
    ''' Passed as the module number to GerrorMessenger, with a separate code for each failure site,
    ''' and also built into the "68-12" and "68-13" texts in ClearSollemexbar.
    ''' </summary>
    Const ModNum As Integer = 68

    Private Structure TBData
        Dim Name As String      'Save Command Bar Name
        Dim Visible As Boolean  'Save Command Bar visibility
    End Structure
    ''' <summary>
    ''' Read by the click handler right after certain Dispatch calls; its value at that moment
    ''' becomes the clicked control's new caption.
    ''' </summary>
    Public sMenuItemText As String

    Private TBArray() As TBData
    Private TBCount As Integer
    Private m_FormulaBarVisible As Boolean
    Private m_SwitchButtons As Boolean
    ''' <summary>
    ''' First bar control index treated as removable by ResetSollemexBar and searched by
    ''' RefreshConnectButton; set to 2 once AddSollemexBars creates the bar and its menu.
    ''' </summary>
    Private m_SheetButtonPos As Integer
    Private m_DisplayMenu As Boolean

    ''' <summary>
    ''' Registry of every wrapped control, searched by sheet, action and parent type for removal,
    ''' enabling and click routing.
    ''' </summary>
    Private m_ToolbarButtons As KitsCommandBars = New KitsCommandBars
    ''' <summary>
    ''' Ties one Office button to the sheet and action number it was created for, and holds it
    ''' WithEvents so its Click event reaches cbItem_Click while the wrapper is kept in
    ''' m_ToolbarButtons.
    ''' </summary>
    Private Class KitsCbButton
        Public SheetIndex As Integer
        Public ButtonIndex As Integer
        Public Type As TbParentType
        Private WithEvents cbItem As CommandBarButton

        Public ReadOnly Property Item() As CommandBarButton
            Get
                Item = cbItem
            End Get
        End Property

        ''' <summary>
        ''' Runs the version check first and does nothing if it fails. It then routes by parent
        ''' type, because the same action number means different things in the popup menu and on the
        ''' bar: 14 is the web link in the menu but the LiveData connect on the bar. Popup actions 8
        ''' to 10 and unlisted numbers fall through and do nothing.
        ''' </summary>
        Private Sub cbItem_Click(ByVal Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles cbItem.Click
            If m_OutputDiag IsNot Nothing And 0 Then
                m_OutputDiag.WriteDiag(Now.ToShortTimeString & ": Clicking CreateSollemex button (" & Ctrl.Caption & ")")
            End If
            If m_hidden.CheckWorkbookVersion() = False Then Exit Sub

            If Type = TbParentType.CommandBarPopup Then
                Select Case ButtonIndex
                    Case 1
                        AddKitsSheet(KitsSheet.SheetId.LossTesting)
                        Exit Sub
                    Case 2
                        AddKitsSheet(KitsSheet.SheetId.LiveData)
                        Exit Sub
                    Case 3
                        AddKitsSheet(KitsSheet.SheetId.MeterReading)
                        Exit Sub
                    Case 4
                        AddKitsSheet(KitsSheet.SheetId.DataLogging)
                        Exit Sub
                    Case 5
                        AddKitsSheet(KitsSheet.SheetId.MeterDump)
                        Exit Sub
                    Case 6
                        AddKitsSheet(KitsSheet.SheetId.NewReport)
                        Exit Sub
                    Case 7
                        OnSetupMeterPort()
                        Exit Sub
                    Case 8, 9, 10
                    Case 11
                        OnWordManual()
                        Exit Sub
                    Case 12
                        OnHtmlManual()
                        Exit Sub
                    Case 13
                        OnAboutKITS()
                        Exit Sub
                    Case 14
                        General.OnGotoWeb()
                        Exit Sub
                    Case 40, 41, 42
                        Dispatch(KitsSheet.SheetId.DataLogging, Ctrl.Caption)
                        Exit Sub
                    Case 15, 16, 17, 18, 20, 24, 25, 26, 27, 28, 29, 30, 31, 32, 33, 34, 35
                        Dispatch(KitsSheet.SheetId.LiveData, Ctrl.Caption)
                        Exit Sub
                    Case 19 '"Secure readings"
                        ToggleSecureData(Ctrl)
                        Exit Sub
                    Case 21, 22, 23 'Logging type change
                        Dispatch(KitsSheet.SheetId.LiveData, Ctrl.Caption)
                        ' The caption is swapped for sMenuItemText after the dispatch, so the item
                        ' shows the text held there once the sheet has handled the command.
                        Ctrl.Caption = m_tbMan.sMenuItemText
                        Exit Sub
                    Case 37, 38, 39 'Loss testing Options
                        Dispatch(KitsSheet.SheetId.LossTesting, Ctrl.Caption)
                        Ctrl.Caption = m_tbMan.sMenuItemText
                        Exit Sub
                    Case 36
                        ToggleUnlinked(Ctrl)
                        Exit Sub
                End Select
            ElseIf Type = TbParentType.CommandBar Then
                Select Case ButtonIndex
                    Case 14
                        ToolbarClickConnect(KitsSheet.SheetId.LiveData, Ctrl)
                    Case 13
                        ToolbarClickConnect(KitsSheet.SheetId.LossTesting, Ctrl)
                    Case 2
                        ToolbarClickConnect(KitsSheet.SheetId.MeterDump, Ctrl)
                    Case 10
                        ToolbarClickConnect(KitsSheet.SheetId.DataLogging, Ctrl)
                    Case 15
                        ToolbarClickConnect(KitsSheet.SheetId.NewReport, Ctrl)
                    Case 12
                        Dispatch(KitsSheet.SheetId.DataLogging, Ctrl.Caption)
                    Case 11
                        Dispatch(KitsSheet.SheetId.DataLogging, Ctrl.Caption)
                        ' Same caption refresh as the popup logging items, but for the bar button
                        ' with action 11.
                        Ctrl.Caption = m_tbMan.sMenuItemText
                    Case 3, 4
                        Dispatch(KitsSheet.SheetId.MeterDump, Ctrl.Caption)
                    Case 5, 6, 7, 8, 9
                        Dispatch(KitsSheet.SheetId.LabelPrinting, Ctrl.Caption)
                    Case 16, 17, 18
                        Dispatch(KitsSheet.SheetId.NewReport, Ctrl.Caption)
                    Case 1
                        OnUserManual()
                End Select
            End If

        End Sub
        ''' <summary>
        ''' Compares the current caption with the text from GetKITSLinkCapton to tell which state
        ''' the control is in. Going to the other state needs ConfirmKITSUnlik to return True, and
        ''' cancelling leaves both the caption and the hidden name unchanged. Going back sets sNew
        ''' directly. ToggleHiddenName runs only when the caption changed.
        ''' </summary>
        Private Sub ToggleUnlinked(ByRef Ctrl As CommandBarButton)
            'Check to see if disabling KITS Links
            Dim iCurr As Integer
            Dim sNew As String = GetKITSLinkCapton(iCurr)

            If Ctrl.Caption = sNew Then
                'We are typing to toggle to Unlinked
                If ConfirmKITSUnlik() = False Then Exit Sub
                'We are typing to toggle to Unlinked
                Ctrl.Caption = GetKITSLinkCapton(1)
            Else
                'We are toggling to Linked state
                Ctrl.Caption = sNew
            End If

            ToggleHiddenName()
        End Sub
        ''' <summary>
        ''' Toggles the connect state before it checks anything, so LinkState already shows the new
        ''' state. For LiveData, a successful connect with an invalid meter serial number is toggled
        ''' back before any caption or sheet update. VB And evaluates both operands, so LinkState is
        ''' read even for other sheets.
        ''' </summary>
        Private Sub ToolbarClickConnect(ByVal SheetId As KitsSheet.SheetId, ByVal Ctrl As CommandBarButton)

            m_tester.ToggleConnectButton()

            'If we are connecting, make sure meter SN is valid.
            If SheetId = KitsSheet.SheetId.LiveData And m_tester.netMeter.LinkState Then
                If ValidMeterSNToConnect() = False Then
                    'We have not connect so toggle the button back
                    m_tester.ToggleConnectButton()
                    Exit Sub
                End If
            End If

            ' Passing the caption and tooltip properties ByRef writes the connect or disconnect
            ' text back into the clicked button.
            m_tbMan.GetConnectNameTip(Ctrl.Caption, Ctrl.TooltipText)

            Select Case SheetId
                Case KitsSheet.SheetId.LiveData
                    Dispatch(KitsSheet.SheetId.LiveData, "UpDateSheetOnConnect")
                Case KitsSheet.SheetId.DataLogging
                    'Conditions to enable test button on Logging sheet
                    If m_tester.m_MeterChanged And m_tester.netMeter.LinkState Then
                        Dispatch(KitsSheet.SheetId.DataLogging, "UpDateSheetOnConnect")
                    End If
            End Select
        End Sub

        ''' <summary>
        ''' Leaves every field at its default when the sheet slot is empty or no button is given.
        ''' Such a wrapper still gets added by the callers, but it never receives clicks and its
        ''' Item is Nothing, which the remove routines check for.
        ''' </summary>
        Public Sub New(ByVal iSheet As Integer, ByVal iAction As Integer, ByVal ButtonOn As TbParentType, ByVal cbButton As CommandBarButton)
            If m_sheets(iSheet) Is Nothing Then Exit Sub
            If cbButton Is Nothing Then Exit Sub
            SheetIndex = iSheet
            Type = ButtonOn
            ButtonIndex = iAction
            cbItem = cbButton

        End Sub
    End Class
    ''' <summary>
    ''' Typed wrapper over CollectionBase that stores KitsCbButton objects in insertion order.
    ''' </summary>
    Private Class KitsCommandBars
        Inherits CollectionBase

        Public Function Add(ByVal cbItem As KitsCbButton) As Integer
            Add = List.Add(cbItem)
        End Function
        Public Sub Remove(ByVal cbItem As KitsCbButton)
            List.Remove(cbItem)
        End Sub
        Default Public ReadOnly Property Item(ByVal index As Integer) As KitsCbButton
            Get
                Item = CType(List.Item(index), KitsCbButton)
            End Get
        End Property

        ''' <summary>
        ''' Linear search that returns the first wrapper matching all three keys, or Nothing when
        ''' none matches, because the result starts unset.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal iSheet As Integer, ByVal iAction As Integer, ByVal ButtonOn As TbParentType) As KitsCbButton
            Get
                Dim kitsItem As KitsCbButton = Nothing
                For Each kitsItem In List
                    If kitsItem.SheetIndex = iSheet And kitsItem.ButtonIndex = iAction And kitsItem.Type = ButtonOn Then

                        Item = kitsItem
                        Exit For
                    End If
                Next
            End Get
        End Property
    End Class



    ''' <summary>
    ''' CommandBars.Item throws when the bar is missing, and the empty Catch turns that into a
    ''' Nothing result that triggers creation. Only a newly created bar gets the popup menu and a
    ''' fresh m_SheetButtonPos. Passing True makes the bar temporary, so Office does not keep it
    ''' between sessions.
    ''' </summary>
    Public Sub AddSollemexBars(ByVal iSheet As Integer)
        Dim myBar As CommandBar = Nothing
        Dim sErrMsg As String = ". "

        Try
            myBar = KitsApplication.CommandBars.Item(TOOLBAR_NAME)
        Catch ex As Exception
        End Try

        If myBar Is Nothing Then
            sErrMsg &= "myBar is Nothing. "
            Try
                myBar = KitsApplication.CommandBars.Add(TOOLBAR_NAME, MsoBarPosition.msoBarTop, Type.Missing, True)

                sErrMsg &= "myBar name = " & myBar.Name & ". "

                ' Starts at 1 while the menu is added at position 1, then moves to 2 so per-sheet
                ' controls begin after the menu.
                m_SheetButtonPos = 1
                m_DisplayMenu = True
                AddSollemexMenu(iSheet)

                sErrMsg &= "myBar added to sheet " & iSheet & ". "
                m_SheetButtonPos += 1

            Catch ex As Exception
                sErrMsg &= "myBar add error: " & ex.Message
            End Try
        Else
            sErrMsg &= "myBar exists: " & myBar.Name
        End If

        myBar.Visible = True

        Exit Sub

    End Sub
    ''' <summary>
    ''' Gets the bar or creates it if the lookup throws. It then deletes controls from the last one
    ''' down to m_SheetButtonPos, going downward so each deletion leaves lower indexes unchanged.
    ''' With 6 controls and position 2, controls 6 to 2 go and the menu at 1 stays. The wrappers in
    ''' m_ToolbarButtons are left untouched.
    ''' </summary>
    Public Function ResetSollemexBar() As CommandBar
        Dim j As Integer
        Dim myBar As CommandBar = Nothing


        Try
            myBar = KitsApplication.CommandBars.Item(TOOLBAR_NAME)
        Catch ex As Exception
            myBar = KitsApplication.CommandBars.Add(TOOLBAR_NAME, MsoBarPosition.msoBarTop, Type.Missing, True)
        End Try
        For j = myBar.Controls.Count To m_SheetButtonPos Step -1
            myBar.Controls(j).Delete()
        Next
        ResetSollemexBar = myBar
    End Function
    ''' <summary>
    ''' Finds the first control from the end, down to m_SheetButtonPos, whose caption is either
    ''' connect text, and replaces it with the text for the current link state. Any failure,
    ''' including a missing bar, is ignored.
    ''' </summary>
    Public Sub RefreshConnectButton()
        Dim j As Integer
        Dim myBar As CommandBar = Nothing
        Dim sName As String = ""
        Dim sTip As String = ""

        GetConnectNameTip(sName, sTip)

        Try
            myBar = KitsApplication.CommandBars.Item(TOOLBAR_NAME)
            For j = myBar.Controls.Count To m_SheetButtonPos Step -1
                If myBar.Controls(j).Caption = KITSMsg.GetString("ConnectMenuItem2.Text") _
                Or myBar.Controls(j).Caption = KITSMsg.GetString("ConnectMenuItem1.Text") Then

                    myBar.Controls(j).Caption = sName
                    Exit For

                End If
            Next
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' The action numbers given here are the ButtonIndex values that the popup branch of
    ''' cbItem_Click handles, so changing one means changing both places. The "&amp;" prefix makes
    ''' the first caption letter the menu accelerator.
    ''' </summary>
    Private Sub AddSollemexMenu(ByVal iSheet As Integer)

        Dim myBar As CommandBar = Nothing
        Dim popupMenu As CommandBarPopup = Nothing
        Dim sErrMsg As String = ". "

        Try
            myBar = KitsApplication.CommandBars.Item(TOOLBAR_NAME)
        Catch ex As Exception
            GerrorMessenger(ModNum, 1, ex.Message)
            sErrMsg &= "Error 1: " & ex.Message & ". "
        End Try

        Try
            popupMenu = CType(myBar.Controls.Add(MsoControlType.msoControlPopup, , , , True), CommandBarPopup)
            popupMenu.Caption = "&" & m_MainMenuName
            popupMenu.TooltipText = KITSMsg.GetString("SollemexMenuItem20.Text") & m_CompanyName & KITSMsg.GetString("SollemexMenuItem21.Text")

            AddItemToMenu(popupMenu, KITSMsg.GetString("SollemexMenuItem1.Text"), 1, 0, iSheet)
            AddItemToMenu(popupMenu, KITSMsg.GetString("SollemexMenuItem2.Text"), 2, 0, iSheet)
            AddItemToMenu(popupMenu, KITSMsg.GetString("SollemexMenuItem3.Text"), 3, 0, iSheet)
            AddItemToMenu(popupMenu, KITSMsg.GetString("SollemexMenuItem4.Text"), 4, 0, iSheet)
            AddItemToMenu(popupMenu, KITSMsg.GetString("SollemexMenuItem6.Text"), 5, 0, iSheet)
            AddItemToMenu(popupMenu, KITSMsg.GetString("SollemexMenuItem14.Text"), 6, 8, iSheet)

            AddItemToMenu(popupMenu, KITSMsg.GetString("SollemexMenuItem7.Text"), 7, 526, iSheet, True)

            AddItemToMenu(popupMenu, KITSMsg.GetString("SollemexMenuItem10.Text"), 11, 42, iSheet, True)

            AddItemToMenu(popupMenu, KITSMsg.GetString("SollemexMenuItem12.Text") & " " & m_ProgName, 13, 0, iSheet, True)
            AddItemToMenu(popupMenu, m_CompanyName & " " & KITSMsg.GetString("SollemexMenuItem13.Text"), 14, 0, iSheet)

        Catch ex As Exception
            GerrorMessenger(ModNum, 2, ex.Message)
            sErrMsg &= "Error 2: " & ex.Message & ". "
        End Try
        ' Lets Office process pending messages so the new menu is drawn before control returns.
        System.Windows.Forms.Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Adds a captioned button to a popup and registers it as TbParentType.CommandBarPopup so its
    ''' clicks take the popup branch. bGroup draws a separator above the item, and a face ID of 0 or
    ''' less leaves it without an icon.
    ''' </summary>
    Public Sub AddItemToMenu(ByVal objMenu As CommandBarPopup, ByVal strName As String, ByVal iAction As Integer, ByVal intFaceID As Integer, ByVal iSheet As Integer, Optional ByVal bGroup As Boolean = False)
        If objMenu Is Nothing Then Exit Sub

        Try
            Dim oBtn As CommandBarButton = CType(objMenu.Controls.Add(MsoControlType.msoControlButton), CommandBarButton)
            oBtn.Caption = strName
            oBtn.Style = MsoButtonStyle.msoButtonIconAndCaption
            oBtn.BeginGroup = bGroup
            If intFaceID > 0 Then oBtn.FaceId = intFaceID
            m_ToolbarButtons.Add(New KitsCbButton(iSheet, iAction, TbParentType.CommandBarPopup, oBtn))
        Catch ex As Exception
            GerrorMessenger(ModNum, 3, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Same as AddItemToMenu, but the control goes directly on the bar, always begins a group, gets
    ''' a tooltip and is registered as TbParentType.CommandBar.
    ''' </summary>
    Public Sub AddButtonToBar(ByVal objBar As CommandBar, ByVal strName As String, ByVal iAction As Integer, ByVal strTip As String, ByVal intFaceID As Integer, ByVal iSheet As Integer)
        If objBar Is Nothing Then Exit Sub

        Try

            Dim oBtn As CommandBarButton = CType(objBar.Controls.Add(MsoControlType.msoControlButton), CommandBarButton)

            oBtn.Caption = strName
            oBtn.Style = MsoButtonStyle.msoButtonIconAndCaption
            oBtn.TooltipText = strTip
            oBtn.BeginGroup = True
            If intFaceID > 0 Then oBtn.FaceId = intFaceID
            m_ToolbarButtons.Add(New KitsCbButton(iSheet, iAction, TbParentType.CommandBar, oBtn))

        Catch ex As Exception
            GerrorMessenger(ModNum, 4, ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Returns Nothing if the bar is missing or the add fails. The popup itself is not registered
    ''' in m_ToolbarButtons; only items added to it through AddItemToMenu are.
    ''' </summary>
    Public Function AddMenuToBar(ByVal objBar As CommandBar, ByVal strName As String, ByVal strTip As String) As CommandBarPopup
        Dim PopupCtrl As CommandBarPopup = Nothing

        If objBar Is Nothing Then Exit Function
        Try
            Dim oPopup As CommandBarPopup = CType(objBar.Controls.Add(MsoControlType.msoControlPopup, , , , True), CommandBarPopup)
            oPopup.Caption = strName
            oPopup.TooltipText = strTip
            oPopup.BeginGroup = True
            PopupCtrl = oPopup

        Catch ex As Exception
            GerrorMessenger(ModNum, 5, ex.Message)
        End Try
        AddMenuToBar = PopupCtrl

    End Function

    ''' <summary>
    ''' Deletes the Office control before dropping the wrapper, so if Delete throws, the wrapper
    ''' stays registered and the error is reported with code 7.
    ''' </summary>
    Public Sub RemoveButtonFromBar(ByVal iAction As Integer, ByVal iSheet As Integer)

        Try
            Dim foundButton As KitsCbButton = m_ToolbarButtons.Item(iSheet, iAction, TbParentType.CommandBar)
            If foundButton Is Nothing Then Exit Sub
            If foundButton.Item Is Nothing Then Exit Sub
            With foundButton
                .Item.Delete()
            End With

            m_ToolbarButtons.Remove(foundButton)
        Catch ex As Exception
            GerrorMessenger(ModNum, 7, ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Popup counterpart of RemoveButtonFromBar, using the CommandBarPopup key and error code 8.
    ''' </summary>
    Public Sub RemoveMenuItemFromBar(ByVal iAction As Integer, ByVal iSheet As Integer)

        Try
            Dim foundButton As KitsCbButton = m_ToolbarButtons.Item(iSheet, iAction, TbParentType.CommandBarPopup)
            If foundButton Is Nothing Then Exit Sub
            If foundButton.Item Is Nothing Then Exit Sub
            With foundButton
                .Item.Delete()
            End With
            m_ToolbarButtons.Remove(foundButton)

        Catch ex As Exception
            GerrorMessenger(ModNum, 8, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Skips the work when no controls are registered. If deleting the bar throws, the registry is
    ''' not cleared.
    ''' </summary>
    Public Sub RemoveSollemexBars()

        If m_ToolbarButtons.Count = 0 Then Exit Sub
        Try

            KitsApplication.CommandBars.Item(TOOLBAR_NAME).Delete()
            m_ToolbarButtons.Clear()
        Catch ex As Exception
            GerrorMessenger(ModNum, 9, ex.Message)

        End Try
        Exit Sub

    End Sub

    ''' <summary>
    ''' Finds a top-level menu of Excel's built-in worksheet menu bar by caption and runs one of its
    ''' items. A missing item is silently ignored, while a missing menu is reported with code 10.
    ''' </summary>
    Public Sub ExecuteBulitInCommand(ByVal strMenuName As String, ByVal strItemName As String)
        Try
            Dim RootMenu As CommandBarPopup = CType(KitsApplication.CommandBars.Item("Worksheet Menu Bar").Controls(strMenuName), CommandBarPopup)
            Try
                RootMenu.Controls(strItemName).Execute()
            Catch ex As Exception
            End Try
        Catch ex As Exception
            GerrorMessenger(ModNum, 10, ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Clears the added buttons first, then deletes control 1, the popup menu added first by
    ''' AddSollemexBars.
    ''' </summary>
    Public Sub RemoveSollemexbar()
        ' ClearSollemexbar returns early when nothing is registered, but control 1 is still
        ' deleted here.
        ClearSollemexbar()
        Try
            Dim excel As CommandBar = KitsApplication.CommandBars.Item(TOOLBAR_NAME)
            If excel IsNot Nothing Then
                excel.Controls(1).Delete()
            End If
        Catch ex As Exception
            GerrorMessenger(ModNum, 11, ex.Message)
        End Try

    End Sub
    Public Sub ClearSollemexbar()

        Dim i As Integer
        Dim bar As CommandBar
        Dim sMsg As String = ""

        If m_ToolbarButtons.Count = 0 Then Exit Sub

        ' Walks downward so RemoveAt does not shift entries not yet visited, and stops at index
        ' 12, so the first 12 wrappers stay registered. With 20 entries, indexes 19 to 12 are
        ' removed and 12 remain; with 12 or fewer, nothing is removed. Wrappers without a button
        ' are skipped and stay in the list.
        For i = m_ToolbarButtons.Count - 1 To 12 Step -1
            Try
                Dim foundButton As KitsCbButton = m_ToolbarButtons.Item(i)
                If foundButton Is Nothing Then Continue For
                If foundButton.Item Is Nothing Then Continue For
                With foundButton
                    .Item.Delete()
                    m_ToolbarButtons.RemoveAt(i)
                End With

            Catch ex As Exception
                GerrorMessenger(ModNum, 12, ex.Message)
                sMsg &= "Error 68-12(" & i & ": " & ex.Message & "), "
            End Try
        Next

        ' Remove all of our buttons from Toolbar menu.
        Try
            bar = KitsApplication.CommandBars.Item(TOOLBAR_NAME)
            If bar Is Nothing Then Exit Sub

            ' Deletes every bar control except position 1, whether or not it has a wrapper, and
            ' reports each failed deletion with code 13 without stopping.
            For i = bar.Controls.Count To 2 Step -1
                Try
                    bar.Controls(i).Delete()
                Catch ex As Exception
                    GerrorMessenger(ModNum, 13, ex.Message)
                End Try
            Next
        Catch Ex As Exception
            sMsg &= "Error 68-13(" & Ex.Message & ")"
        End Try

    End Sub
    ''' <summary>
    ''' The name is the disconnect or connect text depending on LinkState, and the tip is always the
    ''' same. RefreshConnectButton looks for exactly these two strings.
    ''' </summary>
    Public Sub GetConnectNameTip(ByRef sName As String, ByRef sTip As String)

        If m_tester.netMeter.LinkState Then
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

    ''' <summary>
    ''' Action 10 on the bar is the DataLogging connect button. If no wrapper matches, the lookup
    ''' returns Nothing and the resulting exception is swallowed, so the call does nothing.
    ''' </summary>
    Public Sub EnableLoggingConnect(ByVal iSheet As Integer, ByVal bEnable As Boolean)
        Try
            m_ToolbarButtons.Item(iSheet, 10, TbParentType.CommandBar).Item.Enabled = bEnable
        Catch ex As Exception

        End Try
    End Sub



End Class
End Namespace
