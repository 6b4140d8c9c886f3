Option Strict Off
Option Explicit On
Imports System.Threading
Imports System.Windows.Forms
Imports System.Reflection
Imports Microsoft.Office.Interop
Imports System.Resources
Imports System.ComponentModel
Namespace TaltaDor
Module ThisWorkbook

    ''' <summary>
    ''' Passed as the first argument of the GerrorMessenger calls in this module and its nested
    ''' classes, except in ConnectError, whose parameter of the same name hides it.
    ''' </summary>
    Private Const ModNum As Integer = 67

    ''' <summary>
    ''' Set to True while sheets are being registered, created or deleted, and always reset in a
    ''' Finally block, so event code can ignore sheet changes that this module makes itself.
    ''' </summary>
    Public bSheetExclusive As Boolean = False
    ''' <summary>
    ''' True only while the read-only style template workbook (sStyleFile) is open so its sheets can
    ''' be copied; each opener clears it in its Finally block.
    ''' </summary>
    Public bOpenKitsTemplate As Boolean = False
    Public bDisconnectEvent As Boolean = False
    ''' <summary>
    ''' Reset to False just before each Activate call and checked just after it. Nothing runs in
    ''' between, so only code that the activation itself triggers can set it, and in that case
    ''' DoActivate is not called a second time.
    ''' </summary>
    Public bDoActivateIsDone As Boolean = False
    Public bStayInKits As Boolean = False
    ''' <summary>
    ''' Updated by ToggleHiddenName: True after "Hidden" has been renamed to "Unlink", False after
    ''' the reverse.
    ''' </summary>
    Public bKITSUnlinked As Boolean = False
    ''' <summary>
    ''' Starts as True and is cleared when the user clicks OK in PopUpReminder, which stops the
    ''' reminder for the rest of the session.
    ''' </summary>
    Public bReminerPopUp As Boolean = True
    ''' <summary>
    ''' Cleared on workbook deactivation so the meter serial number is checked again later.
    ''' </summary>
    Public bMeterSNChecked As Boolean = False
    Public sDiag As String = ""
    ' Kits Workbook

    Private m_newreport(6) As NewReport
    ''' <summary>
    ''' One New Report handler and one "slot taken" flag per report slot. Only indexes 0 to 5 are
    ''' used, and NextNewReportItem hands out the lowest free one.
    ''' </summary>
    Private bNewReport(6) As Boolean
    ''' <summary>
    ''' Slot of the active New Report sheet, or -1. It must be a valid slot whenever CurrentSheetId
    ''' is NewReport, because ReloadKitsMenu, Dispatch and UpdateSheetName index with it.
    ''' </summary>
    Private m_currentreport As Integer = -1
    ''' <summary>
    ''' XML map built from KitsXml40.xsd when a Live Data sheet is added. It is set to Nothing in
    ''' KITSFinalize.
    ''' </summary>
    Public LDxmlMap As Excel.XmlMap

    Public JobDetailInfo As General.JobDetailInfoData
    Public LDSheetRegions As General.LiveDataSheetRegionsData
    Public LTWLDisplay As General.LTWLDisplayData

    ''' <summary>
    ''' Created fresh by KITSWorkBookInitiate and set to Nothing in KITSFinalize. Every sheet lookup
    ''' in this module goes through it.
    ''' </summary>
    Public m_sheets As KitsSheets

    ''' <summary>
    ''' These three settings objects are created in KITSWorkBookInitiate and released in
    ''' KITSFinalize.
    ''' </summary>
    Public m_Prefs As WelsaNix.PreferenceSettings
    Public m_CableDetails As WelsaNix.CableDetailSettings
    Public m_Settings As WelsaNix.LossTestingSettings

    ''' <summary>
    ''' m_tbMan and m_uimanager are created in KITSWorkBookInitiate. m_tester, m_SecureData and
    ''' m_hidden are created separately by Workbook_Load and Workbook_New, and a COM failure there
    ''' stops the load.
    ''' </summary>
    Public m_tbMan As ToolbarManager
    Public m_tester As Tester
    Public m_uimanager As UIManager
    Public m_SecureData As SecureData
    Public m_hidden As Hidden

    Public f As GlobalSupport

    ''' <summary>
    ''' Indexes of the worksheet function names in KITSSpellings, as GetSpellings fills them; f(FX.x)
    ''' gives the name in the workbook's language. m_10pow is EXP, used as EXP(LN(10)*x).
    ''' </summary>
    Public Enum FX
        m_if = 1
        m_Log10 = 3
        m_min = 5
        m_max = 6
        m_average = 7
        m_stdev = 8
        m_10pow = 9
        m_Ln = 10
    End Enum

    ''' <summary>
    ''' One handler per sheet kind. A handler is only created after m_sheets reports that its kind
    ''' is registered, and KitsSheets.Remove disposes of it and sets it to Nothing.
    ''' </summary>
    Private m_losstesting As LossTesting
    Private m_livedata As LiveData
    Private m_datalogging As DataLogging
    Private m_meterreading As MeterReading
    Friend m_labelprinting As LabelPrinting
    Private m_meterdump As MeterDump

    Public sKitsBlankFile As String
    ''' <summary>
    ''' Path of the read-only template workbook. AddNewReportSheet, AddKitsSheet and AddKitsSheets
    ''' copy their sheets from it.
    ''' </summary>
    Public sStyleFile As String
    Public sIntStandardFile As String
    Public sUserStandardFile As String

    ''' <summary>
    ''' Set to True while AddKitsSheet(KitsID) runs. Workbook_Start reads it to choose between the
    ''' new-workbook sheet order and restoring the last active sheet.
    ''' </summary>
    Public bIsNewKITS As Boolean
    Public bIsLoadKITS As Boolean
    ''' <summary>
    ''' Set to True only around Workbooks.Open of the template, and cleared again right after it and
    ''' in Finally in case Open throws.
    ''' </summary>
    Public bIsKITSSupport As Boolean

    Public bFL_NS_NC_Check As Boolean
    ''' <summary>
    ''' Cleared before the startup dialog and again after AddKitsSheets. If it is True after the
    ''' dialog, the parameters are saved into Hidden and Live Data takes its settings from the
    ''' dialog instead of the custom ones.
    ''' </summary>
    Public bUseDlgPara As Boolean

    ''' <summary>
    ''' Cleared at the start of Workbook_Load and Workbook_New, and reported once at the end if
    ''' other code has added text to it in the meantime.
    ''' </summary>
    Public KitsInitErrorMsg As String
    Public KITSSpellings() As String

    ''' <summary>
    ''' Chooses the handler from m_sheets.CurrentSheetId and reloads its toolbar. Label Printing
    ''' calls ReloadDalviren instead. When the current id is 0 or unknown, nothing happens.
    ''' </summary>
    Friend Sub ReloadKitsMenu()

        ' The name of the sheet kind is appended before each call, so an error reads, for example,
        ' "Load Sollemexbar for MeterDump" and names the reload that failed.
        Dim sDiag1 As String = "Load Sollemexbar for "
        Try
            Select Case m_sheets.CurrentSheetId
                Case KitsSheet.SheetId.LiveData
                    sDiag1 = sDiag1 & "LiveData"
                    m_livedata.ReloadSollemexbar()
                Case KitsSheet.SheetId.LossTesting
                    sDiag1 = sDiag1 & "LossTesting"
                    m_losstesting.ReloadSollemexbar()
                Case KitsSheet.SheetId.MeterDump
                    sDiag1 = sDiag1 & "MeterDump"
                    m_meterdump.ReloadSollemexbar()
                Case KitsSheet.SheetId.MeterReading
                    sDiag1 = sDiag1 & "MeterReading"
                    m_meterreading.ReloadSollemexbar()
                Case KitsSheet.SheetId.DataLogging
                    sDiag1 = sDiag1 & "DataLogging"
                    m_datalogging.ReloadSollemexbar()
                Case KitsSheet.SheetId.NewReport
                    sDiag1 = sDiag1 & "NewReport"
                    ' Relies on m_currentreport holding the slot of the active report; with -1 the
                    ' array index throws and the error is reported below.
                    m_newreport(m_currentreport).ReloadSollemexbar()
                Case KitsSheet.SheetId.LabelPrinting
                    sDiag1 = sDiag1 & "LabelPrinting"
                    m_labelprinting.ReloadDalviren()
            End Select
        Catch iex As System.Exception
            WelsaNix.General.GerrorMessenger(ModNum, 5, sDiag1 & vbCrLf & iex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Restores the formula bar and sheet tabs, stops the meter timer and removes the toolbars.
    ''' Every exception is swallowed. The Excel UI is restored first, so a failure in a later step
    ''' still leaves the tabs visible.
    ''' </summary>
    Friend Sub UnloadKitsMenu()
        Dim iex As System.Exception
        Try

            With General.KitsApplication
                .DisplayFormulaBar = True
                .ActiveWindow.DisplayWorkbookTabs = True
            End With

            m_tester.netMeter.TimerOn(False)
            m_tbMan.ClearSollemexbar()
            m_tbMan.RemoveSollemexBars()
        Catch iex
        End Try
    End Sub

    ''' <summary>
    ''' Gets the workbook ready for saving. Sheet names are synced first, then the parameters are
    ''' written into Hidden, then the on-sheet controls are removed, then the Live Data checksum is
    ''' stored, and the three change flags are cleared last. SaveParametersInHidden must come after
    ''' UpdateSheetName so that Hidden stores the current names.
    ''' </summary>
    Friend Sub Workbook_BeforeSave(ByVal SaveAsUI As Boolean, ByVal Cancel As Boolean)

        ' Sheet names are synced into the hidden variables before the parameters are saved there.
        ' A Kits sheet renamed while active no longer has its stored name; it is the active sheet.
        Dim sName As String = m_sheets.SheetName(m_sheets.CurrentSheetId, m_currentreport)
        Try
            ' Reading Name back through the stored name returns the name as Excel holds it. The
            ' lookup throws COMException when no sheet carries the stored name anymore.
            sName = General.KitsWorkbook.Worksheets(sName).Name
        Catch iex As Runtime.InteropServices.COMException
            sName = General.KitsWorkbook.ActiveSheet.Name
        End Try
        ' Writes the name into both the KitsSheets entry and the matching Hidden variable, but
        ' only when it differs.
        UpdateSheetName(sName, m_sheets.CurrentSheetId)

        m_hidden.SaveParametersInHidden()

        RemoveOnSheetControls()


        ' The checksum exists only when a Live Data handler was created.
        If Not m_livedata Is Nothing Then
            m_livedata.SaveSecureChecksum()
        End If


        ' Cleared after saving, so these flags again mean that something changed since the last
        ' save.
        General.m_LD_Data_Changed = False
        General.m_HC_Data_Changed = False
        General.m_WB_Data_Changed = False
    End Sub

    ''' <summary>
    ''' Goes through every registered sheet, but only the Meter Reading and Data Logging handlers
    ''' remove controls. The other kinds are listed without any action.
    ''' </summary>
    Private Sub RemoveOnSheetControls()

        For Each KIT As KitsSheet In m_sheets
            Select Case KIT.Id
                Case KitsSheet.SheetId.LossTesting

                Case KitsSheet.SheetId.LiveData

                Case KitsSheet.SheetId.MeterReading
                    m_meterreading.RemoveControls()
                Case KitsSheet.SheetId.DataLogging
                    m_datalogging.RemoveControls()

                Case KitsSheet.SheetId.LabelPrinting

                Case KitsSheet.SheetId.MeterDump

            End Select
        Next
    End Sub

    ''' <summary>
    ''' Runs after a load or creation to show a sheet. Live Data, when present, is always activated
    ''' first. A new workbook then shows one sheet in preference order, while an existing one
    ''' restores its secure status and goes back to the sheet that was active on entry.
    ''' </summary>
    Friend Sub Workbook_Start()

        Try

            ' Failures of the product info or spelling setup are ignored, so sheet activation
            ' still takes place.
            General.SetProductInfo()
            m_hidden.GetSpellings()

        Catch iex As System.Exception

        End Try

        ' Captured before any activation, because the activations below change ActiveSheet.
        Dim sName As String = General.KitsWorkbook.ActiveSheet.Name

        bDoActivateIsDone = False
        ' Activating Live Data before anything else means its handler has run DoActivate before a
        ' dependent sheet such as Loss Testing or a New Report becomes current.
        If m_sheets.LiveData Then
            General.KitsWorkbook.Sheets(m_sheets.SheetName(KitsSheet.SheetId.LiveData)).Activate()

            If Not bDoActivateIsDone Then
                m_livedata.DoActivate()
            End If
            bDoActivateIsDone = False
        End If

        ' For a new workbook, show one sheet in this order of preference: Meter Reading, Data
        ' Logging, Live Data (with the reference reading reminder), Meter Dump, then Label Printing.
        If bIsNewKITS Then
            If m_sheets.MeterReading Then
                General.KitsWorkbook.Sheets(m_sheets.SheetName(KitsSheet.SheetId.MeterReading)).Activate()
                If Not bDoActivateIsDone Then
                    m_meterreading.DoActivate()
                End If
            Else
                If m_sheets.DataLogging Then
                    General.KitsWorkbook.Sheets(m_sheets.SheetName(KitsSheet.SheetId.DataLogging)).Activate()
                    If Not bDoActivateIsDone Then
                        m_datalogging.DoActivate()
                    End If
                Else

                    If m_sheets.LiveData Then
                        General.KitsWorkbook.Sheets(m_sheets.SheetName(KitsSheet.SheetId.LiveData)).Activate()
                        ' The reminder only appears if activating Live Data actually made it the
                        ' current sheet.
                        If m_sheets.CurrentSheetId = KitsSheet.SheetId.LiveData Then
                            PopUpReminder()
                        End If
                    Else
                        If m_sheets.MeterDump Then
                            General.KitsWorkbook.Sheets(m_sheets.SheetName(KitsSheet.SheetId.MeterDump)).Activate()
                            If Not bDoActivateIsDone Then
                                m_meterdump.DoActivate()
                            End If
                        ElseIf m_sheets.LabelPrinting Then
                            General.KitsWorkbook.Sheets(m_sheets.SheetName(KitsSheet.SheetId.LabelPrinting)).Activate()
                            If Not bDoActivateIsDone Then
                                m_labelprinting.DoActivate()
                            End If
                        End If
                    End If
                End If
            End If

        Else

            ' Secure status is loaded before activation, so Live Data's DoActivate sees it.
            If Not m_livedata Is Nothing Then
                m_livedata.LoadSecureStatus()
            End If

            bDoActivateIsDone = ActivateCurrentSheet(sName)

        End If


    End Sub
    ''' <summary>
    ''' Finds the registered kind whose stored name equals sName, activates that sheet and runs its
    ''' DoActivate unless activation already did it. Kinds that are not registered give an empty
    ''' name, which no worksheet can have. Returns True on success, and False when nothing is
    ''' activated or an exception is swallowed.
    ''' </summary>
    Friend Function ActivateCurrentSheet(ByVal sName As String) As Boolean
        ActivateCurrentSheet = False
        bDoActivateIsDone = False
        Try
            Select Case sName
                Case m_sheets.SheetName(KitsSheet.SheetId.LiveData)
                    General.KitsWorkbook.Sheets(m_sheets.SheetName(KitsSheet.SheetId.LiveData)).Activate()
                    If Not bDoActivateIsDone Then
                        m_livedata.DoActivate()
                    End If
                    Return True
                Case m_sheets.SheetName(KitsSheet.SheetId.MeterReading)
                    General.KitsWorkbook.Sheets(m_sheets.SheetName(KitsSheet.SheetId.MeterReading)).Activate()
                    If Not bDoActivateIsDone Then
                        m_meterreading.DoActivate()
                    End If
                    Return True
                Case m_sheets.SheetName(KitsSheet.SheetId.DataLogging)
                    General.KitsWorkbook.Sheets(m_sheets.SheetName(KitsSheet.SheetId.DataLogging)).Activate()
                    If Not bDoActivateIsDone Then
                        m_datalogging.DoActivate()
                    End If
                    Return True
                Case m_sheets.SheetName(KitsSheet.SheetId.MeterDump)
                    General.KitsWorkbook.Sheets(m_sheets.SheetName(KitsSheet.SheetId.MeterDump)).Activate()
                    If Not bDoActivateIsDone Then
                        m_meterdump.DoActivate()
                    End If
                    Return True
                Case m_sheets.SheetName(KitsSheet.SheetId.LossTesting)
                    ' Loss Testing depends on Live Data, so Live Data is activated first. The flag
                    ' is reset in between so that the second activation is judged on its own.
                    General.KitsWorkbook.Sheets(m_sheets.SheetName(KitsSheet.SheetId.LiveData)).Activate()
                    If Not bDoActivateIsDone Then
                        m_livedata.DoActivate()
                    End If
                    bDoActivateIsDone = False
                    General.KitsWorkbook.Sheets(m_sheets.SheetName(KitsSheet.SheetId.LossTesting)).Activate()
                    If Not bDoActivateIsDone Then
                        m_losstesting.DoActivate()
                    End If
                    Return True
                Case Else
                    ' Tries each of the six report slots. For example, if sName matches slot 2,
                    ' Live Data is activated first and then that report, and its DoActivate only
                    ' runs if a handler exists for slot 2.
                    For idx As Integer = 0 To 5
                        If sName = m_sheets.SheetName(KitsSheet.SheetId.NewReport, idx) Then
                            General.KitsWorkbook.Sheets(m_sheets.SheetName(KitsSheet.SheetId.LiveData)).Activate()
                            If Not bDoActivateIsDone Then
                                m_livedata.DoActivate()
                            End If
                            bDoActivateIsDone = False
                            General.KitsWorkbook.Sheets(m_sheets.SheetName(KitsSheet.SheetId.NewReport, idx)).Activate()
                            If Not bDoActivateIsDone And Not m_newreport(idx) Is Nothing Then
                                m_newreport(idx).DoActivate()
                            End If
                            Return True
                        End If
                    Next idx
                    ' A sheet that is not a Kits sheet is activated by name. Success is confirmed
                    ' by reading ActiveSheet back; a missing name throws and gives False.
                    General.KitsWorkbook.Sheets(sName).Activate()
                    If General.KitsWorkbook.ActiveSheet.Name = sName Then
                        bDoActivateIsDone = True
                        Return True
                    End If
            End Select

        Catch exc As System.Exception

        End Try
    End Function
    Friend Sub Workbook_KitsActivate(ByVal Wn As Excel.Window)

    End Sub

    ''' <summary>
    ''' Removes the Kits toolbars and resets the serial number check whenever the workbook window
    ''' loses focus. Errors are reported with code 7.
    ''' </summary>
    Friend Sub Workbook_KitsDeactivate(ByVal Wn As Excel.Window)
        Try

            UnloadKitsMenu()
            bMeterSNChecked = False ' To reset the meter SN capture box. To do auto meter capture when switched to LD page.

        Catch iex As System.Exception
            WelsaNix.General.GerrorMessenger(ModNum, 7, iex.Message)
        End Try
    End Sub

    Friend Sub Workbook_BeforePrint(ByVal Cancel As Boolean)
        Try
            If General.KitsApplication.ActiveSheet Is Nothing Then Exit Sub
            If m_sheets.CurrentSheetId = KitsSheet.SheetId.LossTesting Then
            End If
        Catch iex As System.Exception
            WelsaNix.General.GerrorMessenger(ModNum, 8, iex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Attaches to an existing workbook. It re-hides Hidden, creates the tester and secure data,
    ''' initializes the shared objects, loads the hidden settings and shows the splash. Then it
    ''' registers each worksheet whose name matches a stored role name, creates the handlers,
    ''' connects the meter and marks the workbook as saved.
    ''' </summary>
    Friend Sub Workbook_Load(ByVal wb As Excel.Workbook)
        'Called When the Excel Workbook is loaded or created

        Dim frmSplash As WelsaNix.frmAbout
        Dim iLoop As Integer
        Dim sShtName(6) As String
        Dim sNRName(6) As String

        General.KitsWorkbook = wb
        KitsInitErrorMsg = ""

        Try
            m_hidden = New Hidden
            ' Visible is xlSheetVisible (-1), xlSheetHidden (0) or xlSheetVeryHidden (2), so CBool
            ' is True for -1 and 2. A visible Hidden sheet is therefore made very hidden, and one
            ' that is only hidden (0) is left alone. If there is no Hidden sheet, this throws and
            ' the load stops.
            If CBool(General.KitsWorkbook.Sheets("Hidden").Visible) Then
                General.KitsWorkbook.Sheets("Hidden").Visible = Excel.XlSheetVisibility.xlSheetVeryHidden
            End If

        Catch iex As Runtime.InteropServices.COMException
            WelsaNix.General.GerrorMessenger(ModNum, 9, iex.Message)
            Exit Sub
        End Try

        Try
            m_SecureData = New SecureData()
        Catch iex As Runtime.InteropServices.COMException
            WelsaNix.General.GerrorMessenger(ModNum, 30, iex.Message)
            Exit Sub
        End Try

        Try
            m_tester = New Tester()
        Catch iex As Runtime.InteropServices.COMException
            WelsaNix.General.GerrorMessenger(ModNum, 10, iex.Message)
            Exit Sub
        End Try

        'custom function to create global variables to be used for controlling aspects of Laser EasyTest
        KITSWorkBookInitiate()

        ' Must follow KITSWorkBookInitiate, because the settings objects it fills are created
        ' there.
        m_hidden.LoadHiddenSettings()

        ' The theming scope is disposed in Finally, even if showing the splash fails. Only the
        ' reference to the splash form is dropped here; the form is not closed.
        Dim ThemeScope As EnableThemingInScope = Nothing
        Try
            ThemeScope = New EnableThemingInScope(True)
            frmSplash = New WelsaNix.frmAbout
            frmSplash.Show()
            System.Windows.Forms.Application.DoEvents()
        Catch iex As System.Exception
            WelsaNix.General.GerrorMessenger(ModNum, 11, iex.Message)
        Finally
            If ThemeScope IsNot Nothing Then ThemeScope.Dispose()
            frmSplash = Nothing
        End Try

        'splash must close before continuing, otherwise splash goes into a loop
        System.Windows.Forms.Application.DoEvents()

        ' m_sheets was just created by KITSWorkBookInitiate. Clear empties its list but does not
        ' reset the per-kind flags.
        m_sheets.Clear()

        ' Fixed keys give the names that the user's sheets have now. A role with no stored name
        ' has an empty value, which can never equal a real sheet name, so that role is skipped
        ' below.
        sShtName(0) = m_hidden.GetVariable("Loss Testing")
        sShtName(1) = m_hidden.GetVariable("Live Data")
        sShtName(2) = m_hidden.GetVariable("Meter Reading")
        sShtName(3) = m_hidden.GetVariable("Data Logging")
        sShtName(4) = m_hidden.GetVariable("Label Printing")
        sShtName(5) = m_hidden.GetVariable("Meter Dump")

        For iLoop = 0 To 5
            sNRName(iLoop) = m_hidden.GetVariable("New Report " & CStr(iLoop + 1))
        Next

        bSheetExclusive = True

        Try
            ' Each worksheet is matched against the stored names in order. If two roles stored the
            ' same name, the earlier Case wins.
            For Each Sht As Excel.Worksheet In General.KitsWorkbook.Sheets
                Select Case Sht.Name
                    Case sShtName(0)
                        m_sheets.Add(New KitsSheet(KitsSheet.SheetId.LossTesting, Sht.Name))
                        ' The flag is checked after Add because Add returns -1 without setting the
                        ' flag when the name is missing or the id is unknown.
                        If m_sheets.LossTesting Then
                            m_losstesting = New LossTesting()
                        End If
                    Case sShtName(1)
                        m_sheets.Add(New KitsSheet(KitsSheet.SheetId.LiveData, Sht.Name))
                        If m_sheets.LiveData Then
                            m_livedata = New LiveData()
                        End If
                    Case sShtName(2)
                        m_sheets.Add(New KitsSheet(KitsSheet.SheetId.MeterReading, Sht.Name))
                        If m_sheets.MeterReading Then
                            m_meterreading = New MeterReading()
                        End If
                    Case sShtName(3)
                        m_sheets.Add(New KitsSheet(KitsSheet.SheetId.DataLogging, Sht.Name))
                        If m_sheets.DataLogging Then
                            m_datalogging = New DataLogging()
                        End If
                    Case sShtName(4)
                        m_sheets.Add(New KitsSheet(KitsSheet.SheetId.LabelPrinting, Sht.Name))
                        If m_sheets.LabelPrinting Then
                            m_labelprinting = New LabelPrinting()
                        End If
                    Case sShtName(5)
                        m_sheets.Add(New KitsSheet(KitsSheet.SheetId.MeterDump, Sht.Name))
                        If m_sheets.MeterDump Then
                            m_meterdump = New MeterDump()
                        End If
                    Case Else
                        For iLoop = 0 To 5
                            If Sht.Name = sNRName(iLoop) Then
                                m_sheets.Add(New KitsSheet(KitsSheet.SheetId.NewReport, Sht.Name, iLoop))
                                ' NewReport counts the registered reports. Here the handler gets
                                ' no XML map, unlike in AddNewReportSheet, and the slot is marked
                                ' as taken.
                                If m_sheets.NewReport < 1 Then
                                    Exit For
                                End If
                                m_newreport(iLoop) = New NewReport(iLoop, Nothing)
                                bNewReport(iLoop) = True
                                Exit For
                            End If
                        Next iLoop
                End Select
            Next
        Catch iex As System.Exception
            WelsaNix.General.GerrorMessenger(ModNum, 12, iex.Message)
        Finally
            bSheetExclusive = False
        End Try

        m_tester.ConnectnetMeter(True, 0, 9600)

        General.m_LD_Data_Changed = False
        General.m_HC_Data_Changed = False
        General.m_WB_Data_Changed = False
        ' Marks the workbook as unchanged, so the edits made during loading do not bring up a save
        ' prompt.
        General.KitsWorkbook.Saved = True
        If KitsInitErrorMsg <> "" Then
            WelsaNix.General.GerrorMessenger(ModNum, 13, KitsInitErrorMsg)
        End If
    End Sub

    ''' <summary>
    ''' Closes the workbook Excel created and builds a Kits workbook in its place. It first keeps
    ''' one placeholder sheet, adds a very hidden Hidden sheet, runs the startup dialog and copies
    ''' the chosen sheets from the template, and then deletes the placeholder. Returns False if the
    ''' dialog is cancelled or an object could not be created, and True otherwise.
    ''' </summary>
    Friend Function Workbook_New(ByVal wb As Excel.Workbook) As Boolean
        Workbook_New = False

        'Called when a new Excel workbook is creat: by the user
        Dim Item As Integer
        Dim frmSplash As WelsaNix.frmAbout
        Dim oldUseCookies As Boolean
        Dim PrevWS As Excel.Worksheet = Nothing
        Dim TempWs As Excel.Worksheet = Nothing

        KitsInitErrorMsg = ""

        'To avoid double event handothing during new workbook creation
        General.KitsApplication.EnableEvents = False

        ' Set before Workbooks.Add so the new workbook starts with one sheet. The loop below still
        ' removes any extra sheets.
        General.KitsApplication.SheetsInNewWorkbook = 1

        KITSWorkBookInitiate()

        Try
            wb.Close(False)
            wb = General.KitsApplication.Workbooks.Add()

            ' Deletes from the last index down to 2, so the indexes still to be deleted stay
            ' valid. Sheet 1 is kept as TempWs because a workbook must always have a visible
            ' sheet, and it is only deleted after the Kits sheets exist.
            For Item = wb.Worksheets.Count To 2 Step -1
                wb.Worksheets(Item).Delete
            Next
            TempWs = wb.Worksheets(1)
        Catch iex As Exception
            WelsaNix.General.GerrorMessenger(ModNum, 14, iex.Message)
        End Try

        Try
            ' Events are off at this point, so adding and hiding this sheet does not trigger this
            ' module's own event handling.
            PrevWS = wb.Worksheets.Add
            PrevWS.Name = "Hidden"
            PrevWS.Visible = Excel.XlSheetVisibility.xlSheetVeryHidden

        Catch iex As Runtime.InteropServices.COMException
            WelsaNix.General.GerrorMessenger(ModNum, 15, iex.Message)
        End Try

        'To avoid double event handothing during new workbook creation
        General.KitsApplication.EnableEvents = True

        'Since KitsWorkbook has been set to nothing in the Initialise procedure
        General.KitsWorkbook = wb

        ' All three are created in one Try, so a failure of any of them stops the function, which
        ' then returns False.
        Try

            m_hidden = New Hidden
            m_tester = New Tester
            m_SecureData = New SecureData()
        Catch iex As Runtime.InteropServices.COMException
            WelsaNix.General.GerrorMessenger(ModNum, 16, iex.Message)
            Exit Function
        End Try


        ' InitHiddenParas runs before LoadHiddenSettings, so the settings are read from a Hidden
        ' sheet that has already been set up.
        m_hidden.InitHiddenParas()
        m_hidden.LoadHiddenSettings()


        'Display splash screen while the Laser Easytest Template loads
        Dim ThemeScope As EnableThemingInScope = Nothing
        Try
            ThemeScope = New EnableThemingInScope(True)
            bUseDlgPara = False
            ' On Cancel the function returns False. Finally still disposes of the theming scope,
            ' but the placeholder sheet stays.
            If m_uimanager.StartupDlg() = DialogResult.Cancel Then
                'open existing EasyTest file  or cancel close excel
                Exit Function
            End If
            ' bUseDlgPara is cleared before the dialog, so it is only True if the dialog set it.
            ' The parameters are then saved before AddKitsSheets, which reads the same flag.
            If bUseDlgPara Then
                m_hidden.SaveParametersInHidden()
            End If

            frmSplash = New WelsaNix.frmAbout
            frmSplash.Show()
        Catch iex As System.Exception
            WelsaNix.General.GerrorMessenger(ModNum, 17, iex.Message)
        Finally
            If ThemeScope IsNot Nothing Then ThemeScope.Dispose()
            frmSplash = Nothing
        End Try

        'splash must close before continuing, otherwise splash goes into a loop
        System.Windows.Forms.Application.DoEvents()

        AddKitsSheets(False)


        bUseDlgPara = False

        Try
            ' DisplayAlerts is turned off so that deleting the placeholder asks no question. The
            ' earlier value is put back in Finally, even when the delete fails.
            oldUseCookies = General.KitsApplication.DisplayAlerts
            General.KitsApplication.DisplayAlerts = False
            TempWs.Delete()

        Catch iex As Runtime.InteropServices.COMException
            WelsaNix.General.GerrorMessenger(ModNum, 18, iex.Message)
        Finally
            ' set DisplayAlerts back to original status
            General.KitsApplication.DisplayAlerts = oldUseCookies
        End Try

        If KitsInitErrorMsg <> "" Then
            WelsaNix.General.GerrorMessenger(ModNum, 19, KitsInitErrorMsg)
        End If

        Workbook_New = True
        Exit Function

    End Function

    ''' <summary>
    ''' Adds the sheet of one kind on user request, or reuses it if present, and activates it.
    ''' bIsNewKITS is True while this runs. Loss Testing and New Report need Live Data: for Loss
    ''' Testing the user may agree to add Live Data first, while New Report just shows a message and
    ''' stops.
    ''' </summary>
    Friend Sub AddKitsSheet(ByVal KitsID As KitsSheet.SheetId)
        bIsNewKITS = True
        bDoActivateIsDone = False
        Select Case KitsID
            Case KitsSheet.SheetId.LossTesting


                If Not m_sheets.LiveData Then
                    ' Answering No leaves the workbook unchanged. Answering Yes adds and activates
                    ' Live Data under a wait cursor, before Loss Testing is added.
                    If MsgBox(WelsaNix.General.KITSMsg.GetString("SheetName1.Text") & " " & WelsaNix.General.KITSMsg.GetString("UIManagerMsg15.Text") & WelsaNix.General.KITSMsg.GetString("SheetName2.Text") & vbLf & vbLf & WelsaNix.General.KITSMsg.GetString("UIManagerMsg16.Text") & WelsaNix.General.KITSMsg.GetString("SheetName2.Text") & " & " & WelsaNix.General.KITSMsg.GetString("SheetName1.Text") & " ?", MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                        Exit Sub
                    Else
                        WelsaNix.General.SetWaitCursor()
                        AddKitsSheet("Live Data", KitsSheet.SheetId.LiveData)
                        General.KitsWorkbook.Sheets(m_sheets.SheetName(KitsSheet.SheetId.LiveData)).Activate()
                        If Not bDoActivateIsDone Then
                            m_livedata.DoActivate()
                        End If
                        WelsaNix.General.RestoreCursor()
                        bDoActivateIsDone = False
                    End If
                End If

                ' Registering Loss Testing also sets the Live Data flag in KitsSheets, so the Live
                ' Data check above must come first.
                If Not m_sheets.LossTesting Then
                    AddKitsSheet("Loss Testing", KitsSheet.SheetId.LossTesting)
                End If

                General.KitsWorkbook.Sheets(m_sheets.SheetName(KitsSheet.SheetId.LossTesting)).Activate()
                If Not bDoActivateIsDone Then
                    m_losstesting.DoActivate()
                End If
            Case KitsSheet.SheetId.LiveData
                If Not m_sheets.LiveData Then
                    AddKitsSheet("Live Data", KitsSheet.SheetId.LiveData)
                End If
                General.KitsWorkbook.Sheets(m_sheets.SheetName(KitsSheet.SheetId.LiveData)).Activate()
                If Not bDoActivateIsDone Then
                    m_livedata.DoActivate()
                End If

            Case KitsSheet.SheetId.MeterReading
                If Not m_sheets.MeterReading Then
                    AddKitsSheet("Meter Reading", KitsSheet.SheetId.MeterReading)
                End If

                General.KitsWorkbook.Sheets(m_sheets.SheetName(KitsSheet.SheetId.MeterReading)).Activate()
                If Not bDoActivateIsDone Then
                    m_meterreading.DoActivate()
                End If

            Case KitsSheet.SheetId.DataLogging
                If Not m_sheets.DataLogging Then
                    AddKitsSheet("Data Logging", KitsSheet.SheetId.DataLogging)
                End If
                General.KitsWorkbook.Sheets(m_sheets.SheetName(KitsSheet.SheetId.DataLogging)).Activate()
                If Not bDoActivateIsDone Then
                    m_datalogging.DoActivate()
                End If

            Case KitsSheet.SheetId.LabelPrinting
                If Not m_sheets.LabelPrinting Then
                    AddKitsSheet("Label Printing", KitsSheet.SheetId.LabelPrinting)
                End If
                General.KitsWorkbook.Sheets(m_sheets.SheetName(KitsSheet.SheetId.LabelPrinting)).Activate()
                If Not bDoActivateIsDone Then
                    m_labelprinting.DoActivate()
                End If
            Case KitsSheet.SheetId.MeterDump
                If Not m_sheets.MeterDump Then
                    AddKitsSheet("Meter Dump", KitsSheet.SheetId.MeterDump)
                End If
                General.KitsWorkbook.Sheets(m_sheets.SheetName(KitsSheet.SheetId.MeterDump)).Activate()
                If Not bDoActivateIsDone Then
                    m_meterdump.DoActivate()
                End If

            Case KitsSheet.SheetId.NewReport
                'only add new sheet on top of live data sheet
                If Not m_sheets.LiveData Then
                    MsgBox(WelsaNix.General.KITSMsg.GetString("SheetName7.Text") & " " & WelsaNix.General.KITSMsg.GetString("UIManagerMsg15.Text") & WelsaNix.General.KITSMsg.GetString("SheetName2.Text"))
                    Exit Sub
                End If

                ' Returns the slot of the new report, or -1 when all six slots are taken or the
                ' dialog was not confirmed. In that case nothing is activated.
                Dim i As Integer = AddNewReportSheet()
                If i >= 0 Then
                    General.KitsWorkbook.Sheets(m_sheets.SheetName(KitsSheet.SheetId.NewReport, i)).Activate()
                    If Not bDoActivateIsDone Then
                        m_newreport(i).DoActivate()
                    End If
                End If

        End Select

        bIsNewKITS = False


    End Sub
    ''' <summary>
    ''' Stores the localized default name for the kind in Hidden under its fixed key and returns it.
    ''' For example, LiveData stores and returns the SheetName2.Text resource. Any other id,
    ''' including NewReport, returns "" and stores nothing.
    ''' </summary>
    Private Function SetDefaultSheetName(ByVal shtId As KitsSheet.SheetId) As String
        Select Case shtId

            Case KitsSheet.SheetId.LossTesting
                m_hidden.SetVariable("Loss Testing", WelsaNix.General.KITSMsg.GetString("SheetName1.Text"))
                SetDefaultSheetName = WelsaNix.General.KITSMsg.GetString("SheetName1.Text")
            Case KitsSheet.SheetId.LiveData
                m_hidden.SetVariable("Live Data", WelsaNix.General.KITSMsg.GetString("SheetName2.Text"))
                SetDefaultSheetName = WelsaNix.General.KITSMsg.GetString("SheetName2.Text")
            Case KitsSheet.SheetId.MeterReading
                m_hidden.SetVariable("Meter Reading", WelsaNix.General.KITSMsg.GetString("SheetName3.Text"))
                SetDefaultSheetName = WelsaNix.General.KITSMsg.GetString("SheetName3.Text")
            Case KitsSheet.SheetId.DataLogging
                m_hidden.SetVariable("Data Logging", WelsaNix.General.KITSMsg.GetString("SheetName4.Text"))
                SetDefaultSheetName = WelsaNix.General.KITSMsg.GetString("SheetName4.Text")
            Case KitsSheet.SheetId.LabelPrinting
                m_hidden.SetVariable("Label Printing", WelsaNix.General.KITSMsg.GetString("SheetName5.Text"))
                SetDefaultSheetName = WelsaNix.General.KITSMsg.GetString("SheetName5.Text")
            Case KitsSheet.SheetId.MeterDump
                m_hidden.SetVariable("Meter Dump", WelsaNix.General.KITSMsg.GetString("SheetName6.Text"))
                SetDefaultSheetName = WelsaNix.General.KITSMsg.GetString("SheetName6.Text")
            Case Else
                SetDefaultSheetName = ""
        End Select

    End Function
    ''' <summary>
    ''' Adds an XML map from the given XSD path to the workbook and returns it. On failure it
    ''' reports error 20 and returns Nothing.
    ''' </summary>
    Public Function AddKitsXsd(ByVal sXSDPath As String) As Excel.XmlMap

        AddKitsXsd = Nothing
        Try
            AddKitsXsd = General.KitsWorkbook.XmlMaps.Add(sXSDPath)
        Catch iex As Exception
            WelsaNix.General.GerrorMessenger(ModNum, 20, iex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Creates a report sheet in the lowest free slot, configured through a dialog. It adds the XML
    ''' map, copies the template sheet (or adds a blank one), renames it, stores its settings in
    ''' Hidden under keys that end with the slot number plus one, then registers it and creates its
    ''' handler. Returns the slot, or -1.
    ''' </summary>
    Public Function AddNewReportSheet() As Integer
        Dim i As Integer
        Dim WSTemp As Excel.Worksheet = Nothing
        Dim WbTemp As Excel.Workbook = Nothing
        Dim WSnewReport As Excel.Worksheet = Nothing
        Dim NRConfig As WelsaNix.NRConfigData
        Dim newRptXmlMap As Excel.XmlMap ' this is a temporary variable holding the current XmlMap

        AddNewReportSheet = -1

        'get xsd name from dialog
        Dim slot As Integer = NextNewReportItem()

        If slot >= 0 Then
            ' For slot 2 the default name is "New Report 3", and every Hidden key below ends in "
            ' 3", for example "NR Data Layout 3".
            NRConfig.sShtName = "New Report " & CStr(slot + 1)
            NRConfig.iDataLayout = -1
            ' WLSelected has five entries (0 to 4), so NumOfWavelength must not exceed 5 here. The
            ' first NumOfWavelength wavelengths start out selected.
            ReDim NRConfig.WLSelected(4)
            For i = 0 To m_Settings.NumOfWavelength - 1
                NRConfig.WLSelected(i) = True
            Next

            If m_uimanager.DoNewReport(NRConfig, 1) = DialogResult.OK Then

                'add new named range
                newRptXmlMap = AddKitsXsd(NRConfig.sXSDPath)
                ' If the map cannot be added, the user is warned but the sheet is still created.
                ' Its XML and XSD variables are then not written.
                If newRptXmlMap Is Nothing Then
                    MsgBox(WelsaNix.General.KITSMsg.GetString("UIManagerMsg9.Text") & " " & _
                        NRConfig.sXSDPath & vbLf & vbLf & _
                        WelsaNix.General.KITSMsg.GetString("UIManagerMsg21.Text"), _
                        MsgBoxStyle.Information, General.m_ProgName & " " & WelsaNix.General.KITSMsg.GetString("WarningText.Text"))

                End If

                'Create new sheet
                Try
                    bOpenKitsTemplate = True
                    bIsKITSSupport = True ' To temporarily disable Windows Closing event for EasyTest
                    WbTemp = General.KitsApplication.Workbooks.Open(sStyleFile, ReadOnly:=True)
                    bIsKITSSupport = False
                    If Not WbTemp Is Nothing Then
                        WSTemp = WbTemp.Worksheets("New Report")
                    End If
                    If Not WSTemp Is Nothing Then
                        WSTemp.Copy(After:=General.KitsWorkbook.Sheets(General.KitsWorkbook.Sheets.Count))
                        ' The copy is looked up by the template's sheet name "New Report" before
                        ' it is renamed below.
                        WSnewReport = General.KitsWorkbook.Worksheets("New Report")
                        General.m_HC_Data_Changed = True
                    End If
                Catch iex As System.Exception
                    WelsaNix.General.GerrorMessenger(ModNum, 21, iex.Message)
                Finally
                    ' The Finally block falls back to a blank sheet at the end, so WSnewReport is
                    ' set from here on even when the copy failed.
                    If WSnewReport Is Nothing Then
                        WSnewReport = General.KitsWorkbook.Worksheets.Add(After:=General.KitsWorkbook.Sheets(General.KitsWorkbook.Sheets.Count))
                    End If
                    WSnewReport.Visible = Excel.XlSheetVisibility.xlSheetVisible

                    If Not WbTemp Is Nothing Then
                        WbTemp.Close(False)
                    End If
                    WSTemp = Nothing
                    WbTemp = Nothing
                    bOpenKitsTemplate = False
                    bIsKITSSupport = False
                End Try

                'Rename New Worksheet
                WSnewReport.Name = NRConfig.sShtName
                m_hidden.SetVariable("New Report " & CStr(slot + 1), NRConfig.sShtName)
                If Not (newRptXmlMap Is Nothing) Then
                    m_hidden.SetVariable("New Report XML " & CStr(slot + 1), newRptXmlMap.Name)
                    m_hidden.SetVariable("New Report XSD " & CStr(slot + 1), WelsaNix.General.FilterName(NRConfig.sXSDPath))
                End If
                m_hidden.SetVariable("NR Data Layout " & CStr(slot + 1), CStr(NRConfig.iDataLayout))
                m_hidden.SetVariable("NR Stats Layout " & CStr(slot + 1), CStr(NRConfig.iStatsLayout))
                ' One key per wavelength. For slot 2 with two wavelengths: "NR WL Select(1) 3" and
                ' "NR WL Select(2) 3", each set to "TRUE" or "FALSE".
                For i = 0 To m_Settings.NumOfWavelength - 1
                    ' use slot+1 instead of iDataLayoutRow for new report to allow adding of layout by column
                    m_hidden.SetVariable("NR WL Select(" & CStr(i + 1) & ") " & CStr(slot + 1), CStr(IIf(NRConfig.WLSelected(i), "TRUE", "FALSE")))
                Next i
                bNewReport(slot) = True

                ' No report is current until RecordCurrentSheet runs for the new sheet and sets
                ' this.
                m_currentreport = -1


                'Create New Report Class
                m_sheets.Add(New KitsSheet(KitsSheet.SheetId.NewReport, WSnewReport.Name, slot))
                bSheetExclusive = True
                ' The handler is only created if registration made the report count at least 1,
                ' and it gets the map, which may be Nothing.
                If m_sheets.NewReport >= 1 Then
                    m_newreport(slot) = New NewReport(slot, newRptXmlMap)
                End If
                bSheetExclusive = False

                AddNewReportSheet = slot
                General.m_WB_Data_Changed = True

            End If
        End If

    End Function


    ''' <summary>
    ''' Adds the sheet for one role. If a sheet with the stored name exists, it is only made
    ''' visible. Otherwise the template sheet named sName is copied, or a blank sheet is added, and
    ''' renamed to the stored name or the localized default. Then it is registered and its handler
    ''' is created.
    ''' </summary>
    Public Sub AddKitsSheet(ByVal sName As String, ByVal shtId As KitsSheet.SheetId)

        Dim sShtName As String
        Dim WbTemp As Excel.Workbook = Nothing
        Dim WsTemp As Excel.Worksheet = Nothing
        Dim WSCopy As Excel.Worksheet = Nothing


        ' A stored name that was cleared or is out of date fails the lookup with COMException and
        ' leads to creating the sheet.
        Try
            WSCopy = General.KitsWorkbook.Worksheets(m_hidden.GetVariable(sName))
        Catch iex As Runtime.InteropServices.COMException
        End Try

        If WSCopy IsNot Nothing Then
            WSCopy.Visible = Excel.XlSheetVisibility.xlSheetVisible
        Else

            Try

                bOpenKitsTemplate = True
                WbTemp = General.KitsApplication.Workbooks.Open(sStyleFile, ReadOnly:=True)

                If Not WbTemp Is Nothing Then
                    WsTemp = WbTemp.Worksheets(sName)
                End If

                If Not WsTemp Is Nothing Then
                    WsTemp.Copy(After:=General.KitsWorkbook.Sheets(General.KitsWorkbook.Sheets.Count))
                    WSCopy = General.KitsWorkbook.Worksheets(sName)
                End If

            Catch iex As System.Exception
            Finally
                ' Runs even when the template could not be opened, so WSCopy is always set before
                ' the rename below.
                If WSCopy Is Nothing Then WSCopy = General.KitsWorkbook.Worksheets.Add(After:=General.KitsWorkbook.Sheets(General.KitsWorkbook.Sheets.Count))
                WSCopy.Visible = Excel.XlSheetVisibility.xlSheetVisible

                If Not WbTemp Is Nothing Then
                    WbTemp.Close(False)
                End If
                WsTemp = Nothing
                WbTemp = Nothing
                bOpenKitsTemplate = False
            End Try

            sShtName = m_hidden.GetVariable(sName)
            If sShtName = "" Then
                sShtName = SetDefaultSheetName(shtId)
            End If
            WSCopy.Name = sShtName

        End If

        ' Registered under the name Excel now holds, which matches the Hidden variable or default
        ' set above.
        m_sheets.Add(New KitsSheet(shtId, WSCopy.Name))
        Try
            bSheetExclusive = True
            Select Case shtId

                Case KitsSheet.SheetId.MeterReading
                    If m_sheets.MeterReading Then
                        m_meterreading = New MeterReading
                    End If
                Case KitsSheet.SheetId.DataLogging
                    If m_sheets.DataLogging Then
                        m_datalogging = New DataLogging
                    End If
                Case KitsSheet.SheetId.LiveData
                    Try
                        ' XML map errors are ignored here; in AddKitsSheets they are reported and
                        ' depend on XML support.
                        LDxmlMap = General.KitsWorkbook.XmlMaps.Add(WelsaNix.General.KITSAppDocPath & "KitsXml40.xsd")
                    Catch iex As System.Exception
                    End Try

                    If m_sheets.LiveData Then
                        m_livedata = New LiveData
                    End If
                Case KitsSheet.SheetId.LossTesting
                    If m_sheets.LossTesting Then
                        m_losstesting = New LossTesting
                    End If
                Case KitsSheet.SheetId.LabelPrinting
                    If m_sheets.LabelPrinting Then
                        m_labelprinting = New LabelPrinting
                    End If
                Case KitsSheet.SheetId.MeterDump
                    If m_sheets.MeterDump Then
                        m_meterdump = New MeterDump
                    End If
            End Select
        Catch iex As System.Exception
            WelsaNix.General.GerrorMessenger(ModNum, 22, iex.Message)
        Finally
            bSheetExclusive = False
        End Try

        ' prefered settings have to be reloaded to pre-format graphs
        General.m_HC_Data_Changed = True
        General.m_WB_Data_Changed = True
    End Sub

    ''' <summary>
    ''' Opens the template once and copies the sheets chosen in the startup dialog, or all of them
    ''' when bAllSheets is True, then fills the spellings from its "Formulae" sheet. Loss Testing is
    ''' only added right after Live Data, and only if Live Data was registered. All template flags
    ''' are cleared and the template is closed in Finally.
    ''' </summary>
    Public Sub AddKitsSheets(ByVal bAllSheets As Boolean)
        Dim wbTemp As Excel.Workbook = Nothing
        Dim wsTemp As Excel.Worksheet

        Try
            bOpenKitsTemplate = True ' To temporarily disable Windows Closing event for EasyTest
            bSheetExclusive = True
            bIsKITSSupport = True ' To temporarily disable Windows Closing event for EasyTest
            wbTemp = General.KitsApplication.Workbooks.Open(sStyleFile, ReadOnly:=True)
            bIsKITSSupport = False
            If Not wbTemp Is Nothing Then ' only creates tabs if the kits template file can be opened
                'set xmlmaps 
                'create new sheets
                If m_uimanager.bLossTesting Or bAllSheets Then

                    InsertKitsSheet(wbTemp, "Live Data", KitsSheet.SheetId.LiveData)
                    Try
                        ' The map is only added when the bGermanXMLError flag is off and Excel
                        ' reports that arbitrary XML support is available.
                        If Not General.bGermanXMLError Then ' to avoid Excel XML issue
                            If General.KitsApplication.ArbitraryXMLSupportAvailable Then
                                LDxmlMap = General.KitsWorkbook.XmlMaps.Add(WelsaNix.General.KITSAppDocPath & "KitsXml40.xsd")
                            End If
                        End If
                    Catch iex As System.Exception
                        WelsaNix.General.GerrorMessenger(ModNum, 30, iex.Message)
                    End Try

                    If m_sheets.LiveData Then
                        m_livedata = New LiveData
                        ' The Live Data parameters come from the startup dialog when bUseDlgPara
                        ' is set, otherwise from the custom settings.
                        If bUseDlgPara Then
                            m_livedata.GetDlgLDPara()
                        Else
                            m_livedata.GetCustomLDPara()
                        End If
                        InsertKitsSheet(wbTemp, "Loss Testing", KitsSheet.SheetId.LossTesting)
                        If m_sheets.LossTesting Then
                            m_losstesting = New LossTesting
                        End If
                    End If
                End If

                If m_uimanager.bMeterReading Or bAllSheets Then
                    InsertKitsSheet(wbTemp, "Meter Reading", KitsSheet.SheetId.MeterReading)
                    If m_sheets.MeterReading Then
                        m_meterreading = New MeterReading
                    End If

                End If

                If m_uimanager.bDataLogging Or bAllSheets Then
                    InsertKitsSheet(wbTemp, "Data Logging", KitsSheet.SheetId.DataLogging)
                    If m_sheets.DataLogging Then
                        m_datalogging = New DataLogging
                    End If

                End If

                If m_uimanager.bMeterDump Or bAllSheets Then
                    InsertKitsSheet(wbTemp, "Meter Dump", KitsSheet.SheetId.MeterDump)
                    If m_sheets.MeterDump Then
                        m_meterdump = New MeterDump
                    End If
                End If

                If m_uimanager.bLabelPrinting Or bAllSheets Then
                    InsertKitsSheet(wbTemp, "Label Printing", KitsSheet.SheetId.LabelPrinting)
                    If m_sheets.LabelPrinting Then
                        m_labelprinting = New LabelPrinting
                    End If
                End If

                'migrate formulae
                wsTemp = Nothing
                ' Read last, so a missing Formulae sheet throws only after all the chosen sheets
                ' have been inserted.
                wsTemp = wbTemp.Worksheets("Formulae")
                m_hidden.InitSpellings(wsTemp)
            End If

        Catch iex As System.Exception
            WelsaNix.General.GerrorMessenger(ModNum, 23, iex.Message)

        Finally
            'Delete temporary workbook
            If Not wbTemp Is Nothing Then wbTemp.Close(False)
            wbTemp = Nothing
            bOpenKitsTemplate = False
            bIsKITSSupport = False
            bSheetExclusive = False
        End Try

        ' prefered settings have to be reloaded to pre-format graphs
        General.m_HC_Data_Changed = True
        General.m_WB_Data_Changed = True
    End Sub
    ''' <summary>
    ''' Copies the sheet named sName from the template workbook after the last sheet, or adds a
    ''' blank one if the copy failed. It then renames the sheet to the stored name or the localized
    ''' default. The Finally block registers the sheet whenever one exists, even if renaming failed,
    ''' and in that case it is registered under its current name.
    ''' </summary>
    Private Sub InsertKitsSheet(ByVal wb2 As Excel.Workbook, ByVal sName As String, ByVal shtId As KitsSheet.SheetId)
        Dim sShtName As String
        Dim NewSht As Excel.Worksheet = Nothing
        Dim CopySht As Excel.Worksheet = Nothing

        Try
            CopySht = wb2.Worksheets(sName)
        Catch iex As System.Exception
        Finally
            If Not CopySht Is Nothing Then
                ' copy worksheet to kits template
                CopySht.Copy(After:=General.KitsWorkbook.Sheets(General.KitsWorkbook.Sheets.Count))
                NewSht = General.KitsWorkbook.Worksheets(sName)
            End If
        End Try

        Try
            ' Adds a blank sheet when the template has no sheet called sName or the copy failed,
            ' so the role still gets a sheet.
            If NewSht Is Nothing Then NewSht = General.KitsWorkbook.Worksheets.Add(After:=General.KitsWorkbook.Sheets(General.KitsWorkbook.Sheets.Count))
            ' show selected sheets

            NewSht.Visible = Excel.XlSheetVisibility.xlSheetVisible

            'Rename the Sheet
            sShtName = m_hidden.GetVariable(sName)
            If sShtName = "" Then
                sShtName = SetDefaultSheetName(shtId)
            End If
            NewSht.Name = sShtName

        Catch iex As System.Exception
            WelsaNix.General.GerrorMessenger(ModNum, 24, iex.Message)
        Finally
            If Not NewSht Is Nothing Then m_sheets.Add(New KitsSheet(shtId, NewSht.Name))
        End Try

    End Sub
    ''' <summary>
    ''' Hides and then deletes the sheet stored under the key sName, with alerts off. The sheet is
    ''' not unregistered from m_sheets here; RecordCurrentSheet does that later, once it finds the
    ''' sheet is gone.
    ''' </summary>
    Public Sub RemoveKitsSheet_(ByVal sName As String)
        ' Captured before the lookup, so Finally restores the right value even if the lookup
        ' throws.
        Dim currentAlert As Boolean = General.KitsApplication.DisplayAlerts
        Try

            Dim sheetdelete As Excel.Worksheet = General.KitsWorkbook.Worksheets(m_hidden.GetVariable(sName))

            If sheetdelete IsNot Nothing Then
                bSheetExclusive = True
                sheetdelete.Visible = Excel.XlSheetVisibility.xlSheetHidden
                currentAlert = General.KitsApplication.DisplayAlerts
                General.KitsApplication.DisplayAlerts = False
                sheetdelete.Delete()
            End If

        Catch iex As System.Exception

            WelsaNix.General.GerrorMessenger(ModNum, 25, iex.Message)
        Finally
            ' set DisplayAlerts back to original status
            General.KitsApplication.DisplayAlerts = currentAlert
            General.m_WB_Data_Changed = True
            bSheetExclusive = False
        End Try
    End Sub
    ''' <summary>
    ''' Sends a control click to the handler of the given kind. An unknown id does nothing, and for
    ''' New Report the slot is taken from m_currentreport.
    ''' </summary>
    Public Sub Dispatch(ByVal SheetId As KitsSheet.SheetId, ByVal CtrlName As String)


        ' reroutes control clicked to selected class to handle
        Select Case SheetId
            Case KitsSheet.SheetId.LiveData
                m_livedata.Dispatch(CtrlName)
            Case KitsSheet.SheetId.LossTesting
                m_losstesting.Dispatch(CtrlName)
            Case KitsSheet.SheetId.MeterDump
                m_meterdump.Dispatch(CtrlName)
            Case KitsSheet.SheetId.MeterReading
                m_meterreading.Dispatch(CtrlName)
            Case KitsSheet.SheetId.DataLogging
                m_datalogging.Dispatch(CtrlName)
            Case KitsSheet.SheetId.NewReport
                m_newreport(m_currentreport).Dispatch(CtrlName)
            Case KitsSheet.SheetId.LabelPrinting
                m_labelprinting.Dispatch(CtrlName)
        End Select

    End Sub


    ''' <summary>
    ''' Called when another sheet becomes active. If the previously current Kits sheet no longer
    ''' exists, its stored name is cleared (for a report, all its variables are deleted and its slot
    ''' is freed), and its entry is removed, which disposes of its handler. After that the new
    ''' current id is set from sht's name, and the slot from iNum for reports.
    ''' </summary>
    Public Sub RecordCurrentSheet(ByVal sht As Excel.Worksheet, Optional ByVal iNum As Integer = -1)
        Dim iLoop As Integer
        Dim sName As String
        Dim WSCurrent As Excel.Worksheet = Nothing

        sName = m_sheets.SheetName(m_sheets.CurrentSheetId, m_currentreport)

        ' The name is empty when no Kits sheet was current, for example when CurrentSheetId is
        ' still 0.
        If sName <> "" Then
            Try
                WSCurrent = General.KitsWorkbook.Worksheets(sName)
            Catch iex As Runtime.InteropServices.COMException
                ' throws error if previous sheet no longer exists
                If WSCurrent Is Nothing Then
                    Select Case m_sheets.CurrentSheetId
                        Case KitsSheet.SheetId.LossTesting
                            m_hidden.SetVariable("Loss Testing", "")
                        Case KitsSheet.SheetId.LiveData
                            m_hidden.SetVariable("Live Data", "")
                        Case KitsSheet.SheetId.MeterReading
                            m_hidden.SetVariable("Meter Reading", "")
                        Case KitsSheet.SheetId.DataLogging
                            m_hidden.SetVariable("Data Logging", "")
                        Case KitsSheet.SheetId.LabelPrinting
                            m_hidden.SetVariable("Label Printing", "")
                        Case KitsSheet.SheetId.MeterDump
                            m_hidden.SetVariable("Meter Dump", "")
                        Case KitsSheet.SheetId.NewReport
                            m_hidden.DeleteVariable("New Report " & CStr(m_currentreport + 1))
                            m_hidden.DeleteVariable("New Report XML " & CStr(m_currentreport + 1))
                            m_hidden.DeleteVariable("New Report XSD " & CStr(m_currentreport + 1))
                            m_hidden.DeleteVariable("NR Data Layout " & CStr(m_currentreport + 1))
                            m_hidden.DeleteVariable("NR Stats Layout " & CStr(m_currentreport + 1))
                            ' Deletes the five wavelength keys 1 to 5 for the slot, matching the
                            ' five WLSelected entries that AddNewReportSheet can write.
                            For iLoop = 1 To 5
                                m_hidden.DeleteVariable("NR WL Select(" & CStr(iLoop) & ") " & CStr(m_currentreport + 1))
                            Next
                            bNewReport(m_currentreport) = False
                    End Select
                    m_sheets.Remove(m_sheets.CurrentSheetId, m_currentreport)
                End If
            End Try
        End If

        ' If sht is not registered, SheetId reports an error and returns 0, which means no current
        ' Kits sheet.
        m_sheets.CurrentSheetId = m_sheets.SheetId(sht)
        If m_sheets.CurrentSheetId = KitsSheet.SheetId.NewReport Then
            m_currentreport = iNum
        End If
    End Sub

    ''' <summary>
    ''' Stores a new name for the current sheet in both its KitsSheets entry and its Hidden
    ''' variable, but only when it changed. Id 0 (no current sheet) and kinds that are not
    ''' registered are ignored. For reports the slot comes from m_currentreport.
    ''' </summary>
    Public Sub UpdateSheetName(ByVal sName As String, ByVal SheetId As KitsSheet.SheetId)
        Dim Index As Integer

        ' updates sheet name as user may change spelling later
        If SheetId = 0 Then Exit Sub
        Index = m_sheets.IndexOf(SheetId, m_currentreport)
        If Index < 0 Then Exit Sub
        If sName <> m_sheets(Index).Name Then
            m_sheets(Index).Name = sName
            Select Case SheetId
                Case KitsSheet.SheetId.DataLogging
                    m_hidden.SetVariable("Data Logging", sName)
                Case KitsSheet.SheetId.LiveData
                    m_hidden.SetVariable("Live Data", sName)
                Case KitsSheet.SheetId.LossTesting
                    m_hidden.SetVariable("Loss Testing", sName)
                Case KitsSheet.SheetId.MeterDump
                    m_hidden.SetVariable("Meter Dump", sName)
                Case KitsSheet.SheetId.MeterReading
                    m_hidden.SetVariable("Meter Reading", sName)
                Case KitsSheet.SheetId.LabelPrinting
                    m_hidden.SetVariable("Label Printing", sName)
                Case KitsSheet.SheetId.NewReport
                    m_hidden.SetVariable("New Report " & CStr(m_currentreport + 1), sName)
            End Select
        End If
    End Sub
    ''' <summary>
    ''' Returns "" for a slot outside 0 to 5, and also for a slot with no registered report.
    ''' </summary>
    Public Function NewReportName(ByVal iIndex As Integer) As String
        If iIndex < 0 Or iIndex >= 6 Then
            NewReportName = ""
        Else
            NewReportName = m_sheets.SheetName(KitsSheet.SheetId.NewReport, iIndex)
        End If
    End Function

    ''' <summary>
    ''' Returns the lowest free slot. For example, with slots 0 and 1 taken it returns 2. When all
    ''' six are taken it shows a message and returns -1.
    ''' </summary>
    Public Function NextNewReportItem() As Integer
        Dim j As Integer

        For j = 0 To 5
            If Not bNewReport(j) Then
                Return j
            End If
        Next j
        'User only allowed a maximum of six new reports
        MsgBox(WelsaNix.General.KITSMsg.GetString("UIManagerMsg17.Text"), MsgBoxStyle.Exclamation)
        Return -1
    End Function
    Public Sub FormatButtonFont(ByVal oleCmd As Microsoft.Vbe.Interop.Forms.CommandButton)

        'format command button to display two lines of text

        oleCmd.WordWrap = True
        oleCmd.Font.Size = 9
        oleCmd.Font.Italic = False
        oleCmd.Font.Bold = True

    End Sub
    ''' <summary>
    ''' These wrappers pass layout requests to the Live Data handler, so a Live Data sheet must be
    ''' registered before they are called.
    ''' </summary>
    Public Sub GetLiveDataJobLayout(ByRef JobCells As WelsaNix.JobCellsData)
        m_livedata.GetLiveDataJobLayout(JobCells)
    End Sub
    Public Sub GetLiveDataStatLayout(ByRef DataRow As Integer, ByRef StatColumns As WelsaNix.StatColumnsData)
        m_livedata.GetLiveDataStatLayout(DataRow, StatColumns)
    End Sub
    Public Sub GetLiveDataDataLayout(ByRef DataRow As Integer, ByRef DataColumns As WelsaNix.DataColumnsData)
        m_livedata.GetLiveDataDataLayout(DataRow, DataColumns)
    End Sub
    Public Sub GetLiveDataPassFailLayout(ByVal Wavelen As Integer, ByRef PassFailRow As Integer, ByRef PassFailCol As Integer)
        m_livedata.GetLiveDataPassFailLayout(Wavelen, PassFailRow, PassFailCol)
    End Sub
    Public Function CheckDataExist(ByVal MemoryStartIndex As Integer, _
                                     ByVal FibreCount As Integer, _
                                     ByVal FibreStartIndex As Integer, _
                                      ByVal dlSelection As WelsaNix.DownloadSettings) As Integer

        CheckDataExist = m_livedata.CheckDataExist(MemoryStartIndex, FibreCount, FibreStartIndex, dlSelection)

    End Function
    ''' <summary>
    ''' Clicking OK turns the reminder off for the rest of the session, and Cancel keeps it.
    ''' </summary>
    Public Sub PopUpReminder()
        If bReminerPopUp Then
            If MsgBox("Remember to take a Reference Reading before starting Loss Testing." _
                & vbCrLf & vbCrLf _
                & "If you do not wish to see this pop up again, click OK. " _
                & "Otherwise, click Cancel.", MsgBoxStyle.OkCancel) = MsgBoxResult.Ok Then
                bReminerPopUp = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Renames the first sheet, in workbook order, whose name contains "Hidden" to "Unlink", or the
    ''' first whose name contains "Unlink" back to "Hidden", and updates bKITSUnlinked. InStr looks
    ''' for a substring, so a name such as "Hidden2" also matches, and only one sheet changes per
    ''' call.
    ''' </summary>
    Public Sub ToggleHiddenName()
        For Each sht As Excel.Worksheet In General.KitsWorkbook.Sheets
            If InStr(sht.Name, "Hidden") > 0 Then
                sht.Name = "Unlink"
                bKITSUnlinked = True
                Exit Sub
            ElseIf InStr(sht.Name, "Unlink") > 0 Then
                sht.Name = "Hidden"
                bKITSUnlinked = False
                Exit Sub
            End If
        Next
    End Sub

    ''' <summary>
    ''' Sends the button's current caption to Live Data as the control name, then switches the
    ''' caption. If it equals GetSecureDataCapton(True), it becomes GetSecureDataCapton(False); any
    ''' other caption becomes the True caption.
    ''' </summary>
    Public Sub ToggleSecureData(ByRef Ctrl As Microsoft.Office.Core.CommandBarButton)

        'instead of checkbox just toggle the caption
        Dim strCaption As String
        Dispatch(KitsSheet.SheetId.LiveData, Ctrl.Caption)

        strCaption = m_livedata.GetSecureDataCapton(True)
        If (Ctrl.Caption = strCaption) Then
            Ctrl.Caption = m_livedata.GetSecureDataCapton(False)
        Else
            Ctrl.Caption = strCaption
        End If

    End Sub
    Public Function GetKITSLinkCapton(ByRef iLink As Integer) As String
        GetKITSLinkCapton = m_livedata.GetKITSLinkCapton(iLink)
    End Function
    ''' <summary>
    ''' Returns True when there is no Live Data handler, so the serial number check only applies to
    ''' workbooks that have Live Data.
    ''' </summary>
    Public Function ValidMeterSNToConnect() As Boolean
        If m_livedata Is Nothing Then
            Return True
        End If
        Return m_livedata.ValidMeterSNToConnect()
    End Function
    Public Function ConfirmKITSUnlik() As Boolean
        Return m_livedata.ConfirmKITSUnlik()
    End Function
    ''' <summary>
    ''' Reports meter connection errors. Codes 1 and 2 add a resource message to sErrorMsg, code 7
    ''' shows the Warning2ndWorkbook message box, and any other code passes sErrorMsg through
    ''' unchanged. It loads the resource manager if needed and swallows its own exceptions.
    ''' </summary>
    Public Sub ConnectError(ByVal ModNum As Integer, ByVal iError As Integer, Optional ByVal sErrorMsg As String = "")
        Try
            If WelsaNix.General.KITSMsg Is Nothing Then WelsaNix.General.KITSMsg = New ResourceManager(GetType(WelsaNix.ctlSollemexToolbar))

            Select Case iError

                Case 1  'Connect failed.
                    WelsaNix.General.GerrorMessenger(ModNum, 1, WelsaNix.General.KITSMsg.GetString("UIManagerMsg12.Text") & vbLf & sErrorMsg)
                Case 2  'Incorrect type of meter connected
                    WelsaNix.General.GerrorMessenger(ModNum, 2, sErrorMsg & vbLf & vbLf & WelsaNix.General.KITSMsg.GetString("CultureError1.Text"))
                Case 7  'timeout
                    MsgBox(WelsaNix.General.KITSMsg.GetString("Warning2ndWorkbook.Text"), MsgBoxStyle.Information, General.m_ProgName & " " & WelsaNix.General.KITSMsg.GetString("WarningText.Text"))
                Case Else
                    WelsaNix.General.GerrorMessenger(ModNum, iError, sErrorMsg)

            End Select
        Catch iex As System.Exception
        End Try
    End Sub

    ''' <summary>
    ''' Only the current sheet's handler is asked to release its events, and only when that sheet is
    ''' Meter Reading or Data Logging.
    ''' </summary>
    Public Sub DisposeOfCEvents()

        Try

            If m_sheets Is Nothing Then Exit Sub
            Select Case m_sheets.CurrentSheetId
                Case KitsSheet.SheetId.MeterReading
                    m_meterreading.DisposeOfCEvents()
                Case KitsSheet.SheetId.DataLogging
                    m_datalogging.DisposeOfCEvents()
            End Select

        Catch iex As System.Exception
        End Try

    End Sub
    ''' <summary>
    ''' Creates fresh shared objects and sheet list, and marks all six report slots as free.
    ''' m_hidden, m_tester, m_SecureData and the sheet handlers are left alone. Errors are reported
    ''' with code 26.
    ''' </summary>
    Public Sub KITSWorkBookInitiate()

        Try
            If WelsaNix.General.KITSMsg Is Nothing Then WelsaNix.General.KITSMsg = New ResourceManager(GetType(WelsaNix.ctlSollemexToolbar))
            f = New GlobalSupport
            m_sheets = New KitsSheets
            m_Prefs = New WelsaNix.PreferenceSettings
            m_CableDetails = New WelsaNix.CableDetailSettings
            m_Settings = New WelsaNix.LossTestingSettings
            m_tbMan = New ToolbarManager
            m_uimanager = New UIManager
            Dim iLoop As Integer
            For iLoop = 0 To 5
                bNewReport(iLoop) = False
            Next

        Catch iex As System.Exception
            WelsaNix.General.GerrorMessenger(ModNum, 26, iex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Releases the shared objects, disposes of the meter connection and the Hidden handler, then
    ''' unregisters every sheet kind, which disposes of each registered handler. Kinds that are not
    ''' registered are skipped, because Remove returns early for them.
    ''' </summary>
    Public Sub KITSFinalize()

        Try

            f = Nothing
            WelsaNix.General.KITSMsg = Nothing
            m_Prefs = Nothing
            m_CableDetails = Nothing
            m_Settings = Nothing
            m_tbMan = Nothing
            m_uimanager = Nothing
            ' The tester is only asked to dispose of its meter when both it and its meter exist.
            If m_tester IsNot Nothing AndAlso m_tester.netMeter IsNot Nothing Then m_tester.DisposenetMeter()
            m_tester = Nothing
            LDxmlMap = Nothing
            JobDetailInfo = Nothing
            LTWLDisplay = Nothing
            General.m_OutputDiag = Nothing
            m_SecureData = Nothing

            If Not m_hidden Is Nothing Then
                m_hidden.Dispose()
                m_hidden = Nothing
            End If


            If Not m_sheets Is Nothing Then
                'Custom remove deallocates created objects
                m_sheets.Remove(KitsSheet.SheetId.LossTesting)
                m_sheets.Remove(KitsSheet.SheetId.LiveData)
                m_sheets.Remove(KitsSheet.SheetId.DataLogging)
                m_sheets.Remove(KitsSheet.SheetId.LabelPrinting)
                m_sheets.Remove(KitsSheet.SheetId.MeterReading)
                m_sheets.Remove(KitsSheet.SheetId.MeterDump)
                ' Each report slot that is marked as taken is removed in its own guarded block, so
                ' a failure there still lets m_sheets be cleared below.
                Try
                    Dim item As Integer
                    For item = 0 To 5
                        If bNewReport(item) Then
                            m_sheets.Remove(KitsSheet.SheetId.NewReport, item)
                        End If
                    Next item
                Catch iex As System.Exception
                End Try
                m_sheets = Nothing
            End If

        Catch iex As System.Exception
            WelsaNix.General.GerrorMessenger(ModNum, 27, iex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Record of one registered sheet. For New Report entries, the constructor takes the slot and
    ''' reads the XML and XSD names from Hidden, so m_hidden must exist before it runs. For other
    ''' kinds Num stays 0 and Xml and Xsd stay Nothing.
    ''' </summary>
    Public Class KitsSheet

        ''' <summary>
        ''' Values start at 1. A CurrentSheetId of 0 means no Kits sheet is current, and
        ''' UpdateSheetName checks for it.
        ''' </summary>
        Public Enum SheetId
            LossTesting = 1
            LiveData = 2
            MeterReading = 3
            DataLogging = 4
            LabelPrinting = 5
            MeterDump = 6
            NewReport = 7
        End Enum

        'items to place into kitssheets
        Public Id As SheetId
        Public Name As String
        Public Num As Integer
        Public Xml As String
        Public Xsd As String

        Public Sub New(ByVal eId As SheetId, ByVal sName As String, Optional ByVal iNum As Integer = -1)
            Id = eId
            Name = sName
            If eId = SheetId.NewReport Then
                Num = iNum
                Xml = m_hidden.GetVariable("New Report XML " & CStr(iNum + 1))
                Xsd = m_hidden.GetVariable("New Report XSD " & CStr(iNum + 1))
            End If

        End Sub
    End Class

    ''' <summary>
    ''' List of the registered sheets, with one flag per single-instance kind and a count of New
    ''' Reports, all kept up to date by Add and Remove. The handler objects in the module are
    ''' created and disposed of according to these flags.
    ''' </summary>
    Public Class KitsSheets
        Inherits CollectionBase

        Private bLT As Boolean = False
        Private bLD As Boolean = False
        Private bDL As Boolean = False
        Private bLP As Boolean = False
        Private bMR As Boolean = False
        Private bMD As Boolean = False
        Private iNR As Integer = 0
        Public CurrentSheetId As KitsSheet.SheetId = 0

        Public Sub New()
            List.Clear()
        End Sub

        ''' <summary>
        ''' Adds an entry and sets its kind flag, or raises the report count, then returns the list
        ''' index. If the name is Nothing or the id is unknown, it reports an error and returns -1
        ''' without changing anything. Duplicates are accepted: two Live Data entries set bLD once,
        ''' and removing either one clears it.
        ''' </summary>
        Public Shadows Function Add(ByVal Sht As KitsSheet) As Integer
            Dim Kit As KitsSheet

            Kit = CType(Sht, KitsSheet)

            If Kit.Name Is Nothing Then
                WelsaNix.General.GerrorMessenger(ModNum, 28, WelsaNix.General.KITSMsg.GetString("UIManagerMsg23.Text"))
                Return -1
            End If

            Select Case Kit.Id
                Case KitsSheet.SheetId.LossTesting
                    ' Registering Loss Testing also sets the Live Data flag, so LiveData can be
                    ' True even when no Live Data entry is in the list.
                    bLT = True
                    bLD = True
                Case KitsSheet.SheetId.DataLogging
                    bDL = True
                Case KitsSheet.SheetId.LabelPrinting
                    bLP = True
                Case KitsSheet.SheetId.MeterReading
                    bMR = True
                Case KitsSheet.SheetId.LiveData
                    bLD = True
                Case KitsSheet.SheetId.MeterDump
                    bMD = True
                Case KitsSheet.SheetId.NewReport
                    iNR = iNR + 1
                Case Else
                    WelsaNix.General.GerrorMessenger(ModNum, 29, WelsaNix.General.KITSMsg.GetString("UIManagerMsg24.Text") & " " & CInt(Kit.Id))
                    Return -1
            End Select

            Kit = Nothing

            Add = List.Add(Sht)
        End Function

        ''' <summary>
        ''' Removes the first matching entry, clears its flag or lowers the count, and disposes of
        ''' the module handler for that kind. For reports, iNum must be the slot, because it indexes
        ''' m_newreport. The flag is cleared before Dispose; if Dispose throws, the entry stays in
        ''' the list and the error is reported.
        ''' </summary>
        Public Sub Remove(ByVal ShtId As KitsSheet.SheetId, Optional ByVal iNum As Integer = -1)
            Dim Index As Integer = IndexOf(ShtId, iNum)

            If Index < 0 Then Exit Sub

            Try
                Select Case ShtId
                    Case KitsSheet.SheetId.LossTesting
                        bLT = False
                        m_losstesting.Dispose()
                        m_losstesting = Nothing
                    Case KitsSheet.SheetId.LiveData
                        bLD = False
                        m_livedata.Dispose()
                        m_livedata = Nothing

                    Case KitsSheet.SheetId.DataLogging
                        bDL = False
                        m_datalogging.Dispose()
                        m_datalogging = Nothing

                    Case KitsSheet.SheetId.LabelPrinting
                        bLP = False
                        m_labelprinting.Dispose()
                        m_labelprinting = Nothing
                    Case KitsSheet.SheetId.MeterReading
                        bMR = False
                        m_meterreading.Dispose()
                        m_meterreading = Nothing
                    Case KitsSheet.SheetId.MeterDump
                        bMD = False
                        m_meterdump.Dispose()
                        m_meterdump = Nothing
                    Case KitsSheet.SheetId.NewReport
                        iNR = iNR - 1
                        m_newreport(iNum).Dispose()
                        m_newreport(iNum) = Nothing
                End Select

                List.RemoveAt(Index)

            Catch iex As System.Exception
                WelsaNix.General.GerrorMessenger(ModNum, 1, iex.Message)
            End Try

        End Sub

        Public ReadOnly Property LossTesting() As Boolean
            Get
                LossTesting = bLT
            End Get
        End Property

        Public ReadOnly Property LiveData() As Boolean
            Get
                LiveData = bLD
            End Get
        End Property

        Public ReadOnly Property DataLogging() As Boolean
            Get
                DataLogging = bDL
            End Get
        End Property

        Public ReadOnly Property LabelPrinting() As Boolean
            Get
                LabelPrinting = bLP
            End Get
        End Property

        Public ReadOnly Property MeterReading() As Boolean
            Get
                MeterReading = bMR
            End Get
        End Property
        Public ReadOnly Property MeterDump() As Boolean
            Get
                MeterDump = bMD
            End Get
        End Property

        Public ReadOnly Property NewReport() As Integer
            Get
                NewReport = iNR
            End Get
        End Property

        ''' <summary>
        ''' Typed access by list position, as UpdateSheetName uses it after IndexOf.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal index As Integer) As KitsSheet
            Get
                Item = CType(List(index), KitsSheet)
            End Get
        End Property

        ''' <summary>
        ''' Returns the list index of the first entry of the given kind, or -1. iNum is only
        ''' compared for New Reports, so a report lookup with the default of -1 finds nothing.
        ''' </summary>
        Public Function IndexOf(ByVal Id As KitsSheet.SheetId, Optional ByVal iNum As Integer = -1) As Integer
            Dim s As KitsSheet

            IndexOf = -1

            Try
                For Each s In List
                    If s.Id = Id Then
                        If Id <> KitsSheet.SheetId.NewReport Then
                            IndexOf = List.IndexOf(s)
                            Exit Function
                        Else
                            If s.Num = iNum Then
                                IndexOf = List.IndexOf(s)
                                Exit Function
                            End If
                        End If
                    End If
                Next s
            Catch iex As System.Exception
                WelsaNix.General.GerrorMessenger(ModNum, 2, iex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Same matching as IndexOf, but returns the stored name, or "" when no entry matches.
        ''' </summary>
        Public Function SheetName(ByVal Id As KitsSheet.SheetId, Optional ByVal iNum As Integer = -1) As String
            Dim s As KitsSheet

            SheetName = ""
            Try
                For Each s In List
                    If s.Id = Id Then
                        If Id <> KitsSheet.SheetId.NewReport Then
                            Return s.Name
                        Else
                            If s.Num = iNum Then
                                Return s.Name
                            End If
                        End If
                    End If
                Next s
            Catch iex As System.Exception
                WelsaNix.General.GerrorMessenger(ModNum, 3, iex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Finds the kind by comparing the worksheet's name with the stored names. With no match it
        ''' reports FileError2 and returns Nothing, which for this enum is 0, meaning no current
        ''' sheet.
        ''' </summary>
        Public Function SheetId(ByVal Sheet As Excel.Worksheet) As KitsSheet.SheetId
            Dim ss As KitsSheet
            Dim sName As String

            sName = Sheet.Name

            For Each ss In List
                If ss.Name = sName Then
                    Return ss.Id
                End If
            Next ss

            WelsaNix.General.GerrorMessenger(ModNum, 4, WelsaNix.General.KITSMsg.GetString("FileError2.Text") & " " & Sheet.Name)
            Return Nothing

        End Function
    End Class
End Module
End Namespace
