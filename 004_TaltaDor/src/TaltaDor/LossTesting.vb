' Runs a loss testing worksheet in an Excel workbook by handling its sheet events and its custom
' toolbar. On activation it initialises once (section ranges, the wavelength pair, the first
' measurement row and section visibility), then rebuilds the toolbar and has the LossTestingCells
' helper reload job details, pass/fail parameters, summary data and test data. Activation, change,
' selection and double-click events all pass through Dispatch, which either reopens the wavelength
' setup or warns against editing job or measurement cells. The DoNotRespond flag is raised around
' these dispatches and most of activation, so cell writes made by the code do not re-enter the
' handlers.
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports Excel = Microsoft.Office.Interop.Excel
Imports Office = Microsoft.Office.Core

Namespace TaltaDor
Public Class LossTesting
    ''' <summary>
    ''' Module number passed to GerrorMessenger together with a site index from 1 to 12, so each
    ''' reported error identifies this class and the catch block that raised it.
    ''' </summary>
    Private Const ModNum As Integer = 60

    '***--- Some CONSTANTS ---***

#Const NoDetachForm = False

    ''' <summary>
    ''' Within the measurement rows, Dispatch warns only for columns below 32; column 32 and beyond
    ''' can be edited without a warning.
    ''' </summary>
    Private Const conDataColumns As Integer = 32

    ''' <summary>
    ''' Fixed row blocks whose entire rows are hidden or shown as whole units by ShowFormulaSection
    ''' and the ShowHide methods.
    ''' </summary>
    Private Const ProjExtProjectRows As String = "A4:A10"
    Private Const CableDetailRows As String = "A13:A16"
    Private Const FormulaRows As String = "A18:A23"

    ''' <summary>
    ''' Re-entry guard: while True, the Change, SelectionChange and BeforeDoubleClick handlers
    ''' return at once.
    ''' </summary>
    Private DoNotRespond As Boolean = False


    'Job Information and Formula Sections
    Private bExtProject As Boolean
    ''' <summary>
    ''' Visibility flags for the three row blocks. InitialiseMe seeds them from preferences, the
    ''' ShowHide methods flip them, and CreateSollemexBar picks each menu item's text from them.
    ''' </summary>
    Private bCableDetails As Boolean
    Private bFormulaSection As Boolean

    Private objRangeExtProject As Excel.Range
    Private objRangeCableData As Excel.Range
    Private objRangeFormula As Excel.Range

    'Loss Testing Cell Locations
    Friend m_LossTestingCells As LossTestingCells


    ''' <summary>
    ''' Localised string source; its strings serve both as displayed toolbar and menu text and as
    ''' the keys that Dispatch(String) matches.
    ''' </summary>
    Private ctlToolbar As Resources.ResourceManager


    ''' <summary>
    ''' Set only after InitialiseMe has run in DoActivate; until then the sheet event handlers
    ''' ignore all input.
    ''' </summary>
    Private m_Initialised As Boolean
    ''' <summary>
    ''' First measurement row, returned by LTInitialise. Dispatch treats FibreCount rows from here
    ''' as measurement rows, e.g. m_MeasRow 30 with 12 fibres covers rows 30 to 41.
    ''' </summary>
    Protected m_MeasRow As Integer

    '*** Sheet Variables and Events ***

    Private WithEvents mysheet As Excel.Worksheet

    ''' <summary>
    ''' bDoActivateIsDone is set whenever DoActivate returns, including its early returns, but not
    ''' when the version check fails.
    ''' </summary>
    Private Sub mysheet_Activate() Handles mysheet.Activate
        If Not ThisWorkbook.m_hidden.CheckWorkbookVersion Then Return

        Me.DoActivate()
        ThisWorkbook.bDoActivateIsDone = True
    End Sub

    Public Sub DoActivate()
        Dim frm As WelsaNix.frmProgress = Nothing

        ' While the workbook holds a sheet exclusively, activation does nothing, not even the
        ' protection or screen changes below.
        If ThisWorkbook.bSheetExclusive Then Return

        KitsApplication.ScreenUpdating = False
#If NoDetachForm = False Then
        ' Excel's Protect(Password, DrawingObjects, Contents, Scenarios, UserInterfaceOnly):
        ' drawing and contents are left unprotected here so the code can write cells, and the
        ' Finally block protects them again.
        mysheet.Protect(, False, False, True, True)
#End If
        Try
            frm = New WelsaNix.frmProgress
            ' Four steps, matching the four increments made below.
            frm.Maximum = 4
            frm.Show()
            ' Lets the progress form paint before the long-running work starts.
            Application.DoEvents()

            ' Initialisation runs once per instance, not on every activation.
            If Not m_Initialised Then
                Me.InitialiseMe()
                m_Initialised = True
            End If

            ThisWorkbook.RecordCurrentSheet(Me.mysheet, -1)

            ' Without a LiveData sheet in the registry the user is told and nothing is loaded; the
            ' Finally block still disposes the form, restores screen updating and protects the
            ' sheet again.
            If ThisWorkbook.m_sheets.IndexOf(ThisWorkbook.KitsSheet.SheetId.LiveData, -1) < 0 Then
                MsgBox(WelsaNix.General.KITSMsg.GetString("SheetName1.Text") & " " & WelsaNix.General.KITSMsg.GetString("UIManagerMsg15.Text") & WelsaNix.General.KITSMsg.GetString("SheetName2.Text"))

                Return
            End If
            ' Raised before any cell writes so that Change events from them are ignored; the
            ' Finally block lowers it again.
            DoNotRespond = True

            'Create the commandbar and the menus etc
            Me.CreateSollemexBar()

            ' Applies the three visibility flags before data is laid out.
            Me.ShowFormulaSection()

            ' Sorts out passfail labels and wavelengths note this must be before makeloss test section
            m_LossTestingCells.LoadLDJobDetails()
            m_LossTestingCells.LoadTestParameters(ctlToolbar)
            ' Parameter slots 0 and 1 get the first and second wavelength of the shared display
            ' pair.
            m_LossTestingCells.LoadPassFailParameter(0, ThisWorkbook.LTWLDisplay.iWavelen1)
            m_LossTestingCells.LoadPassFailParameter(1, ThisWorkbook.LTWLDisplay.iWavelen2)

            frm.Value += 1
            Application.DoEvents()


            ' Order kept here: summary range, then summary data, then test data for both
            ' wavelengths, and last the pass/fail formula.
            m_LossTestingCells.UpdateSummaryDataRange
            frm.Value += 1
            Application.DoEvents()

            m_LossTestingCells.UpdateSummaryData
            frm.Value += 1
            Application.DoEvents()

            m_LossTestingCells.UpdateTestData(ThisWorkbook.LTWLDisplay.iWavelen1, ThisWorkbook.LTWLDisplay.iWavelen2)

            frm.Value += 1
            Application.DoEvents()
            m_LossTestingCells.UpdatePassFailFormula(ThisWorkbook.LTWLDisplay.iWavelen1, ThisWorkbook.LTWLDisplay.iWavelen2)
        Catch ex As Exception
            WelsaNix.General.GerrorMessenger(ModNum, 1, ex.Message)
        Finally
            ' Always runs, so the sheet ends up protected and screen updating restored even after
            ' an error or early return.
            frm.Dispose()
            DoNotRespond = False
            KitsApplication.ScreenUpdating = True
#If NoDetachForm = False Then
            mysheet.Protect(, True, True, True, True)
#End If
        End Try
    End Sub

    ''' <summary>
    ''' Setting Cancel stops Excel's own in-cell editing, so a double-click only dispatches.
    ''' </summary>
    Private Sub mysheet_BeforeDoubleClick(ByVal Target As Microsoft.Office.Interop.Excel.Range, ByRef Cancel As Boolean) Handles mysheet.BeforeDoubleClick
        If DoNotRespond Then Return
        If Not m_Initialised Then Return
        If Not ThisWorkbook.m_hidden.CheckWorkbookVersion Then Return

        ' As in SelectionChange: the cells Dispatch writes raise no further dispatch.
        DoNotRespond = True
        Dispatch(Target)
        DoNotRespond = False

        Cancel = True
    End Sub

    ''' <summary>
    ''' Gated by the same three checks as the other input handlers; a change made while DoNotRespond
    ''' is set is not examined at all.
    ''' </summary>
    Private Sub mysheet_Change(ByVal Target As Microsoft.Office.Interop.Excel.Range) Handles mysheet.Change
        If DoNotRespond Then Return
        If Not ThisWorkbook.m_hidden.CheckWorkbookVersion Then Return
        If Not m_Initialised Then Return

        DoNotRespond = True
        Dispatch(Target)
        DoNotRespond = False
    End Sub

    ''' <summary>
    ''' Writes the sheet's current tab name back into the workbook's sheet registry when the user
    ''' leaves it, unless the sheet is exclusive or a template is being opened.
    ''' </summary>
    Private Sub mysheet_Deactivate() Handles mysheet.Deactivate
        If ThisWorkbook.bSheetExclusive Then Return
        If ThisWorkbook.bOpenKitsTemplate Then Return
        If Not ThisWorkbook.m_hidden.CheckWorkbookVersion Then Return

        ThisWorkbook.UpdateSheetName(mysheet.Name, ThisWorkbook.KitsSheet.SheetId.LossTesting)
    End Sub

    ''' <summary>
    ''' Selecting a cell is enough to dispatch: selecting a pass/fail parameter cell opens the
    ''' wavelength setup, and selecting a job or measurement cell shows the editing warning.
    ''' </summary>
    Private Sub mysheet_SelectionChange(ByVal Target As Microsoft.Office.Interop.Excel.Range) Handles mysheet.SelectionChange
        If DoNotRespond Then Return
        If Not m_Initialised Then Return
        If Not ThisWorkbook.m_hidden.CheckWorkbookVersion Then Return

        DoNotRespond = True
        Me.Dispatch(Target)
        DoNotRespond = False
    End Sub

    Private Sub InitialiseMe()
        Try
            'N.b So that we do not lay forms that formulas of re-laid etc ONLY do once on th first
            If mysheet.Range("K2").Value <> General.m_PID Then
                ' The sheet may still be protected here, so it is unprotected before K2 is
                ' stamped.
                mysheet.Unprotect()
                mysheet.Range("K2").Value = General.m_PID
            End If

            ' Stored in the shared LTWLDisplay so DoActivate, Dispatch and LTUpdateParaAndData all
            ' work from the same pair.
            ThisWorkbook.LTWLDisplay.iWavelen1 = CInt(ThisWorkbook.m_hidden.GetVariable0("Loss Testing Wavelength 1", 0))
            ThisWorkbook.LTWLDisplay.iWavelen2 = CInt(ThisWorkbook.m_hidden.GetVariable0("Loss Testing Wavelength 2", 1))

            ' Setup the Ranges for the different sections
            objRangeExtProject = mysheet.Range(ProjExtProjectRows)
            objRangeCableData = mysheet.Range(CableDetailRows)
            objRangeFormula = mysheet.Range(FormulaRows)

            ' The helper reports where measurement rows begin; Dispatch relies on this for its
            ' protected-range test.
            m_MeasRow = m_LossTestingCells.LTInitialise()

            ' Preferences are read only on first activation; afterwards the ShowHide methods
            ' change only these fields.
            Me.bExtProject = ThisWorkbook.m_Prefs.ShowProjectSection
            Me.bCableDetails = ThisWorkbook.m_Prefs.ShowCableDetails
            Me.bFormulaSection = ThisWorkbook.m_Prefs.ShowFormulaSection



        Catch ex As Exception
            WelsaNix.General.GerrorMessenger(ModNum, 2, ex.Message)
        Finally

        End Try
    End Sub

    Public Sub ReloadSollemexbar()
        CreateSollemexBar()
    End Sub

    ''' <summary>
    ''' Rebuilds this sheet's toolbar. Each item is added in its own Try, so one failing item is
    ''' reported and the others are still added; the outer catch (site 10) covers the rest.
    ''' </summary>
    Private Sub CreateSollemexBar()
        Dim sCmdBarText As String = ""
        Dim sCmdBarTipText As String = ""
        Dim iSheetIndex As Integer
        Dim oWbkcmdBar As Office.CommandBar
        Dim oMenuPopup As Office.CommandBarPopup

        ' This sheet's registry index; it is passed with every bar, button and menu item that is
        ' added.
        iSheetIndex = ThisWorkbook.m_sheets.IndexOf(ThisWorkbook.KitsSheet.SheetId.LossTesting, -1)

        'Create sollemex bars
        Try
            'Recreate all sollemex commandbars
            Try
                ThisWorkbook.m_tbMan.AddSollemexBars(iSheetIndex)
            Catch ex As ArgumentOutOfRangeException
                WelsaNix.General.GerrorMessenger(ModNum, 3, ex.Message)
            End Try
            'Do the toolbar

            oWbkcmdBar = KitsApplication.CommandBars(General.TOOLBAR_NAME)
            ' With no toolbar of that name, the bar is left as it is and nothing is added.
            If oWbkcmdBar Is Nothing Then
                Return
            End If

            'First clear the sollemexbar of buttons
            ThisWorkbook.m_tbMan.ClearSollemexbar()
            Try
                'Add buttons to the commandbar
                ThisWorkbook.m_tbMan.GetConnectNameTip(sCmdBarText, sCmdBarTipText)
                ThisWorkbook.m_tbMan.AddButtonToBar(oWbkcmdBar, sCmdBarText, 13, sCmdBarTipText, 64, iSheetIndex)
            Catch ex As Exception
                WelsaNix.General.GerrorMessenger(ModNum, 4, ex.Message)
            End Try

            Try
                sCmdBarText = ctlToolbar.GetString("LossTestingToolbarButton5.Text")
                sCmdBarTipText = ctlToolbar.GetString("LossTestingToolbarButton5.ToolTipText")
                oMenuPopup = ThisWorkbook.m_tbMan.AddMenuToBar(oWbkcmdBar, sCmdBarText, sCmdBarTipText)

                'Add buttons to the commandbar
                Try
                    ' With the section shown the item takes the even-numbered string, otherwise
                    ' the odd one. The ShowHide methods set sMenuItemText by the same rule after
                    ' toggling, and Dispatch(String) sends both strings to the same toggle.
                    If bExtProject Then
                        sCmdBarText = ctlToolbar.GetString("ShowHideMenu2.Text")
                    Else
                        sCmdBarText = ctlToolbar.GetString("ShowHideMenu1.Text")
                    End If
                    ThisWorkbook.m_tbMan.AddItemToMenu(oMenuPopup, sCmdBarText, 37, 183, iSheetIndex, True)
                Catch ex As Exception
                    WelsaNix.General.GerrorMessenger(ModNum, 5, ex.Message)
                End Try

                'Add buttons to the commandbar
                Try
                    If bCableDetails Then
                        sCmdBarText = ctlToolbar.GetString("ShowHideMenu4.Text")
                    Else
                        sCmdBarText = ctlToolbar.GetString("ShowHideMenu3.Text")
                    End If
                    ThisWorkbook.m_tbMan.AddItemToMenu(oMenuPopup, sCmdBarText, 38, 183, iSheetIndex, False)
                Catch ex As Exception
                    WelsaNix.General.GerrorMessenger(ModNum, 6, ex.Message)
                End Try

                'Add buttons to the commandbar
                Try
                    If bFormulaSection Then
                        sCmdBarText = ctlToolbar.GetString("ShowHideMenu6.Text")
                    Else
                        sCmdBarText = ctlToolbar.GetString("ShowHideMenu5.Text")
                    End If
                    ThisWorkbook.m_tbMan.AddItemToMenu(oMenuPopup, sCmdBarText, 39, 183, iSheetIndex, False)
                Catch ex As Exception
                    WelsaNix.General.GerrorMessenger(ModNum, 7, ex.Message)
                End Try
            Catch ex As Exception
                WelsaNix.General.GerrorMessenger(ModNum, 8, ex.Message)
            End Try

            Try
                'Add buttons to the commandbar
                ThisWorkbook.m_tbMan.GetJumpNameTip(sCmdBarText, sCmdBarTipText)
                ThisWorkbook.m_tbMan.AddButtonToBar(oWbkcmdBar, sCmdBarText, 1, sCmdBarTipText, 983, iSheetIndex)
            Catch ex As Exception
                WelsaNix.General.GerrorMessenger(ModNum, 9, ex.Message)
            End Try
            Application.DoEvents()
        Catch ex As Exception
            WelsaNix.General.GerrorMessenger(ModNum, 10, ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Classifies the cell via the helper. Pass/fail parameter cells reopen the wavelength setup,
    ''' job detail cells warn, and any other cell warns only when it falls in the measurement block.
    ''' </summary>
    Private Sub Dispatch(Target As Excel.Range)

        Select Case m_LossTestingCells.CellTypeCheck(Target)
            Case LTCell.PassFailPara1, LTCell.PassFailPara2
                LTUpdateParaAndData()
            Case LTCell.JobDetailCell
                MsgBox(ctlToolbar.GetString("EditingWarning1.Text"))
                Return
            Case Else
                ' For a multi-cell range Row and Column give its top-left cell. E.g. with
                ' m_MeasRow 30 and 12 fibres, row 35 column 5 warns, while row 42 or column 32
                ' passes silently.
                If Target.Row >= m_MeasRow And Target.Row < m_MeasRow + ThisWorkbook.m_CableDetails.FibreCount And Target.Column < conDataColumns Then
                    MsgBox(ctlToolbar.GetString("EditingWarning1.Text"))
                    Return
                End If
        End Select

    End Sub

    ''' <summary>
    ''' If the dialog is cancelled the sheet is left untouched. On OK both pass/fail parameters, the
    ''' test data and the formula are reloaded from the LTWLDisplay pair in the same order
    ''' DoActivate uses.
    ''' </summary>
    Public Sub LTUpdateParaAndData()

        If ThisWorkbook.m_uimanager.DoLTSelectWLSetup(ThisWorkbook.LTWLDisplay.iWavelen1, ThisWorkbook.LTWLDisplay.iWavelen2) <> Windows.Forms.DialogResult.OK Then
            ' Do NOT make ANY changes to the sheets
            Return
        End If

        m_LossTestingCells.LoadPassFailParameter(0, ThisWorkbook.LTWLDisplay.iWavelen1)
        m_LossTestingCells.LoadPassFailParameter(1, ThisWorkbook.LTWLDisplay.iWavelen2)

        m_LossTestingCells.UpdateTestData(ThisWorkbook.LTWLDisplay.iWavelen1, ThisWorkbook.LTWLDisplay.iWavelen2)
        m_LossTestingCells.UpdatePassFailFormula(ThisWorkbook.LTWLDisplay.iWavelen1, ThisWorkbook.LTWLDisplay.iWavelen2)
    End Sub



    Private Sub ShowFormulaSection()
        Try
            ' Drawing and contents are unprotected while rows are hidden or shown; the last line
            ' of the Try protects them again with interface-only protection.
            mysheet.Protect(, False, False, False)
            '-- Job Info
            If bExtProject Then
                KitsApplication.Range(ProjExtProjectRows).EntireRow.Hidden = False
            Else
                KitsApplication.Range(ProjExtProjectRows).EntireRow.Hidden = True
            End If

            '-- Cable Details
            If bCableDetails Then
                KitsApplication.Range(CableDetailRows).EntireRow.Hidden = False
            Else
                KitsApplication.Range(CableDetailRows).EntireRow.Hidden = True
            End If

            '-- Formulae
            If bFormulaSection Then
                KitsApplication.Range(FormulaRows).EntireRow.Hidden = False
            Else
                KitsApplication.Range(FormulaRows).EntireRow.Hidden = True
            End If
            mysheet.Protect(, True, True, True, True)
        Catch ex As Exception
            WelsaNix.General.GerrorMessenger(ModNum, 11, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Flips the flag, hides or shows the rows, and leaves the label the menu item should now show
    ''' in sMenuItemText for the toolbar manager.
    ''' </summary>
    Private Sub ShowHideJobDetails()
        If bExtProject Then
            bExtProject = False
            KitsApplication.Range(ProjExtProjectRows).EntireRow.Hidden = True
            ThisWorkbook.m_tbMan.sMenuItemText = ctlToolbar.GetString("ShowHideMenu1.Text")
        Else
            bExtProject = True
            KitsApplication.Range(ProjExtProjectRows).EntireRow.Hidden = False
            ThisWorkbook.m_tbMan.sMenuItemText = ctlToolbar.GetString("ShowHideMenu2.Text")
        End If
    End Sub

    ''' <summary>
    ''' Same toggle pattern as ShowHideJobDetails, applied to the cable detail rows and
    ''' ShowHideMenu3 and 4.
    ''' </summary>
    Private Sub ShowHideCableDetails()
        If bCableDetails Then
            bCableDetails = False
            KitsApplication.Range(CableDetailRows).EntireRow.Hidden = True
            ThisWorkbook.m_tbMan.sMenuItemText = ctlToolbar.GetString("ShowHideMenu3.Text")
        Else
            bCableDetails = True
            KitsApplication.Range(CableDetailRows).EntireRow.Hidden = False
            ThisWorkbook.m_tbMan.sMenuItemText = ctlToolbar.GetString("ShowHideMenu4.Text")
        End If
    End Sub

    ''' <summary>
    ''' Same toggle pattern, applied to the formula rows and ShowHideMenu5 and 6.
    ''' </summary>
    Private Sub ShowHideFormulaSection()
        If bFormulaSection Then
            bFormulaSection = False
            KitsApplication.Range(FormulaRows).EntireRow.Hidden = True
            ThisWorkbook.m_tbMan.sMenuItemText = ctlToolbar.GetString("ShowHideMenu5.Text")
        Else
            bFormulaSection = True
            KitsApplication.Range(FormulaRows).EntireRow.Hidden = False
            ThisWorkbook.m_tbMan.sMenuItemText = ctlToolbar.GetString("ShowHideMenu6.Text")
        End If
    End Sub

    Public Sub Dispatch(ByVal CtrlName As String)
        'Handles the custom toolbar button events from frmINIT.tbMan.  The menu item text is passed as a parameter to 
        'the function and is matched against the language independent resource file.

        DoNotRespond = True

        ' Cases compare against the localised strings, so either label of a pair reaches the same
        ' toggle; text matching no pair does nothing.
        Select Case CtrlName
            Case ctlToolbar.GetString("ShowHideMenu1.Text"), ctlToolbar.GetString("ShowHideMenu2.Text")
                ShowHideJobDetails()
            Case ctlToolbar.GetString("ShowHideMenu3.Text"), ctlToolbar.GetString("ShowHideMenu4.Text")
                ShowHideCableDetails()
            Case ctlToolbar.GetString("ShowHideMenu5.Text"), ctlToolbar.GetString("ShowHideMenu6.Text")
                ShowHideFormulaSection()
        End Select

        DoNotRespond = False
    End Sub

    Public Sub New()
        Try
            Dim i As Integer
            Dim ctlOle As Excel.OLEObject = Nothing
            Dim LogoOle As Excel.OLEObject = Nothing

            'Create the language dependent resource reader to allow the sheet text to be translated into the currect language
            ctlToolbar = New Resources.ResourceManager(GetType(WelsaNix.ctlLossTestingToolbar))
            ' The sheet is found by the name the registry holds for the loss testing id.
            mysheet = KitsWorkbook.Sheets(ThisWorkbook.m_sheets.SheetName(ThisWorkbook.KitsSheet.SheetId.LossTesting, -1))

            ' Find the logo OLE object and delete it
            For i = 1 To mysheet.OLEObjects.count
                ctlOle = mysheet.OLEObjects(i)
                If ctlOle.Object.Name = "imgLogo" Then
                    ' Only the last object named imgLogo is kept, and it is deleted after the
                    ' loop, so the collection is not changed while it is being walked.
                    LogoOle = ctlOle
                End If
            Next i

            If LogoOle IsNot Nothing Then
                LogoOle.Delete()
            End If

            ' Created last; if anything above throws, the error is reported as site 12 and
            ' m_LossTestingCells stays unset.
            m_LossTestingCells = New LossTestingCells(mysheet)

        Catch ex As Exception
            WelsaNix.General.GerrorMessenger(ModNum, 12, ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Drops the helper and resource references, releases the COM wrapper for the sheet, and forces
    ''' a collection so that any remaining Excel wrappers can be freed.
    ''' </summary>
    Public Overridable Sub Dispose()
        ctlToolbar = Nothing
        m_LossTestingCells = Nothing
        If System.Runtime.InteropServices.Marshal.IsComObject(mysheet) Then Marshal.ReleaseComObject(mysheet)
        GC.Collect()
    End Sub

End Class
End Namespace
