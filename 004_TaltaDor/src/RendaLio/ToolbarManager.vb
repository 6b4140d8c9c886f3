' Builds and tears down a custom command-bar toolbar in the host application, and saves and
' restores which of the host's command bars and formula bar are visible. SaveCurrentToolbars
' writes a text file that RestoreToolbars reads back in the same order, and HideAllToolbars hides
' every bar except the worksheet menu bar and this one. GetOemCaption must run first because it
' sets TOOLBAR_NAME and the names used in captions. AddSollemexBars then creates the bar, its
' popup menu and switch buttons. Each button is stored in a WithEvents field chosen by an action
' number, and that field's Click handler routes the press by section name and caption.
Option Strict Off
Option Explicit On

Namespace RendaLio
Public Class ToolbarManager

	Private Class TBData
		Dim Name As String
		Dim Visible As Boolean
	End Class

	Dim TBArray() As TBData
	Dim TBCount As Integer
	''' <summary>
	''' HideAllToolbars applies this value to the formula bar after it hides the toolbars.
	''' </summary>
	Dim m_FormularBarVisible As Boolean
	''' <summary>
	''' Set by AddSollemexBars. m_DisplayMenu also tells RemoveSollemexBars whether the popup menu
	''' has to be removed first.
	''' </summary>
	Dim m_SwitchButtons As Boolean
	''' <summary>
	''' A 1-based index of the first control that ResetSollemexBar deletes. Controls before it, the
	''' menu popup and the switch buttons, are kept. On a new bar with menu and switch buttons it is
	''' 1 + 1 + 5 = 7.
	''' </summary>
	Dim m_SheetButtonPos As Integer
	Dim m_DisplayMenu As Boolean
	Dim locRM As ResourceManager

    ''' <summary>
    ''' Each field holds one button so that the matching Click handler below fires. Assigning
    ''' another button to a field stops the handler firing for the button it held before.
    ''' </summary>
    Dim WithEvents cbLossTesting As Microsoft.Office.Core.CommandBarButton
    Dim WithEvents cbMeterReading As Microsoft.Office.Core.CommandBarButton
    Dim WithEvents cbDataLogging As Microsoft.Office.Core.CommandBarButton
    Dim WithEvents cbLabelPrinting As Microsoft.Office.Core.CommandBarButton
    Dim WithEvents cbSetupKits As Microsoft.Office.Core.CommandBarButton
    Dim WithEvents cbSaveTemplate As Microsoft.Office.Core.CommandBarButton
    Dim WithEvents cbOpenTemplate As Microsoft.Office.Core.CommandBarButton
    Dim WithEvents cbWordManual As Microsoft.Office.Core.CommandBarButton
    Dim WithEvents cbHtmlManual As Microsoft.Office.Core.CommandBarButton
    Dim WithEvents cbAboutKits As Microsoft.Office.Core.CommandBarButton
    Dim WithEvents cbGotoWeb As Microsoft.Office.Core.CommandBarButton
    Dim WithEvents cbDumpConnect As Microsoft.Office.Core.CommandBarButton
    Dim WithEvents cbDumpFill As Microsoft.Office.Core.CommandBarButton
    Dim WithEvents cbDumpClear As Microsoft.Office.Core.CommandBarButton
    Dim WithEvents cbLabelOptions As Microsoft.Office.Core.CommandBarButton
    Dim WithEvents cbLabelFill As Microsoft.Office.Core.CommandBarButton
    Dim WithEvents cbLabelPrint As Microsoft.Office.Core.CommandBarButton
    Dim WithEvents cbLabelOnebyOne As Microsoft.Office.Core.CommandBarButton
    Dim WithEvents cbLabelClear As Microsoft.Office.Core.CommandBarButton
    Dim WithEvents cbLoggingConnect As Microsoft.Office.Core.CommandBarButton
    Dim WithEvents cbLoggingLoad As Microsoft.Office.Core.CommandBarButton
    Dim WithEvents cbLoggingPrintDataSummary As Microsoft.Office.Core.CommandBarButton
    Dim WithEvents cbLossTestingClearAll As Microsoft.Office.Core.CommandBarButton
    Dim WithEvents cbLoggingPrintGraphSummary As Microsoft.Office.Core.CommandBarButton
    Dim WithEvents cbLoggingPrintGraph As Microsoft.Office.Core.CommandBarButton
    Dim WithEvents cbLossTestingConnect As Microsoft.Office.Core.CommandBarButton
    Dim WithEvents cbLocationSetup As Microsoft.Office.Core.CommandBarButton
    Dim WithEvents cbTestSetup As Microsoft.Office.Core.CommandBarButton
    Dim WithEvents cbPassFailSetup As Microsoft.Office.Core.CommandBarButton
    Dim WithEvents cbDownload As Microsoft.Office.Core.CommandBarButton
    Dim WithEvents cbSetReference As Microsoft.Office.Core.CommandBarButton
    Dim WithEvents cbLossTestingMergeReportExcel As Microsoft.Office.Core.CommandBarButton
    Dim WithEvents cbLossTestingMergeReportLog As Microsoft.Office.Core.CommandBarButton
    Dim WithEvents cbLossTestingClearProjInfo As Microsoft.Office.Core.CommandBarButton
    Dim WithEvents cbLossTestingClearData As Microsoft.Office.Core.CommandBarButton
    Dim WithEvents cbLossTestingClearDataAB As Microsoft.Office.Core.CommandBarButton
    Dim WithEvents cbLossTestingClearDataBA As Microsoft.Office.Core.CommandBarButton
    Dim WithEvents cbLossTestingPrintReport As Microsoft.Office.Core.CommandBarButton
    Dim WithEvents cbLossTestingPrintLabels As Microsoft.Office.Core.CommandBarButton


	''' <summary>
	''' Writes the file that RestoreToolbars reads: a warning line, then the formula-bar flag, then
	''' one line per visible command bar. Any error is reported through GerrorMessenger(12, 1).
	''' </summary>
	Public Sub SaveCurrentToolbars()
		On Error GoTo ErrorHandle

		Dim FirstTime As Long

		Dim MyBar As Microsoft.Office.Core.CommandBar

		If FirstTime > 0 Then Exit Sub
		If FirstTime < 0 Then FirstTime = 0

		Dim FileNum As Integer
		FileNum = FreeFile
		' Output mode replaces any earlier file, so only the latest snapshot is kept.
		FileOpen(FileNum, ThisWorkbook.m_AppDirectory & "\Programs\TBstack.txt", OpenMode.Output)
		PrintLine(FileNum, "This is a vital file used by " & m_ProgName & ". Do not touch")
		' CLng turns True into -1 and False into 0. RestoreToolbars treats any nonzero value as
		' shown.
		PrintLine(FileNum, CLng(Application.DisplayFormulaBar))

		' Only visible bars are listed, so a restore can only turn bars on. A bar that was hidden
		' at save time and shown since then stays visible.
		For	Each MyBar In Application.CommandBars
			If MyBar.Visible Then
				PrintLine(FileNum, MyBar.Name) 'Save all the toolbars it is true
			End If
		Next

		FileClose(FileNum)
		FirstTime = FirstTime + 1
		Exit Sub
		
ErrorHandle: 
		GerrorMessenger(12, 1)
		Exit Sub
	End Sub

	Public Sub RestoreToolbars()
		Dim A As String

		' The formula bar is turned on before the file is read, so it stays on if the file cannot
		' be opened.
		On Error Resume Next
		If Val(A) Then
			Application.DisplayFormulaBar = True
		Else
			Application.DisplayFormulaBar = True
		End If
		On Error GoTo ErrorHandle

#If Not MULTIPLATFORM Then
		Dim MyBar As Microsoft.Office.Core.CommandBar
        Dim FileNum As Integer

		FileNum = FreeFile
		FileOpen(FileNum, ThisWorkbook.m_AppDirectory & "\Programs\TBstack.txt", OpenMode.Input)
		' These two reads skip the warning line and take the formula-bar flag.
		Input(FileNum, A)
		Input(FileNum, A)
		On Error Resume Next
		' Val("-1") is -1, which is nonzero, so the bar is shown. Val("0") gives False.
		Application.DisplayFormulaBar = (Val(A) <> 0)
		On Error GoTo ErrorHandle

		' Every remaining line names a bar. If a name no longer exists, Item raises and control
		' jumps to ErrorHandle, which closes the file, so the bars listed after it are not
		' restored.
		While Not EOF(FileNum)
			Input(FileNum, A)
			MyBar = Application.CommandBars.Item(A)
			MyBar.Visible = True
		End While

		FileClose(FileNum)
#End If
		' Lets the host repaint the changed bars before returning.
		General.Application.DoEvents()
		Exit Sub

ErrorHandle:
		' close the file and leave
#If Not MULTIPLATFORM Then
		FileClose(FileNum)
#End If
	End Sub

	''' <summary>
	''' Leaves visible only the built-in worksheet menu bar and the bar named TOOLBAR_NAME. StrComp
	''' with 0 is a binary, case-sensitive comparison, so the names must match exactly.
	''' </summary>
	Public Sub HideAllToolbars()
		' Some built-in bars cannot be hidden. Their errors are skipped so the loop reaches every
		' bar.
		On Error Resume Next
		Dim MyBar As Microsoft.Office.Core.CommandBar

		For	Each MyBar In Application.CommandBars
			If StrComp(MyBar.Name, "Worksheet Menu Bar", 0) = 0 Then
				MyBar.Visible = True
			ElseIf StrComp(MyBar.Name, TOOLBAR_NAME, 0) = 0 Then
				MyBar.Visible = True
			Else
				MyBar.Visible = False
			End If
			General.Application.DoEvents()
		Next MyBar
		Application.DisplayFormulaBar = m_FormularBarVisible
	End Sub

	''' <summary>
	''' If no bar has this name, the lookup fails and MyBar stays Nothing. The failing Visible
	''' assignment is then skipped, so the call does nothing.
	''' </summary>
	Public Sub ShowToolbar(ByVal tbName As String)
		On Error Resume Next
		Dim MyBar As Microsoft.Office.Core.CommandBar

		MyBar = Application.CommandBars.Item(tbName)
		MyBar.Visible = True
		General.Application.DoEvents()

	End Sub

	''' <summary>
	''' Gets or creates the custom bar. The popup menu is added only when the bar is new, while
	''' switch buttons are added on every call that asks for them.
	''' </summary>
	Public Sub AddSollemexBars(ByVal bSwitchButtons As Boolean, ByVal bMenu As Boolean)
		Dim kBar As Microsoft.Office.Core.CommandBar
		On Error Resume Next
		' The indexer raises when the bar is missing. The error is ignored and kBar stays Nothing,
		' which selects the creation branch.
		kBar = Application.CommandBars(TOOLBAR_NAME)
		On Error GoTo 0

		If kBar Is Nothing Then
			' The fourth argument marks the bar as temporary, so the host discards it when it
			' closes.
			kBar = Application.CommandBars.Add(TOOLBAR_NAME, Microsoft.Office.Core.MsoBarPosition.msoBarTop, , True)
			m_SheetButtonPos = 1
			' On an already existing bar, bMenu is ignored and m_DisplayMenu keeps its earlier
			' value.
			If bMenu Then
				m_DisplayMenu = True
				AddSollemexMenu()
				m_SheetButtonPos = m_SheetButtonPos + 1
			End If
		End If

		If bSwitchButtons Then
			AddSwitchButtons(kBar)
			m_SwitchButtons = True
			' The 5 must equal the number of AddButtonToBar calls in AddSwitchButtons, or
			' ResetSollemexBar deletes the wrong controls.
			m_SheetButtonPos = m_SheetButtonPos + 5
		End If

		kBar.Visible = True
		Return
	End Sub

	''' <summary>
	''' Returns the custom bar stripped back to its fixed controls, so callers can add buttons for
	''' the current mode. The bar is created if it is missing.
	''' </summary>
	Public Function ResetSollemexBar() As Microsoft.Office.Core.CommandBar
		On Error Resume Next
		Dim kBar As Microsoft.Office.Core.CommandBar
		Dim bMenu As Boolean
		Dim bSwitchButtons As Boolean
		Dim cControl As Integer

		kBar = Application.CommandBars(TOOLBAR_NAME)
		If Err.Number Then
			Err.Clear()
			kBar = Application.CommandBars.Add(TOOLBAR_NAME, Microsoft.Office.Core.MsoBarPosition.msoBarTop, , True)
		End If
		bMenu = m_DisplayMenu

		bSwitchButtons = m_SwitchButtons
		On Error GoTo ErrorHandle

		' Deletes from the end backwards so the remaining controls keep their indexes. With 10
		' controls and m_SheetButtonPos 7 it deletes 10, 9, 8 and 7. If Count is below
		' m_SheetButtonPos, nothing is deleted.
		For cControl = kBar.Controls.Count To m_SheetButtonPos Step -1
			kBar.Controls(cControl).Delete()
		Next cControl

		Return kBar

' A failed deletion returns Nothing instead of the bar, so callers must test the result before
' adding buttons.
ErrorHandle:
		Return Nothing
	End Function

	''' <summary>
	''' Appends a temporary popup to the custom bar and fills it with eleven items. Action numbers 1
	''' to 11 bind the items to the first eleven WithEvents fields, in order.
	''' </summary>
	Private Sub AddSollemexMenu()
		Dim kBar As Microsoft.Office.Core.CommandBar
		Dim kMenu As Microsoft.Office.Core.CommandBarPopup

		' No error handler is active here, so a missing bar raises to the caller. AddSollemexBars
		' calls this only after the bar exists.
		kBar = Application.CommandBars(TOOLBAR_NAME)
		On Error Resume Next
		kMenu = kBar.Controls.Item(TOOLBAR_NAME)
		On Error GoTo 0

		kMenu = kBar.Controls.Add(Microsoft.Office.Core.MsoControlType.msoControlPopup, , , , True)

		' The leading "&" makes the first letter of the caption the menu's access key.
		kMenu.Caption = "&" & m_MainMenuName
		kMenu.TooltipText = locRM.GetString("SollemexMenuItem1") & m_CompanyName & locRM.GetString("SollemexMenuItem2")

		AddItemToMenu(kMenu, locRM.GetString("SollemexMenuItem3"), 1, 0)
		AddItemToMenu(kMenu, locRM.GetString("SollemexMenuItem4"), 2, 0)
		AddItemToMenu(kMenu, locRM.GetString("SollemexMenuItem5"), 3, 0)
		AddItemToMenu(kMenu, locRM.GetString("SollemexMenuItem6"), 4, 0)
		' A True final argument starts a new group, which puts a separator above the item. A
		' positive face id sets the item's icon.
		AddItemToMenu(kMenu, locRM.GetString("SollemexMenuItem7"), 5, 16, True)
		AddItemToMenu(kMenu, locRM.GetString("SollemexMenuItem8"), 6, 3, True)
		AddItemToMenu(kMenu, locRM.GetString("SollemexMenuItem9"), 7, 23)
		AddItemToMenu(kMenu, locRM.GetString("SollemexMenuItem10"), 8, 42, True)
		AddItemToMenu(kMenu, locRM.GetString("SollemexMenuItem11"), 9, 610)
		AddItemToMenu(kMenu, locRM.GetString("SollemexMenuItem12") & m_ProgName, 10, 0, True)
		AddItemToMenu(kMenu, m_CompanyName & locRM.GetString("SollemexMenuItem13"), 11, 0)

	End Sub

	''' <summary>
	''' Adds a captioned button to a popup, then binds it to a WithEvents field chosen by iAction.
	''' Numbers outside the Select, such as 20 to 29 or above 36, leave the item with no Click
	''' handler. Errors are ignored, so a failed Add leaves nothing bound.
	''' </summary>
	Public Sub AddItemToMenu(ByVal objMenu As Microsoft.Office.Core.CommandBarPopup, ByVal strName As String, ByVal iAction As Integer, ByVal intFaceID As Integer, Optional ByVal bGroup As Boolean = False)
		On Error Resume Next
		Dim objItem As Microsoft.Office.Core.CommandBarControl
		Dim objButton As Microsoft.Office.Core.CommandBarButton

		objItem = objMenu.Controls.Add(Microsoft.Office.Core.MsoControlType.msoControlButton)

		objItem.Caption = strName
		objItem.Style = Microsoft.Office.Core.MsoButtonStyle.msoButtonIconAndCaption
		objItem.BeginGroup = bGroup
		If intFaceID > 0 Then
			objItem.FaceId = intFaceID
		End If

		Select Case iAction
			Case 1
				cbLossTesting = objItem
			Case 2
				cbMeterReading = objItem
			Case 3
				cbDataLogging = objItem
			Case 4
				cbLabelPrinting = objItem
			Case 5
				cbSetupKits = objItem
			Case 6
				cbSaveTemplate = objItem
			Case 7
				cbOpenTemplate = objItem
			Case 8
				cbWordManual = objItem
			' Action 9 here and action 1 in AddButtonToBar share cbHtmlManual. Whichever is
			' assigned last is the button whose clicks are handled.
			Case 9
				cbHtmlManual = objItem
			Case 10
				cbAboutKits = objItem
			Case 11
				cbGotoWeb = objItem
			Case 12
				cbLoggingPrintDataSummary = objItem
			Case 13
				cbLoggingPrintGraphSummary = objItem
			Case 14
				cbLoggingPrintGraph = objItem
			Case 15
				cbLocationSetup = objItem
			Case 16
				cbTestSetup = objItem
			Case 17
				cbPassFailSetup = objItem
			Case 18
				cbDownload = objItem
			Case 19
				cbSetReference = objItem
			Case 30
				cbLossTestingClearAll = objItem
			Case 31
				cbLossTestingClearProjInfo = objItem
			Case 32
				cbLossTestingClearData = objItem
			Case 33
				cbLossTestingClearDataAB = objItem
			Case 34
				cbLossTestingClearDataBA = objItem
			Case 35
				cbLossTestingPrintReport = objItem
			Case 36
				cbLossTestingPrintLabels = objItem
		End Select
	End Sub

	''' <summary>
	''' Looks up a control named TOOLBAR_NAME on the active menu bar and deletes it if present. A
	''' failed lookup is ignored and leaves kMenu Nothing.
	''' </summary>
	Private Sub RemoveSollemexMenu()
		Dim kBar As Microsoft.Office.Core.CommandBar
		Dim kMenu As Microsoft.Office.Core.CommandBarPopup

		kBar = Application.CommandBars.ActiveMenuBar

		On Error Resume Next
		kMenu = kBar.Controls(TOOLBAR_NAME)
		If Not kMenu Is Nothing Then
			kMenu.Delete()
		End If
		General.Application.DoEvents()

	End Sub

	''' <summary>
	''' Adds the five switch buttons, with captions and tooltips taken from resources. The first
	''' caption is m_ProgName.
	''' </summary>
	Private Sub AddSwitchButtons(ByVal myBar As Microsoft.Office.Core.CommandBar)
		On Error Resume Next
		If myBar Is Nothing Then Exit Sub

		AddButtonToBar(myBar, m_ProgName, "OnSwitchToKITS", locRM.GetString("SwitchButtons1"), 0)
		AddButtonToBar(myBar, locRM.GetString("SwitchButtons2"), "OnSwitchToLossTesting", locRM.GetString("SwitchButtons3"), 0)
		AddButtonToBar(myBar, locRM.GetString("SwitchButtons4"), "OnSwitchToMeterReading", locRM.GetString("SwitchButtons5"), 0)
		AddButtonToBar(myBar, locRM.GetString("SwitchButtons6"), "OnSwitchToDataLogging", locRM.GetString("SwitchButtons7"), 0)
		AddButtonToBar(myBar, locRM.GetString("SwitchButtons8"), "OnSwitchToLabelPrinting", locRM.GetString("SwitchButtons9"), 0)
	End Sub

	''' <summary>
	''' Adds a button that begins a new group and binds it to a WithEvents field by iAction, from 1
	''' to 12. Any other number leaves the button unbound. A Nothing bar makes the call do nothing.
	''' </summary>
	Public Sub AddButtonToBar(ByVal objBar As Microsoft.Office.Core.CommandBar, ByVal strName As String, ByVal iAction As Integer, ByVal strTip As String, ByVal intFaceID As Integer)
		On Error Resume Next

		Dim objButton As Microsoft.Office.Core.CommandBarButton

		If objBar Is Nothing Then Exit Sub
		objButton = objBar.Controls.Add(Microsoft.Office.Core.MsoControlType.msoControlButton)

		objButton.Style = Microsoft.Office.Core.MsoButtonStyle.msoButtonIconAndCaption
		objButton.Caption = strName
		objButton.TooltipText = strTip
		objButton.BeginGroup = True
		If intFaceID > 0 Then
			objButton.FaceId = intFaceID
		End If

		Select Case iAction
			Case 1
				cbHtmlManual = objButton
			Case 2
				cbDumpConnect = objButton
			Case 3
				cbDumpFill = objButton
			Case 4
				cbDumpClear = objButton
			Case 5
				cbLabelOptions = objButton
			Case 6
				cbLabelFill = objButton
			Case 7
				cbLabelPrint = objButton
			Case 8
				cbLabelOnebyOne = objButton
			Case 9
				cbLabelClear = objButton
			Case 10
				cbLoggingConnect = objButton
			Case 11
				cbLoggingLoad = objButton
			Case 12
				cbLossTestingConnect = objButton
		End Select
	End Sub

	''' <summary>
	''' Appends a temporary popup that begins a group and returns it, so callers can fill it with
	''' AddItemToMenu. It returns Nothing when objBar is Nothing.
	''' </summary>
	Public Function AddMenuToBar(ByVal objBar As Microsoft.Office.Core.CommandBar, ByVal strName As String, ByVal strTip As String) As Microsoft.Office.Core.CommandBarPopup
		On Error Resume Next
		Dim objMenu As Microsoft.Office.Core.CommandBarPopup
		Dim objControl As Microsoft.Office.Core.CommandBarControl

		If objBar Is Nothing Then Exit Function

		objControl = objBar.Controls.Add(Microsoft.Office.Core.MsoControlType.msoControlPopup, , , , True)
		objControl.Caption = strName
		objControl.TooltipText = strTip
		objControl.BeginGroup = True
		Return objControl

	End Function

	''' <summary>
	''' Removes the menu only if AddSollemexBars added it, then deletes the bar by name. Errors are
	''' ignored, so calling this when the bar is already gone has no effect.
	''' </summary>
	Public Sub RemoveSollemexBars()
		On Error Resume Next
		If m_DisplayMenu = True Then
			RemoveSollemexMenu()
		End If
		Application.CommandBars.Item(TOOLBAR_NAME).Delete()
		General.Application.DoEvents()

	End Sub

	''' <summary>
	''' Reads seven lines from Custom\Caption.txt in a fixed order: company, main menu name, web
	''' address, splash file, logo file, product name and help file. Each value is trimmed. The open
	''' comes before On Error Resume Next, so a missing file raises to the caller.
	''' </summary>
	Public Function GetOemCaption(ByVal strDir As String)
		Dim FileNum As Integer
		Dim sCaptionFile As String
		Dim sString As String

		FileNum = FreeFile
		FileOpen(FileNum, strDir & "\Custom\Caption.txt", OpenMode.Input, OpenAccess.Read, -1)
		' Reads past the end of the file raise errors that are skipped, so sString keeps its last
		' value. With only five lines, m_ProgName and m_HelpFile both get the logo file value.
		On Error Resume Next
		Input(FileNum, sString)
		m_CompanyName = Trim(sString)
		Input(FileNum, sString)
		m_MainMenuName = Trim(sString)
		Input(FileNum, sString)
		m_WebUrl = Trim(sString)
		Input(FileNum, sString)
		m_SplashFile = Trim(sString)
		Input(FileNum, sString)
		m_LogoFile = Trim(sString)

		' Product line name
		Input(FileNum, sString)
		m_ProgName = Trim(sString)

		Input(FileNum, sString)
		m_HelpFile = Trim(sString)
		FileClose(FileNum)
		' The toolbar is created and looked up under this name. It must be set before
		' AddSollemexBars, and changing it later hides the existing bar from every lookup here.
		TOOLBAR_NAME = m_CompanyName
	End Function	'GetOemCaption

	''' <summary>
	''' Finds a popup on the worksheet menu bar by caption and runs one of its items. If the menu or
	''' the item is missing, the only response is a Debug.Assert, which shows only in debug builds.
	''' Otherwise nothing happens.
	''' </summary>
	Public Sub ExecuteBulitInCommand(ByVal strMenuName As String, ByVal strItemName As String)
		Try
			Dim PopupMenu As Microsoft.Office.Core.CommandBarPopup

			PopupMenu = Application.CommandBars("Worksheet Menu Bar").Controls(strMenuName)

			Try
				PopupMenu.Controls(strItemName).Execute()
			Catch ex As Exception
				Debug.Assert(False, ex.Message)
			End Try
		Catch ex As Exception
			Debug.Assert(False, ex.Message)
		End Try
	End Sub

	''' <summary>
	''' The connect handler passes this caption to m_tester.OnConnectButton, so the caption carries
	''' the state the tester acts on. The button must already be bound through action 12.
	''' </summary>
	Public Sub UpdateLossTestingConnect(ByVal strCaption As String)
		cbLossTestingConnect.Caption = strCaption
	End Sub

	''' <summary>
	''' The caption set here is what cbLoggingConnect_Click dispatches to "DataLogging".
	''' </summary>
	Public Sub UpdateLoggingConnect(ByVal strCaption As String)
		cbLoggingConnect.Caption = strCaption
	End Sub

	Private Sub cbAboutKits_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles cbAboutKits.Click
		OnAboutKITS()
	End Sub


	Private Sub cbDataLogging_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles cbDataLogging.Click
		OnSwitchToDataLogging()
	End Sub


	Private Sub cbGotoWeb_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles cbGotoWeb.Click
		OnGotoWeb()
	End Sub


	Private Sub cbHtmlManual_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles cbHtmlManual.Click
		OnHtmlManual()
	End Sub


	Private Sub cbLabelPrinting_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles cbLabelPrinting.Click
		OnSwitchToLabelPrinting()
	End Sub


	Private Sub cbLossTesting_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles cbLossTesting.Click
		OnSwitchToLossTesting()
	End Sub


	Private Sub cbMeterReading_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles cbMeterReading.Click
		OnSwitchToMeterReading()
	End Sub


	Private Sub cbOpenTemplate_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles cbOpenTemplate.Click
		OnOpenTemplate()
	End Sub


	Private Sub cbSaveTemplate_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles cbSaveTemplate.Click
		OnSaveTemplate()
	End Sub


	Private Sub cbSetupKits_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles cbSetupKits.Click
		OnSetupKITS()
	End Sub


	Private Sub cbWordManual_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles cbWordManual.Click
		OnWordManual()
	End Sub


	''' <summary>
	''' Sends the clicked button's current caption, which UpdateLossTestingConnect or the tester may
	''' have changed.
	''' </summary>
	Private Sub cbDumpConnect_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles cbDumpConnect.Click
		m_tester.OnConnectButton(Ctrl.Caption)

	End Sub


	''' <summary>
	''' Both data dump buttons send the same section name, so Dispatch can tell them apart only by
	''' caption. Their captions must therefore differ.
	''' </summary>
	Private Sub cbDumpFill_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles cbDumpFill.Click
		ThisWorkbook.Dispatch("DataDump", Ctrl.Caption)

	End Sub


	Private Sub cbDumpClear_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles cbDumpClear.Click
		ThisWorkbook.Dispatch("DataDump", Ctrl.Caption)

	End Sub


	''' <summary>
	''' The label options and fill buttons call the workbook directly, without a caption.
	''' </summary>
	Private Sub cbLabelOptions_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles cbLabelOptions.Click
		ThisWorkbook.LabelSetupOptions()

	End Sub


	Private Sub cbLabelFill_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles cbLabelFill.Click
		ThisWorkbook.PrintAsLabels()

	End Sub


	''' <summary>
	''' The three label-printing buttons share the "LabelPrinting" section and differ only by
	''' caption.
	''' </summary>
	Private Sub cbLabelPrint_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles cbLabelPrint.Click
		ThisWorkbook.Dispatch("LabelPrinting", Ctrl.Caption)

	End Sub


	Private Sub cbLabelOnebyOne_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles cbLabelOnebyOne.Click
		ThisWorkbook.Dispatch("LabelPrinting", Ctrl.Caption)

	End Sub


	Private Sub cbLabelClear_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles cbLabelClear.Click
		ThisWorkbook.Dispatch("LabelPrinting", Ctrl.Caption)

	End Sub

	''' <summary>
	''' All the logging buttons route to "DataLogging" and are told apart by caption.
	''' </summary>
	Private Sub cbLoggingConnect_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles cbLoggingConnect.Click
		ThisWorkbook.Dispatch("DataLogging", Ctrl.Caption)

	End Sub

	Private Sub cbLoggingLoad_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles cbLoggingLoad.Click
		ThisWorkbook.Dispatch("DataLogging", Ctrl.Caption)

	End Sub


	Private Sub cbLoggingPrintDataSummary_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles cbLoggingPrintDataSummary.Click
		ThisWorkbook.Dispatch("DataLogging", Ctrl.Caption)

	End Sub


	Private Sub cbLoggingPrintGraph_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles cbLoggingPrintGraph.Click
		ThisWorkbook.Dispatch("DataLogging", Ctrl.Caption)

	End Sub


	Private Sub cbLoggingPrintGraphSummary_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles cbLoggingPrintGraphSummary.Click
		ThisWorkbook.Dispatch("DataLogging", Ctrl.Caption)
	End Sub


	''' <summary>
	''' Loss-testing clear, merge and setup buttons all route to "LossTesting" by caption.
	''' </summary>
	Private Sub cbLossTestingClearAll_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles cbLossTestingClearAll.Click
		ThisWorkbook.Dispatch("LossTesting", Ctrl.Caption)
	End Sub


	Private Sub cbLossTestingClearData_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles cbLossTestingClearData.Click
		ThisWorkbook.Dispatch("LossTesting", Ctrl.Caption)
	End Sub
	Private Sub cbLossTestingClearDataAB_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles cbLossTestingClearDataAB.Click
		ThisWorkbook.Dispatch("LossTesting", Ctrl.Caption)
	End Sub

	Private Sub cbLossTestingClearDataBA_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles cbLossTestingClearDataBA.Click
		ThisWorkbook.Dispatch("LossTesting", Ctrl.Caption)
	End Sub

	Private Sub cbLossTestingClearProjInfo_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles cbLossTestingClearProjInfo.Click
		ThisWorkbook.Dispatch("LossTesting", Ctrl.Caption)
	End Sub


	Private Sub cbLossTestingConnect_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles cbLossTestingConnect.Click
		m_tester.OnConnectButton(Ctrl.Caption)
	End Sub


	Private Sub cbLossTestingMergeReportExcel_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles cbLossTestingMergeReportExcel.Click
		ThisWorkbook.Dispatch("LossTesting", Ctrl.Caption)
	End Sub


	Private Sub cbLossTestingMergeReportLog_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles cbLossTestingMergeReportLog.Click
		ThisWorkbook.Dispatch("LossTesting", Ctrl.Caption)
	End Sub
	''' <summary>
	''' Shares PrintAsLabels with cbLabelFill_Click, so both buttons print labels the same way.
	''' </summary>
	Private Sub cbLossTestingPrintLabels_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles cbLossTestingPrintLabels.Click
		ThisWorkbook.PrintAsLabels()
	End Sub
	Private Sub cbLossTestingPrintReport_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles cbLossTestingPrintReport.Click
		ThisWorkbook.PrintAsReport()
	End Sub
	''' <summary>
	''' The setup, reference and download buttons also go through the "LossTesting" section.
	''' </summary>
	Private Sub cbLocationSetup_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles cbLocationSetup.Click
		ThisWorkbook.Dispatch("LossTesting", Ctrl.Caption)

	End Sub

	Private Sub cbTestSetup_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles cbTestSetup.Click
		ThisWorkbook.Dispatch("LossTesting", Ctrl.Caption)

	End Sub

	Private Sub cbPassFailSetup_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles cbPassFailSetup.Click
		ThisWorkbook.Dispatch("LossTesting", Ctrl.Caption)
	End Sub


	Private Sub cbSetReference_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles cbSetReference.Click
		ThisWorkbook.Dispatch("LossTesting", Ctrl.Caption)
	End Sub


	Private Sub cbDownload_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles cbDownload.Click
		ThisWorkbook.Dispatch("LossTesting", Ctrl.Caption)
	End Sub

	''' <summary>
	''' Creates the resource manager that supplies every resource caption and tooltip built above.
	''' </summary>
	Public Sub New()
		locRM = New ResourceManager
	End Sub
End Class
End Namespace
