' Drives a worksheet of live measurement data: worksheet events are turned into calls that
' classify the touched cell, open the matching setup dialog through ThisWorkbook.m_uimanager and
' then ask LiveDatacells to redraw the affected ranges. The constructor finds the sheet, builds or
' checks its XML map and creates the LiveDatacells helper, and the first Activate then runs the
' one-time initialisation; every later Activate rebuilds the toolbar and refreshes the display.
' Toolbar captions built in CreateSollemexBar come back as strings to Dispatch(String), which maps
' them to the same handlers. Report log files are parsed into ReportLogParas, compared with the
' current settings and then loaded or merged, with data rows below row 35 inserted or deleted as
' fibre and wavelength counts change. State is shared through ThisWorkbook globals (m_Settings,
' m_CableDetails, m_Prefs) and through the DoNotRespond flags that stop code-driven cell writes
' from re-entering the event handlers.
Option Explicit On

Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel

Namespace SelvaRo
''' <summary>
''' Keeps the sheet layout as address constants; LiveDatacells only receives them through
''' ThisWorkbook.LDSheetRegions on the path where the sheet has no XML map, otherwise it works from
''' the map.
''' </summary>
Public Class LiveData
    ''' <summary>
    ''' Passed as the first argument to GerrorMessenger, and each catch that reports an error adds
    ''' its own second number, so a reported message can be traced back to the catch that produced
    ''' it.
    ''' </summary>
    Private Const ModNum As Integer = 57


    'Connect name list for Showing/Hiding rows
    Private Const JobDetailsCol1 As String = "B4"
    ''' <summary>
    ''' Second job-details column; the XML map binds G4 down to G8 to five project fields.
    ''' </summary>
    Private Const JobDetailsCol2 As String = "G4"
    ''' <summary>
    ''' Third job-details column; M4 down to M8 are bound to five more project fields.
    ''' </summary>
    Private Const JobDetailsCol3 As String = "M4"           'report
    Private Const AddressCol1 As String = "C9"
    Private Const AddressCol2 As String = "K9"              'report
    ''' <summary>
    ''' Terminal A is on this row and terminal B on the row below; both rows are read rightwards,
    ''' eight cells each, by the XML map.
    ''' </summary>
    Private Const TerminalCell As String = "B11"
    ''' <summary>
    ''' Top of the first cable-details column; fibre count, fibre type and the two connector types
    ''' are read from here and the three cells below it.
    ''' </summary>
    Private Const CableDetailsCol1 As String = "C15"
    Private Const CableDetailsCol2 As String = "G15"
    ''' <summary>
    ''' Top-left of the pass/fail block: columns K to N are wavelengths 1 to 4, and the rows below
    ''' hold the fibre attenuation (+1), splice (+2), connector (+3), other connector (+4), device
    ''' (+5) and uncertainty (+6) values, with the ORL limit at +9.
    ''' </summary>
    Private Const PassFailFormulaCell As String = "K14"
    Private Const MaxLengthUnitCell As String = "F14"       'report
    Private Const LengthUnitCell As String = "F15"
    ''' <summary>
    ''' Third cell that UpdateLengthUnit writes the same unit text into, alongside the cells in F14
    ''' and F15.
    ''' </summary>
    Private Const LengthUnitCell2 As String = "M28"         'location assumed 29.12.2011 (Summary section)
    Private Const StatAnalysisCol As String = "A"
    ''' <summary>
    ''' Combined with StatAnalysisCol this gives A26 through G26, one cell for each of the seven
    ''' statistics fields the XML map binds.
    ''' </summary>
    Private Const StatAnalysisRow As Integer = 26           'report
    ''' <summary>
    ''' Header row of the test data; the XML map binds the fibre index fields to A34 and B34 and the
    ''' fourteen measurement fields to C34 onward.
    ''' </summary>
    Private Const TestDataCell As String = "A34"
    ''' <summary>
    ''' First data row. The data block holds FibreCount times NumOfWavelength rows starting here,
    ''' and LDDeleteDataRows refuses to delete at or above this row.
    ''' </summary>
    Private Const m_MeasRow As Integer = 35
    'For hiding rows of sections are shown or hidden.
    Private Const JobDetailsRows As String = "A3:A12"
    Private Const FormulaSectionRows As String = "A13:A23"
    Private Const StatAnalysisRows As String = "A24:A30"
    'for enabling/diabling user input cells, lock & unlocked.
    Private Const TerminalIDCells As String = "B11:C12"
    ''' <summary>
    ''' Four wavelength header cells; only the first NumOfWavelength columns count as setup cells.
    ''' </summary>
    Private Const WavelengthsCells As String = "K14:N14"
    Private Const ReferenceTypeCell As String = "C20"
    Private Const TestDirectionCell As String = "G20"        '2: New KITS
    ''' <summary>
    ''' Within this block only the first column (C) and the last column (G) count as setup cells.
    ''' </summary>
    Private Const CableParametersCells As String = "C15:G19"
    ''' <summary>
    ''' Pass/fail values for wavelengths 1 to 4; as with the header row, only the configured number
    ''' of columns is treated as setup input.
    ''' </summary>
    Private Const PassFailFormulaCells As String = "K15:N23"
    Private Const FibreIDStartCells As String = "A35:B35"

    'do a ctlToolbar.getstring() to access the resource file composited in the Toolbar.resx file under Toolbar Folder,
    'Here this ctlToolbar is just piggy backing from the control with similar name.
    Protected ctlToolbar As System.Resources.ResourceManager            '09.09.2010


    ''' <summary>
    ''' Set once in DoActivate after the first initialisation, even when that initialisation failed;
    ''' until then DoLiveDataDispatch ignores every cell event.
    ''' </summary>
    Private m_Initialised As Boolean
    ''' <summary>
    ''' Result of the XML map check or creation made in the constructor; InitialiseMe uses it to
    ''' pick the XML or the region-based initialisation.
    ''' </summary>
    Private m_HasXml As Boolean

    ''' <summary>
    ''' Raised while DoActivate refreshes, while a cell dispatch runs and while a toolbar command
    ''' runs; DoLiveDataDispatch returns at once while it is set, so cell writes made by the code
    ''' itself do not start another dispatch.
    ''' </summary>
    Private DoNotRespond As Boolean = False
    ''' <summary>
    ''' Guards only the Change handler, so a Change raised from inside its own dispatch returns
    ''' without dispatching again.
    ''' </summary>
    Private DoNotRespond2 As Boolean = False
    ''' <summary>
    ''' Captured on SelectionChange, before the user types, so that the following Change event can
    ''' tell whether the cell held a number beforehand.
    ''' </summary>
    Private bCellHasValue As Boolean = False                'V1.00.4208
    ''' <summary>
    ''' Time log with slots 0 to 1000; iTimeTagCnt is the next free slot, reset to 0 by
    ''' CheckDataExist and advanced by every tag written in CheckDataExist, FillMemoryData and
    ''' OutputTimeTags.
    ''' </summary>
    Public sTimeTag(1000) As DateTime                       'V1.00.4228  performance tuning
    Public sTimeComment(1000) As String                     'V1.00.4228
    Public iTimeTagCnt As Integer = 0                       'V1.00.4228

    ''' <summary>
    ''' Created in the constructor with the sheet and the resource manager; most reading and writing
    ''' of cells is delegated to it.
    ''' </summary>
    Friend m_LiveDataCells As LiveDatacells

    ''' <summary>
    ''' Number of wavelengths the data rows are currently laid out for. -1 means no layout exists
    ''' yet, which makes LDNumWavelenChanged insert rows without deleting any first.
    ''' </summary>
    Private TestWavelengthCount As Integer      '3.4.06
    ''' <summary>
    ''' Filled by CheckInReportParas from a log file, then read by CheckReportParas,
    ''' UpdateReportParameters and MergeReportData during the same load or merge.
    ''' </summary>
    Private ReportLogParas As General.ReportLogParaData

    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below receive the sheet's events; the COM
    ''' reference is released in Dispose.
    ''' </summary>
    Protected WithEvents mysheet As Worksheet

    ''' <summary>
    ''' Marks activation as handled even when DoActivate returned early because the sheet was
    ''' exclusive.
    ''' </summary>
    Private Sub mysheet_Activate() Handles mysheet.Activate
        DoActivate()
        ThisWorkbook.bDoActivateIsDone = True               'V1.00.4174
    End Sub

    'V1.00.2328 moved this out of activate to prevent multiple events fire-up. Actually it was called many times.
    Public Sub DoActivate()
        ' An exclusive sheet skips everything, including the ScreenUpdating toggle.
        If ThisWorkbook.bSheetExclusive Then Exit Sub       'V1.00.4200
        Try
            ' Screen updating stays off for the whole refresh; the outer Finally turns it back on
            ' on every path, and the bare outer Catch swallows anything not already reported.
            KitsApplication.ScreenUpdating = False             'V1.00.4215
            'prevent unwanted fire, like momdification of excel cell, error message.
            If Not (m_Initialised) Then
                Try
                    ' Leaves cell contents unprotected while initialisation writes to the sheet;
                    ' ShowLiveDataSections, called further down, protects the contents again with
                    ' UserInterfaceOnly so that later code writes are still allowed.
                    mysheet.Protect(DrawingObjects:=False, Contents:=False, Scenarios:=True, UserInterfaceOnly:=True)
                    ' InitialiseMe must run first, because the fill calls that follow rely on the
                    ' region setup or XML setup it performs in LiveDatacells.
                    InitialiseMe()
                    m_LiveDataCells.SemiAutoInputColor()
                    m_LiveDataCells.FillCableDetailsRange()                                     'V1.00.3337
                    m_LiveDataCells.FillPassFailMinMaxRange()                                  'V1.00.3347
                    ' On a new sheet TestWavelengthCount is -1, so LDNumWavelenChanged inserts the
                    ' data rows and rebuilds them; an existing sheet already has rows and only has
                    ' its test data range refreshed.
                    If ThisWorkbook.bIsNewKITS Then
                        LDNumWavelenChanged()                                               'V1.00.3287 'Sets up data rows & Min/Max formulas
                    Else
                        m_LiveDataCells.UpdateTestDataRange()
                    End If
                    m_LiveDataCells.SettingsChanged()                                            'V1.00.4096
                    m_LiveDataCells.RecalcMinMaxLoss()                                  'iniltialize display (New KITS)
                Catch ex As Exception
                    ' A failure is reported but does not stop m_Initialised from being set below,
                    ' so initialisation is not retried on the next activation.
                    LorraTra.General.GerrorMessenger(ModNum, 1, ex.Message)
                End Try
                m_Initialised = True
            End If
            ThisWorkbook.RecordCurrentSheet(mysheet, -1)
            Try
                ' The toolbar rebuild and the cell refreshes below write to cells; with this flag
                ' set those writes do not reach Dispatch.
                DoNotRespond = True                                                    'prevent reentrance
                CreateSollemexBar()
                ' Terminal names are written from ThisWorkbook.m_Settings before the diagram is
                ' redrawn, so the diagram shows the current names.
                m_LiveDataCells.UpdateTerminals()           'UpdateTerminals upate LivData form param from ThisWorkbook.m_Settings
                UpdateLengthUnit()
                ShowLiveDataSections()
                m_LiveDataCells.UpdateDiagram()

                ' The warning is shown on every activation for as long as no wavelength is
                ' configured.
                If ThisWorkbook.m_Settings.NumOfWavelength <= 0 Then
                    MsgBox(ctlToolbar.GetString("LiveDataMsg1.Text"), MsgBoxStyle.Information, General.m_ProgName & " " & LorraTra.General.KITSMsg.GetString("WarningText.Text"))
                End If

            Catch ex As Exception
                LorraTra.General.GerrorMessenger(ModNum, 2, ex.Message)          'V1.00.3376
            Finally
                DoNotRespond = False
            End Try

        Catch
            'Do not show error for programmable activate, usually caught by designated error handler
        Finally
            KitsApplication.ScreenUpdating = True
        End Try
    End Sub

    ''' <summary>
    ''' Picks one of four unit captions from two flags, the application's metric setting and
    ''' m_CableDetails.LengthUnit, and writes the same caption into three cells. For example, metric
    ''' with LengthUnit False writes LengthUnit1, and non-metric with LengthUnit True writes
    ''' LengthUnit4.
    ''' </summary>
    Private Sub UpdateLengthUnit()
        'Update live data form 
        If CType(KitsApplication.International(Excel.XlApplicationInternational.xlMetric), Boolean) Then
            If ThisWorkbook.m_CableDetails.LengthUnit Then
                mysheet.Range(LengthUnitCell).Value = LorraTra.General.KITSMsg.GetString("LengthUnit3.Text")
                mysheet.Range(MaxLengthUnitCell).Value = LorraTra.General.KITSMsg.GetString("LengthUnit3.Text")
                mysheet.Range(LengthUnitCell2).Value = LorraTra.General.KITSMsg.GetString("LengthUnit3.Text")
            Else
                mysheet.Range(LengthUnitCell).Value = LorraTra.General.KITSMsg.GetString("LengthUnit1.Text")
                mysheet.Range(MaxLengthUnitCell).Value = LorraTra.General.KITSMsg.GetString("LengthUnit1.Text")
                mysheet.Range(LengthUnitCell2).Value = LorraTra.General.KITSMsg.GetString("LengthUnit1.Text")
            End If
        Else
            If ThisWorkbook.m_CableDetails.LengthUnit Then
                mysheet.Range(LengthUnitCell).Value = LorraTra.General.KITSMsg.GetString("LengthUnit4.Text")
                mysheet.Range(MaxLengthUnitCell).Value = LorraTra.General.KITSMsg.GetString("LengthUnit4.Text")
                mysheet.Range(LengthUnitCell2).Value = LorraTra.General.KITSMsg.GetString("LengthUnit4.Text")
            Else
                mysheet.Range(LengthUnitCell).Value = LorraTra.General.KITSMsg.GetString("LengthUnit2.Text")
                mysheet.Range(MaxLengthUnitCell).Value = LorraTra.General.KITSMsg.GetString("LengthUnit2.Text")
                mysheet.Range(LengthUnitCell2).Value = LorraTra.General.KITSMsg.GetString("LengthUnit2.Text")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Saves the job details from the cells back into the workbook state each time the user leaves
    ''' the sheet, unless the sheet is exclusive or a template is being opened.
    ''' </summary>
    Private Sub mysheet_Deactivate() Handles mysheet.Deactivate
        If ThisWorkbook.bSheetExclusive Then Exit Sub       'V1.00.4200
        If ThisWorkbook.bOpenKitsTemplate Then Exit Sub

        m_LiveDataCells.SaveJobDetails()
        ' Reports the sheet's current tab name so that a rename made by the user is recorded
        ' against the live-data sheet id.
        ThisWorkbook.UpdateSheetName(mysheet.Name, ThisWorkbook.KitsSheet.SheetId.LiveData)          'V1.00.4214
    End Sub

    Private Sub mysheet_BeforeDoubleClick(ByVal Target As Range, ByRef Cancel As Boolean) Handles mysheet.BeforeDoubleClick

    End Sub

    ''' <summary>
    ''' Event code 3 means the cell held a number when it was selected, and event code 2 means it
    ''' was empty or held text. For example, selecting a cell showing 12.5 and typing over it
    ''' dispatches code 3.
    ''' </summary>
    Private Sub mysheet_Change(ByVal Target As Range) Handles mysheet.Change
        ' This guard is separate from DoNotRespond; DoLiveDataDispatch also checks that flag, so
        ' code-driven changes are filtered twice.
        If DoNotRespond2 Then Exit Sub
        DoNotRespond2 = True                                        'prevent reentrance
        If bCellHasValue Then                                       'V1.00.4208  If target has value, assume changed by user
            DoLiveDataDispatch(Target, 3)
        Else
            DoLiveDataDispatch(Target, 2)                           'If target is empty cell, assume data added by user
        End If
        DoNotRespond2 = False
    End Sub

    ''' <summary>
    ''' Runs on every selection, including ones made by code; for a multi-cell selection Value is an
    ''' array, which IsNumeric rejects, so the flag ends up False.
    ''' </summary>
    Private Sub mysheet_SelectionChange(ByVal Target As Range) Handles mysheet.SelectionChange
        If Target.Value Is Nothing Then                                     'V1.00.4208
            bCellHasValue = False
        Else
            If IsNumeric(Target.Value()) Then
                bCellHasValue = True
            Else
                bCellHasValue = False
            End If
        End If

        ' Selecting a setup cell already dispatches code 1, so a setup dialog can open on
        ' selection alone, before anything is typed.
        DoLiveDataDispatch(Target, 1)
    End Sub

    ''' <summary>
    ''' Common gate for cell events: it drops events that arrive during code-driven refreshes or
    ''' before initialisation, runs Dispatch, and clears the flag in Finally so that one failing
    ''' dispatch does not block later events.
    ''' </summary>
    Private Sub DoLiveDataDispatch(ByVal Target As Excel.Range, ByVal iEvent As Integer)
        If DoNotRespond Then Exit Sub
        If Not m_Initialised Then Exit Sub                              'Ignore event before initialised

        Try
            DoNotRespond = True                                         'prevent reentrance
            Dispatch(Target, iEvent)
        Catch ex As Exception
            LorraTra.General.GerrorMessenger(ModNum, 3, ex.Message)                 'V1.00.3377
        Finally
            DoNotRespond = False
        End Try
    End Sub

    ''' <summary>
    ''' Toggles the preference and the rows together, then sets the menu caption to the opposite
    ''' action. CreateSollemexBar chooses the same caption from the same preference, and Dispatch
    ''' routes both captions back here.
    ''' </summary>
    Private Sub ShowHideJobDetails()
        If ThisWorkbook.m_Prefs.ShowProjectSection Then
            ThisWorkbook.m_Prefs.ShowProjectSection = False
            ' KitsApplication.Range resolves the address on the active sheet, so this relies on
            ' the live-data sheet being active when the command runs.
            KitsApplication.Range(JobDetailsRows).EntireRow.Hidden = True
            ThisWorkbook.m_tbMan.sMenuItemText = ctlToolbar.GetString("ShowHideMenu1.Text")                 '09.09.2010
        Else
            ThisWorkbook.m_Prefs.ShowProjectSection = True
            KitsApplication.Range(JobDetailsRows).EntireRow.Hidden = False
            ThisWorkbook.m_tbMan.sMenuItemText = ctlToolbar.GetString("ShowHideMenu2.Text")
        End If
    End Sub

    ''' <summary>
    ''' Same toggle pattern as ShowHideJobDetails, applied to the pass/fail formula rows 13 to 23
    ''' with captions 3 and 4.
    ''' </summary>
    Private Sub ShowHidePassFailSetup()
        If ThisWorkbook.m_Prefs.ShowFormulaSection Then
            ThisWorkbook.m_Prefs.ShowFormulaSection = False
            KitsApplication.Range(FormulaSectionRows).EntireRow.Hidden = True
            ThisWorkbook.m_tbMan.sMenuItemText = ctlToolbar.GetString("ShowHideMenu3.Text")
        Else
            ThisWorkbook.m_Prefs.ShowFormulaSection = True
            KitsApplication.Range(FormulaSectionRows).EntireRow.Hidden = False
            ThisWorkbook.m_tbMan.sMenuItemText = ctlToolbar.GetString("ShowHideMenu4.Text")
        End If
    End Sub

    ''' <summary>
    ''' Same toggle pattern, applied to the statistics rows 24 to 30 with captions 5 and 6.
    ''' </summary>
    Private Sub ShowHideTestSummary()
        If ThisWorkbook.m_Prefs.ShowSummarySection Then
            ThisWorkbook.m_Prefs.ShowSummarySection = False
            KitsApplication.Range(StatAnalysisRows).EntireRow.Hidden = True
            ThisWorkbook.m_tbMan.sMenuItemText = ctlToolbar.GetString("ShowHideMenu5.Text")
        Else
            ThisWorkbook.m_Prefs.ShowSummarySection = True
            KitsApplication.Range(StatAnalysisRows).EntireRow.Hidden = False
            ThisWorkbook.m_tbMan.sMenuItemText = ctlToolbar.GetString("ShowHideMenu6.Text")
        End If
    End Sub

    ''' <summary>
    ''' Deletes DelRowCount whole rows starting at StartRow and shifts the rows below upwards. A
    ''' start at or above the first data row is refused, so the header and row 35 are never removed;
    ''' for example, StartRow 36 with a count of 5 deletes rows 36 to 40.
    ''' </summary>
    Private Sub LDDeleteDataRows(ByVal StartRow As Integer, ByVal DelRowCount As Integer)
        If StartRow <= m_MeasRow Then Exit Sub
        If DelRowCount <= 0 Then Exit Sub

        Try
            ' Events are turned off so the deletion does not raise Change and SelectionChange
            ' events that would run Dispatch again; Finally turns them back on even if Delete
            ' fails.
            KitsApplication.EnableEvents = False        ' Disable excel event while changing, else infinite recursion
            mysheet.Rows(StartRow & ":" & StartRow + DelRowCount - 1).EntireRow.Delete(Shift:=Excel.XlDeleteShiftDirection.xlShiftUp)
        Catch ex As Exception
            LorraTra.General.GerrorMessenger(ModNum, 4, ex.Message)  'V1.00.3378
        Finally
            KitsApplication.EnableEvents = True
        End Try
    End Sub

    ''' <summary>
    ''' Chooses the XML or the region-based initialisation of LiveDatacells, then updates the meter
    ''' number for new sheets.
    ''' </summary>
    Private Sub InitialiseMe()
        Try
            If m_HasXml Then
                m_LiveDataCells.LDInitialiseXML()
            Else
                ' The regions are copied into ThisWorkbook.LDSheetRegions before
                ' LDInitialiseNoXML, which reads its cell addresses from there.
                SetLiveDataCellsRegions()
                m_LiveDataCells.LDInitialiseNoXML()
            End If
            If ThisWorkbook.bIsNewKITS Then
                m_LiveDataCells.UpdateMeterNo()
            End If
        Catch ex As Exception
            LorraTra.General.GerrorMessenger(ModNum, 5, ex.Message)  'V1.00.3379
        Finally
            ' Cleared in Finally so that the writes made during initialisation are not counted as
            ' data changes, even when initialisation fails.
            General.m_LD_Data_Changed = False                               'initialised
        End Try
    End Sub

    'keep blank for optional field
    Private Sub GetCustomLDPara0(ByVal oCell As Excel.Range, ByVal sHidden As String)
        ' A blank cell leaves the hidden variable as it was; a value that CDbl cannot convert is
        ' ignored silently by the empty Catch.
        Try
            If General.IsBlank(oCell) Then Exit Sub
            ThisWorkbook.m_hidden.SetVariable(sHidden, CDbl(oCell.Value()))
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Text version of GetCustomLDPara0: a blank cell is skipped and conversion errors are
    ''' swallowed.
    ''' </summary>
    Private Sub GetCustomLDPara1(ByVal oCell As Excel.Range, ByVal sHidden As String)
        Try
            If General.IsBlank(oCell) Then Exit Sub
            ThisWorkbook.m_hidden.SetVariable(sHidden, CType(oCell.Value(), String))
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Reads wavelength column iTh (0 to 3) of the pass/fail block and returns False at the first
    ''' blank cell, before any hidden variable is written, so a column is stored only when all of
    ''' its cells are filled. Only column 0 also carries the shared splice, connector, device and
    ''' uncertainty values.
    ''' </summary>
    Private Function GetCustomLDParaWL(ByVal iTh As Integer) As Boolean
        Dim oCell As Excel.Range = Nothing
        Dim iWavelen As Integer                                 'Need these unit vars
        Dim dblFiber As Double                                  'Need these unit vars
        Dim dblSplice As Double                                 'Need these unit vars
        Dim dblConnect As Double                                'Need these unit vars
        Dim dblConnectOther As Double                           'Need these unit vars
        Dim dblLoss As Double
        Dim dblDevice As Double
        Dim dblUA As Double

        GetCustomLDParaWL = False
        Try
            oCell = mysheet.Range(PassFailFormulaCell).Offset(0, iTh)
            If General.IsBlank(oCell) Then Exit Function
            ' CType to Integer rounds a Double, so a cell holding 1310.0 becomes 1310.
            iWavelen = CType(oCell.Value, Integer)              'New KITS returns 1310 in Double (IEEE format)

            oCell = oCell.Offset(1, 0)
            If General.IsBlank(oCell) Then Exit Function
            dblFiber = CDbl(oCell.Value())

            If iTh = 0 Then                                         'WL needs both WL# & ORL nominal
                oCell = oCell.Offset(1, 0)
                If General.IsBlank(oCell) Then Exit Function
                dblSplice = CDbl(oCell.Value())

                oCell = oCell.Offset(1, 0)
                If General.IsBlank(oCell) Then Exit Function
                dblConnect = CDbl(oCell.Value())

                oCell = oCell.Offset(1, 0)
                If General.IsBlank(oCell) Then Exit Function
                dblConnectOther = CDbl(oCell.Value())

                oCell = oCell.Offset(1, 0)
                If General.IsBlank(oCell) Then Exit Function
                dblDevice = CDbl(oCell.Value())

                oCell = oCell.Offset(1, 0)
                If General.IsBlank(oCell) Then Exit Function
                dblUA = CDbl(oCell.Value())
            End If

            ' Offsets 7 and 8 are skipped; the XML map places the limit formula and the max-loss
            ' formula there, and the ORL limit is taken from offset 9.
            oCell = mysheet.Range(PassFailFormulaCell).Offset(9, iTh)
            If General.IsBlank(oCell) Then Exit Function
            dblLoss = CDbl(oCell.Value())

            ' Variable names are numbered from 1, so column iTh 0 writes "Wavelength 1". Values
            ' are stored as strings made with CStr.
            ThisWorkbook.m_hidden.SetVariable("Wavelength " & CStr(iTh + 1), CStr(iWavelen))
            ThisWorkbook.m_hidden.SetVariable("Fiber Attenuation " & CStr(iTh + 1), CStr(dblFiber))
            If iTh = 0 Then                                                 'V1.00.2013 WL#1 overwrites only
                ThisWorkbook.m_hidden.SetVariable("Splice Loss", CStr(dblSplice))
                ThisWorkbook.m_hidden.SetVariable("Connector Loss", CStr(dblConnect))
                ThisWorkbook.m_hidden.SetVariable("Connector Loss Other", CStr(dblConnectOther))
                ThisWorkbook.m_hidden.SetVariable("Device Loss", CStr(dblDevice))
                ThisWorkbook.m_hidden.SetVariable("Uncertainty Allowance", CStr(dblUA))
            End If
            ThisWorkbook.m_hidden.SetVariable("ORL Limit " & CStr(iTh + 1), CStr(dblLoss))

            GetCustomLDParaWL = True
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Works in two passes. First the hidden variables are written and errors are ignored; then the
    ''' cells are copied into m_Settings and m_CableDetails, where a conversion error reaches the
    ''' caller because those lines sit outside the Try.
    ''' </summary>
    Public Sub GetCustomLDPara()
        Dim iTh, Wavelen As Integer

        Try
            'hidden has no & at name end, blank for non-optional                                    V1.00.2004
            GetCustomLDPara1(mysheet.Range(TerminalCell), "Terminal A Name")
            GetCustomLDPara1(mysheet.Range(TerminalCell).Offset(1, 0), "Terminal B Name")


            GetCustomLDPara0(mysheet.Range(CableDetailsCol1), "Fiber Count")
            GetCustomLDPara1(mysheet.Range(CableDetailsCol1).Offset(1, 0), "Fiber Type")
            GetCustomLDPara1(mysheet.Range(CableDetailsCol1).Offset(2, 0), "A Connector Type")
            GetCustomLDPara1(mysheet.Range(CableDetailsCol1).Offset(3, 0), "B Connector Type")

            'Wavelength 1 can overwrites constant values
            Wavelen = 4
            ' Wavelen starts at 4 and is lowered to the index of the first column that fails. With
            ' K and L filled and M blank, column 2 fails and Wavelen becomes 2. If the first
            ' column fails, Wavelen is 0, the count variable is not written and the wavelength
            ' settings below are left untouched.
            For iTh = 0 To 3
                If GetCustomLDParaWL(iTh) Then
                Else
                    Wavelen = iTh
                    Exit For
                End If
            Next

            If Wavelen > 0 Then                                                         'V1.00.2167
                ThisWorkbook.m_hidden.SetVariable("Number of Wavelengths", CStr(Wavelen))
            End If

        Catch ex As Exception
        End Try
        ' write test setup in string variables                          '3.4.06d into cell and variable with cell wins
        ThisWorkbook.m_Settings.TerminalA.TerminalName = CType(mysheet.Range(TerminalCell).Value(), String)
        ' For a blank fibre count cell Value is Nothing and CInt(Nothing) yields 0; text that is
        ' not a number throws.
        ThisWorkbook.m_Settings.TerminalB.TerminalName = CType(mysheet.Range(TerminalCell).Offset(1, 0).Value(), String)
        ThisWorkbook.m_CableDetails.FibreCount = CInt(mysheet.Range(CableDetailsCol1).Value())
        ThisWorkbook.m_CableDetails.FibreType = CStr(mysheet.Range(CableDetailsCol1).Offset(1, 0).Value())
        ThisWorkbook.m_CableDetails.ConnectorTypeA = CType(mysheet.Range(CableDetailsCol1).Offset(2, 0).Value(), String)
        ThisWorkbook.m_CableDetails.ConnectorTypeB = CType(mysheet.Range(CableDetailsCol1).Offset(3, 0).Value(), String)

        ' The terminal and cable fields above are copied even when no wavelength column is
        ' complete; only the wavelength block is skipped.
        If Wavelen <= 0 Then Exit Sub

        With ThisWorkbook.m_Settings                                            'V1.00.2013
            ' The rows read here use the same offsets as GetCustomLDParaWL, and the shared values
            ' come only from the first column.
            .NumOfWavelength = Wavelen
            For iTh = 0 To Wavelen - 1
                .Wavelength(iTh) = CType(mysheet.Range(PassFailFormulaCell).Offset(0, iTh).Value(), Integer)
                .PassFail.WL(iTh).FA = CDbl(mysheet.Range(PassFailFormulaCell).Offset(1, iTh).Value())

                If iTh = 0 Then
                    .PassFail.SL = CDbl(mysheet.Range(PassFailFormulaCell).Offset(2, iTh).Value())
                    .PassFail.CT = CDbl(mysheet.Range(PassFailFormulaCell).Offset(3, iTh).Value())

                    .PassFail.CL = CDbl(mysheet.Range(PassFailFormulaCell).Offset(4, iTh).Value())
                    .PassFail.DL = CDbl(mysheet.Range(PassFailFormulaCell).Offset(5, iTh).Value())
                    .PassFail.UA = CDbl(mysheet.Range(PassFailFormulaCell).Offset(6, iTh).Value())
                End If

                .PassFail.WL(iTh).OL = CDbl(mysheet.Range(PassFailFormulaCell).Offset(9, iTh).Value())
            Next
        End With
    End Sub

    ''' <summary>
    ''' Copies the address constants into ThisWorkbook.LDSheetRegions. Only the no-XML path calls
    ''' this, so a change to a constant reaches LiveDatacells through this method.
    ''' </summary>
    Private Sub SetLiveDataCellsRegions()
        'Setup DLL with Regions used in here else empty (as in ExWorks) 
        ThisWorkbook.LDSheetRegions.JobDetailsCol1 = JobDetailsCol1
        ThisWorkbook.LDSheetRegions.JobDetailsCol2 = JobDetailsCol2
        ThisWorkbook.LDSheetRegions.JobDetailsCol3 = JobDetailsCol3
        ThisWorkbook.LDSheetRegions.AddressCol1 = AddressCol1               'report for new KITS
        ThisWorkbook.LDSheetRegions.AddressCol2 = AddressCol2               'report for new KITS
        ThisWorkbook.LDSheetRegions.TerminalCell = TerminalCell
        ThisWorkbook.LDSheetRegions.CableDetailsCol1 = CableDetailsCol1
        ThisWorkbook.LDSheetRegions.CableDetailsCol2 = CableDetailsCol2
        ThisWorkbook.LDSheetRegions.PassFailFormulaCell = PassFailFormulaCell
        ThisWorkbook.LDSheetRegions.LengthUnitCell = LengthUnitCell
        ThisWorkbook.LDSheetRegions.StatAnalysisCol = StatAnalysisCol               'V1.00.2355
        ThisWorkbook.LDSheetRegions.StatAnalysisRow = StatAnalysisRow                'V1.00.2355
        ThisWorkbook.LDSheetRegions.TestDataCell = TestDataCell
        ThisWorkbook.LDSheetRegions.m_MeasRow = m_MeasRow
    End Sub

    'Add comment for overwrite data
    Private Sub AddCellComment(ByVal ThisCell As String)
        ' ClearComments runs first because Range.AddComment fails on a cell that already has a
        ' comment.
        Try
            mysheet.Range(ThisCell).ClearComments()
            mysheet.Range(ThisCell).AddComment()
            mysheet.Range(ThisCell).Comment.Text("Data is overwritten")                                   'V1.00.3372
        Catch ex As Exception
            LorraTra.General.GerrorMessenger(ModNum, 6, ex.Message)  'V1.00.3380
        End Try
    End Sub

    '26.02.2013
    Public Sub ReloadSollemexbar()
        ' Public entry point that rebuilds the toolbar from outside the class, without going
        ' through a full activation.
        CreateSollemexBar()
    End Sub

    ''' <summary>
    ''' Rebuilds this sheet's toolbar on every activation: the bars are registered for the sheet
    ''' index, the named bar is cleared, and then a connect button, three popups (setup, test data,
    ''' clear) and a jump button are added. Each item is added in its own Try with its own error
    ''' code, so one missing resource string or failed add does not stop the items after it. The
    ''' captions added here are the strings that Dispatch(String) matches.
    ''' </summary>
    Private Sub CreateSollemexBar()
        Dim sName As String = ""
        Dim sTip As String = ""
        Dim MySheetIndex As Integer
        Dim oSubMenuItems As CommandBar
        Dim myPopup As CommandBarPopup

        ' Index of the live-data sheet in the workbook's sheet list, passed with every add so that
        ' the buttons belong to this sheet.
        MySheetIndex = ThisWorkbook.m_sheets.IndexOf(ThisWorkbook.KitsSheet.SheetId.LiveData, -1)

        Try
            ThisWorkbook.m_tbMan.AddSollemexBars(MySheetIndex)        'V1.00.4044
        Catch ex As ArgumentOutOfRangeException
            LorraTra.General.GerrorMessenger(ModNum, 7, ex.Message)  'V1.00.3377
        End Try

        oSubMenuItems = CType(KitsApplication.CommandBars.Item(General.TOOLBAR_NAME), CommandBar)
        ' Without the named bar there is nothing to attach buttons to, so none are added.
        If oSubMenuItems Is Nothing Then Exit Sub               '2008.01.14 - Must exit if menu is not found

        ' Clears the bar before adding, so that repeated activations do not stack up duplicate
        ' buttons and menus.
        ThisWorkbook.m_tbMan.ClearSollemexbar()
        'there is now a sollemex at the beginning of the sub-menu

        Try                                                     'V1.00.4006
            ' The caption and tip come back through ByRef arguments and are passed straight to
            ' AddButtonToBar.
            ThisWorkbook.m_tbMan.GetConnectNameTip(sName, sTip)
            ThisWorkbook.m_tbMan.AddButtonToBar(oSubMenuItems, sName, 14, sTip, 64, MySheetIndex)
        Catch ex As Exception
            LorraTra.General.GerrorMessenger(ModNum, 8, ex.Message)  'V1.00.3377
        End Try

        ' The setup popup. If the popup itself cannot be created, the bare outer Catch skips all
        ' of its items silently.
        Try
            With ctlToolbar                                                             '09.09.2010
                sName = .GetString("LiveDataToolbarButton3.Text")
                sTip = .GetString("LiveDataToolbarButton3.ToolTipText")
            End With
            myPopup = ThisWorkbook.m_tbMan.AddMenuToBar(oSubMenuItems, sName, sTip)
            Try
                With ctlToolbar                                                         '09.09.2010
                    sName = .GetString("SetupMenuItem3.Text")
                End With
                ThisWorkbook.m_tbMan.AddItemToMenu(myPopup, sName, 17, 222, MySheetIndex, False)
            Catch ex As Exception
                LorraTra.General.GerrorMessenger(ModNum, 10, ex.Message)  'V1.00.3380
            End Try
            Try
                With ctlToolbar                                                         '09.09.2010
                    sName = .GetString("SetupMenuItem2.Text")
                End With
                ThisWorkbook.m_tbMan.AddItemToMenu(myPopup, sName, 16, 107, MySheetIndex, False)
            Catch ex As Exception
                LorraTra.General.GerrorMessenger(ModNum, 9, ex.Message)  'V1.00.3380
            End Try
            Try
                With ctlToolbar                                                         '09.09.2010
                    sName = .GetString("SetupMenuItem1.Text")
                End With
                ThisWorkbook.m_tbMan.AddItemToMenu(myPopup, sName, 15, 31, MySheetIndex, False)
            Catch ex As Exception
                LorraTra.General.GerrorMessenger(ModNum, 42, ex.Message)    'V1.00.3379
            End Try
            Try
                With ctlToolbar                                                         '09.09.2010
                    sName = .GetString("SetupMenuItem4.Text")
                End With
                ThisWorkbook.m_tbMan.AddItemToMenu(myPopup, sName, 18, 0, MySheetIndex, True)
            Catch ex As Exception
                LorraTra.General.GerrorMessenger(ModNum, 11, ex.Message)    'V1.00.3380
            End Try
            Try
                With ctlToolbar                                                         '09.09.2010
                    sName = .GetString("SetupMenuItem5.Text")
                End With
                ThisWorkbook.m_tbMan.AddItemToMenu(myPopup, sName, 19, 0, MySheetIndex, False)
            Catch ex As Exception
                LorraTra.General.GerrorMessenger(ModNum, 12, ex.Message)    'V1.00.3380
            End Try
            Try
                With ctlToolbar                                                         '09.09.2010
                    sName = .GetString("SetupMenuItem6.Text")
                End With
                ThisWorkbook.m_tbMan.AddItemToMenu(myPopup, sName, 20, 0, MySheetIndex, False)
            Catch ex As Exception
                LorraTra.General.GerrorMessenger(ModNum, 13, ex.Message)    'V1.00.3381
            End Try
            Try                                                                         '09.09.2010
                ' The caption reflects the current preference: when the section is shown, the item
                ' offers caption 2, the one ShowHideJobDetails sets after showing it; when the
                ' section is hidden, it offers caption 1.
                If ThisWorkbook.m_Prefs.ShowProjectSection Then
                    sName = ctlToolbar.GetString("ShowHideMenu2.Text")
                Else
                    sName = ctlToolbar.GetString("ShowHideMenu1.Text")
                End If
                ThisWorkbook.m_tbMan.AddItemToMenu(myPopup, sName, 21, 183, MySheetIndex, True)
            Catch ex As Exception
                LorraTra.General.GerrorMessenger(ModNum, 14, ex.Message)    'V1.00.3376
            End Try
            Try                                                                         '09.09.2010
                If ThisWorkbook.m_Prefs.ShowFormulaSection Then
                    sName = ctlToolbar.GetString("ShowHideMenu4.Text")
                Else
                    sName = ctlToolbar.GetString("ShowHideMenu3.Text")
                End If
                ThisWorkbook.m_tbMan.AddItemToMenu(myPopup, sName, 22, 183, MySheetIndex, False)
            Catch ex As Exception
                LorraTra.General.GerrorMessenger(ModNum, 15, ex.Message)    'V1.00.3376
            End Try
            Try                                                                         '09.09.2010
                If ThisWorkbook.m_Prefs.ShowSummarySection Then
                    sName = ctlToolbar.GetString("ShowHideMenu6.Text")
                Else
                    sName = ctlToolbar.GetString("ShowHideMenu5.Text")
                End If
                ThisWorkbook.m_tbMan.AddItemToMenu(myPopup, sName, 23, 183, MySheetIndex, False)
            Catch ex As Exception
                LorraTra.General.GerrorMessenger(ModNum, 16, ex.Message)    'V1.00.3380
            End Try
        Catch
        End Try

        ' Test data popup: save report, load report, merge report and memory download, matched by
        ' their captions in Dispatch(String).
        Try                                                                         '09.09.2010
            With ctlToolbar
                sName = .GetString("LiveDataToolbarButton4.Text")
                sTip = .GetString("LiveDataToolbarButton4.ToolTipText")
            End With
            myPopup = ThisWorkbook.m_tbMan.AddMenuToBar(oSubMenuItems, sName, sTip)
            Try
                With ctlToolbar                                                         '09.09.2010
                    sName = .GetString("TestDataMenuItem1.Text")
                End With
                ThisWorkbook.m_tbMan.AddItemToMenu(myPopup, sName, 24, 0, MySheetIndex, False)
            Catch ex As Exception
                LorraTra.General.GerrorMessenger(ModNum, 17, ex.Message)    'V1.00.3381
            End Try
            Try
                With ctlToolbar                                                         '09.09.2010
                    sName = .GetString("TestDataMenuItem4.Text")
                End With
                ThisWorkbook.m_tbMan.AddItemToMenu(myPopup, sName, 25, 0, MySheetIndex, True)
            Catch ex As Exception
                LorraTra.General.GerrorMessenger(ModNum, 18, ex.Message)    'V1.00.3381
            End Try

            Try
                With ctlToolbar                                                         '09.09.2010
                    sName = .GetString("TestDataMenuItem5.Text")
                End With
                ThisWorkbook.m_tbMan.AddItemToMenu(myPopup, sName, 26, 0, MySheetIndex, False)
            Catch ex As Exception
                LorraTra.General.GerrorMessenger(ModNum, 19, ex.Message)    'V1.00.3381
            End Try
            Try
                With ctlToolbar
                    sName = .GetString("TestDataMenuItem6.Text")

                End With
                ThisWorkbook.m_tbMan.AddItemToMenu(myPopup, sName, 27, 0, MySheetIndex, True)
            Catch ex As Exception
                LorraTra.General.GerrorMessenger(ModNum, 20, ex.Message)    'V1.00.3381
            End Try

        Catch
        End Try

        ' Clear popup. Its five captions map in Dispatch(String) to the LDcmd values AllData,
        ' ProjData, TestData, AtoBData and BtoAData, in that order.
        Try                                                                         '09.09.2010
            With ctlToolbar
                sName = .GetString("LiveDataToolbarButton5.Text")
                sTip = .GetString("LiveDataToolbarButton5.ToolTipText")
            End With
            myPopup = ThisWorkbook.m_tbMan.AddMenuToBar(oSubMenuItems, sName, sTip)

            Try
                With ctlToolbar                                                         '09.09.2010
                    sName = .GetString("ClearMenuItem1.Text")
                End With
                ThisWorkbook.m_tbMan.AddItemToMenu(myPopup, sName, 28, 1088, MySheetIndex, False)
            Catch ex As Exception
                LorraTra.General.GerrorMessenger(ModNum, 21, ex.Message)    'V1.00.3382
            End Try
            Try
                With ctlToolbar                                                         '09.09.2010
                    sName = .GetString("ClearMenuItem2.Text")
                End With
                ThisWorkbook.m_tbMan.AddItemToMenu(myPopup, sName, 29, 0, MySheetIndex, False)
            Catch ex As Exception
                LorraTra.General.GerrorMessenger(ModNum, 22, ex.Message)    'V1.00.3383
            End Try
            Try
                With ctlToolbar                                                         '09.09.2010
                    sName = .GetString("ClearMenuItem3.Text")
                End With
                ThisWorkbook.m_tbMan.AddItemToMenu(myPopup, sName, 30, 0, MySheetIndex, False)
            Catch ex As Exception
                LorraTra.General.GerrorMessenger(ModNum, 23, ex.Message)    'V1.00.3384
            End Try
            Try
                With ctlToolbar                                                         '09.09.2010
                    sName = .GetString("ClearMenuItem4.Text")
                End With
                ThisWorkbook.m_tbMan.AddItemToMenu(myPopup, sName, 31, 0, MySheetIndex, True)
            Catch ex As Exception
                LorraTra.General.GerrorMessenger(ModNum, 24, ex.Message)    'V1.00.3383
            End Try
            Try
                With ctlToolbar                                                         '09.09.2010
                    sName = .GetString("ClearMenuItem5.Text")
                End With
                ThisWorkbook.m_tbMan.AddItemToMenu(myPopup, sName, 32, 0, MySheetIndex, False)
            Catch ex As Exception
                LorraTra.General.GerrorMessenger(ModNum, 25, ex.Message)    'V1.00.3385
            End Try
        Catch
        End Try

        ' The jump button is added last, after the three popups.
        Try
            ThisWorkbook.m_tbMan.GetJumpNameTip(sName, sTip)
            ThisWorkbook.m_tbMan.AddButtonToBar(oSubMenuItems, sName, 1, sTip, 983, MySheetIndex)                    'V1.00.3946
        Catch ex As Exception
            LorraTra.General.GerrorMessenger(ModNum, 26, ex.Message)    'V1.00.3385     
        End Try
        ' Lets pending window messages run so that the rebuilt bar is drawn before control
        ' returns.
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Binds sheet cells to XPaths of ThisWorkbook.LDxmlMap, section by section. Returns False
    ''' without a message when the application has no XML support. A section that throws adds its
    ''' name to Dump, and any entry in Dump at the end produces error 41 and a False result. An
    ''' unexpected outer error is reported as 27 with Dump attached, and Dump is then cleared so
    ''' that no second message follows.
    ''' </summary>
    Private Function CreateXMLMap() As Boolean
        Dim bRet As Boolean = False
        Dim MapField As System.Collections.ArrayList
        Dim MapPath As String
        Dim kitsdata As Excel.Range
        Dim RangeName, Dump As String

        Try
            If Not KitsApplication.ArbitraryXMLSupportAvailable() Then Exit Function
        Catch
            Exit Function
        End Try

        MapField = New System.Collections.ArrayList()
        Dump = ""
        Try
            ' 1. Job Details, A Terminal, B Terminal
            MapPath = "/KITS/Project_x0020_Data/"
            Try
                ' Walks down B4 to B8 for five project fields; the G and M columns follow the same
                ' pattern, and the two address cells are bound one each.
                kitsdata = mysheet.Range(JobDetailsCol1)
                kitsdata.XPath.SetValue(ThisWorkbook.LDxmlMap, MapPath & "Job_x0020_No")
                kitsdata = kitsdata.Offset(1, 0)
                kitsdata.XPath.SetValue(ThisWorkbook.LDxmlMap, MapPath & "Subject")
                kitsdata = kitsdata.Offset(1, 0)
                kitsdata.XPath.SetValue(ThisWorkbook.LDxmlMap, MapPath & "Section")
                kitsdata = kitsdata.Offset(1, 0)
                kitsdata.XPath.SetValue(ThisWorkbook.LDxmlMap, MapPath & "Circuit_x0020_ID")            'V1.00.2094
                kitsdata = kitsdata.Offset(1, 0)
                kitsdata.XPath.SetValue(ThisWorkbook.LDxmlMap, MapPath & "Route")

                kitsdata = mysheet.Range(JobDetailsCol2)
                kitsdata.XPath.SetValue(ThisWorkbook.LDxmlMap, MapPath & "Project")
                kitsdata = kitsdata.Offset(1, 0)
                kitsdata.XPath.SetValue(ThisWorkbook.LDxmlMap, MapPath & "Stage")
                kitsdata = kitsdata.Offset(1, 0)
                kitsdata.XPath.SetValue(ThisWorkbook.LDxmlMap, MapPath & "Duct")
                kitsdata = kitsdata.Offset(1, 0)
                kitsdata.XPath.SetValue(ThisWorkbook.LDxmlMap, MapPath & "Cable")
                kitsdata = kitsdata.Offset(1, 0)
                kitsdata.XPath.SetValue(ThisWorkbook.LDxmlMap, MapPath & "Sheath")

                kitsdata = mysheet.Range(JobDetailsCol3)                                                 '          V1.00.2094
                kitsdata.XPath.SetValue(ThisWorkbook.LDxmlMap, MapPath & "Date")
                kitsdata = kitsdata.Offset(1, 0)
                kitsdata.XPath.SetValue(ThisWorkbook.LDxmlMap, MapPath & "Report_x0020_No")
                kitsdata = kitsdata.Offset(1, 0)
                kitsdata.XPath.SetValue(ThisWorkbook.LDxmlMap, MapPath & "Chann_x0020_Link")
                kitsdata = kitsdata.Offset(1, 0)
                kitsdata.XPath.SetValue(ThisWorkbook.LDxmlMap, MapPath & "Drawing_x0020_No")
                kitsdata = kitsdata.Offset(1, 0)
                kitsdata.XPath.SetValue(ThisWorkbook.LDxmlMap, MapPath & "Other")

                kitsdata = mysheet.Range(AddressCol1)                                                 '          V1.00.2150
                kitsdata.XPath.SetValue(ThisWorkbook.LDxmlMap, MapPath & "Address_x0020_A")

                kitsdata = mysheet.Range(AddressCol2)                                                 '          V1.00.2150
                kitsdata.XPath.SetValue(ThisWorkbook.LDxmlMap, MapPath & "Address_x0020_B")

            Catch
                Dump = "Project Data, "
            End Try

            MapPath = "/KITS/A_x0020_Terminal/"
            ' Terminal A fields run rightwards from B11 across eight cells (B11 to I11), and
            ' terminal B uses the same eight fields on row 12.
            kitsdata = mysheet.Range(TerminalCell)
            Try
                kitsdata.XPath.SetValue(ThisWorkbook.LDxmlMap, MapPath & "Terminal_x0020_ID")
                kitsdata = kitsdata.Offset(0, 1)
                kitsdata.XPath.SetValue(ThisWorkbook.LDxmlMap, MapPath & "Sheath_x0020_ID")
                kitsdata = kitsdata.Offset(0, 1)
                kitsdata.XPath.SetValue(ThisWorkbook.LDxmlMap, MapPath & "Source_x0020_Type")
                kitsdata = kitsdata.Offset(0, 1)
                kitsdata.XPath.SetValue(ThisWorkbook.LDxmlMap, MapPath & "Source_x0020_SN")
                kitsdata = kitsdata.Offset(0, 1)
                kitsdata.XPath.SetValue(ThisWorkbook.LDxmlMap, MapPath & "Meter_x0020_Type")
                kitsdata = kitsdata.Offset(0, 1)
                kitsdata.XPath.SetValue(ThisWorkbook.LDxmlMap, MapPath & "Meter_x0020_SN")
                kitsdata = kitsdata.Offset(0, 1)
                kitsdata.XPath.SetValue(ThisWorkbook.LDxmlMap, MapPath & "Cal_x0020_YN")
                kitsdata = kitsdata.Offset(0, 1)
                kitsdata.XPath.SetValue(ThisWorkbook.LDxmlMap, MapPath & "Operator_x0020_Name")                    'V1.00.2178
            Catch
                Dump &= "A Terminal, "
            End Try

            MapPath = "/KITS/B_x0020_Terminal/"
            kitsdata = mysheet.Range(TerminalCell).Offset(1, 0)
            Try
                kitsdata.XPath.SetValue(ThisWorkbook.LDxmlMap, MapPath & "Terminal_x0020_ID")
                kitsdata = kitsdata.Offset(0, 1)
                kitsdata.XPath.SetValue(ThisWorkbook.LDxmlMap, MapPath & "Sheath_x0020_ID")
                kitsdata = kitsdata.Offset(0, 1)
                kitsdata.XPath.SetValue(ThisWorkbook.LDxmlMap, MapPath & "Source_x0020_Type")
                kitsdata = kitsdata.Offset(0, 1)
                kitsdata.XPath.SetValue(ThisWorkbook.LDxmlMap, MapPath & "Source_x0020_SN")
                kitsdata = kitsdata.Offset(0, 1)
                kitsdata.XPath.SetValue(ThisWorkbook.LDxmlMap, MapPath & "Meter_x0020_Type")
                kitsdata = kitsdata.Offset(0, 1)
                kitsdata.XPath.SetValue(ThisWorkbook.LDxmlMap, MapPath & "Meter_x0020_SN")
                kitsdata = kitsdata.Offset(0, 1)
                kitsdata.XPath.SetValue(ThisWorkbook.LDxmlMap, MapPath & "Cal_x0020_YN")
                kitsdata = kitsdata.Offset(0, 1)
                kitsdata.XPath.SetValue(ThisWorkbook.LDxmlMap, MapPath & "Operator_x0020_Name")                    'V1.00.2178
            Catch
                Dump &= "B Terminal, "
            End Try

            ' 2. Cable Details
            MapPath = "/KITS/Cable_x0020_Details/"
            Try
                ' First cable column C15 to C20 carries six fields and the second column G15 to
                ' G19 carries five, in the order listed.
                kitsdata = mysheet.Range(CableDetailsCol1)
                kitsdata.XPath.SetValue(ThisWorkbook.LDxmlMap, MapPath & "Fibre_x0020_Count")
                kitsdata = kitsdata.Offset(1, 0)
                kitsdata.XPath.SetValue(ThisWorkbook.LDxmlMap, MapPath & "Fibre_x0020_Type")
                kitsdata = kitsdata.Offset(1, 0)
                kitsdata.XPath.SetValue(ThisWorkbook.LDxmlMap, MapPath & "Connector_x0020_Type_x0020_A")
                kitsdata = kitsdata.Offset(1, 0)
                kitsdata.XPath.SetValue(ThisWorkbook.LDxmlMap, MapPath & "Connector_x0020_Type_x0020_B")
                kitsdata = kitsdata.Offset(1, 0)
                kitsdata.XPath.SetValue(ThisWorkbook.LDxmlMap, MapPath & "Reference_x0020_Method")                 'V1.00.2006
                kitsdata = kitsdata.Offset(1, 0)
                kitsdata.XPath.SetValue(ThisWorkbook.LDxmlMap, MapPath & "Reference_x0020_Type")

                kitsdata = mysheet.Range(CableDetailsCol2)
                kitsdata.XPath.SetValue(ThisWorkbook.LDxmlMap, MapPath & "Fibre_x0020_Cable_x0020_Length")         'V1.00.2048
                kitsdata = kitsdata.Offset(1, 0)
                kitsdata.XPath.SetValue(ThisWorkbook.LDxmlMap, MapPath & "Number_x0020_Of_x0020_Splices")          'V1.00.1005
                kitsdata = kitsdata.Offset(1, 0)
                kitsdata.XPath.SetValue(ThisWorkbook.LDxmlMap, MapPath & "Number_x0020_Of_x0020_Connectors")
                kitsdata = kitsdata.Offset(1, 0)
                kitsdata.XPath.SetValue(ThisWorkbook.LDxmlMap, MapPath & "Number_x0020_Of_x0020_Devices")          'V1.00.2311
                kitsdata = kitsdata.Offset(1, 0)
                kitsdata.XPath.SetValue(ThisWorkbook.LDxmlMap, MapPath & "Test_x0020_Direction")                   'V1.00.2147
            Catch
                Dump &= "Cable Details, "
            End Try

            ' 3. PassFail Formula
            MapField.Clear()
            MapField.Add("Wavelength")
            MapField.Add("Fiber_x0020_Attenuation")
            MapField.Add("Splice_x0020_Loss")
            MapField.Add("Connector_x0020_Loss")
            MapField.Add("Connector_x0020_Loss_x0020_Other")      'V1.00.2311
            MapField.Add("Device_x0020_Loss")
            MapField.Add("Uncertainty")
            MapField.Add("Limit_x0020_Formula")
            MapField.Add("Max_x0020_Loss_x0020_Formula")
            MapField.Add("ORL_x0020_Formula")

            'V1.00.2362 modified for .NET 2003 retire xmlSchema and xmlMapPath,xmlDataField,xmlDataType arraylists V1.00.2382 added error messages

            MapPath = "/KITS/PassFail_x0020_Formula1/"              'XML data-map definitions
            ' All four wavelength columns are bound, each under its own PassFail_Formula element,
            ' whatever the configured wavelength count is.
            kitsdata = mysheet.Range(PassFailFormulaCell)
            Try
                For Each RangeName In MapField                                  'Colums of cells as lines
                    kitsdata.XPath.SetValue(ThisWorkbook.LDxmlMap, MapPath & RangeName)
                    kitsdata = kitsdata.Offset(1, 0)
                Next
            Catch
                Dump &= "Fass Fail Formula1, "
            End Try


            MapPath = "/KITS/PassFail_x0020_Formula2/"              'XML data-map definitions
            kitsdata = mysheet.Range(PassFailFormulaCell).Offset(0, 1)
            Try
                For Each RangeName In MapField                                  'Colums of cells as lines
                    kitsdata.XPath.SetValue(ThisWorkbook.LDxmlMap, MapPath & RangeName)
                    kitsdata = kitsdata.Offset(1, 0)
                Next
            Catch
                Dump &= "Fass Fail Formula2, "
            End Try

            MapPath = "/KITS/PassFail_x0020_Formula3/"              'XML data-map definitions
            kitsdata = mysheet.Range(PassFailFormulaCell).Offset(0, 2)
            Try
                For Each RangeName In MapField                                  'Colums of cells as lines
                    kitsdata.XPath.SetValue(ThisWorkbook.LDxmlMap, MapPath & RangeName)
                    kitsdata = kitsdata.Offset(1, 0)
                Next
            Catch
                Dump &= "Fass Fail Formula3, "
            End Try

            MapPath = "/KITS/PassFail_x0020_Formula4/"              'XML data-map definitions
            kitsdata = mysheet.Range(PassFailFormulaCell).Offset(0, 3)
            Try
                For Each RangeName In MapField                                  'Colums of cells as lines
                    kitsdata.XPath.SetValue(ThisWorkbook.LDxmlMap, MapPath & RangeName)
                    kitsdata = kitsdata.Offset(1, 0)
                Next
            Catch
                Dump &= "Fass Fail Formula4, "
            End Try

            ' 4. Statistical Analysis
            MapField.Clear()
            MapField.Add("Wavelength")
            MapField.Add("Min_x0020_Loss")
            MapField.Add("Ave_x0020_Loss")
            MapField.Add("Max_x0020_Loss")
            MapField.Add("Min_x0020_ORL")
            MapField.Add("Ave_x0020_ORL")
            MapField.Add("Max_x0020_ORL")
            MapPath = "/KITS/Stat_x0020_Analysis/"                  'XML data-map definitions
            ' The column letter is advanced with ChrW(AscW + 1), giving A26, B26 up to G26 for the
            ' seven fields; this stepping works only while the columns stay single letters.
            RangeName = StatAnalysisCol                             'Rows of cells as columns
            Try
                For Each FieldName As String In MapField
                    kitsdata = mysheet.Range(RangeName & StatAnalysisRow)
                    kitsdata.XPath.SetValue(ThisWorkbook.LDxmlMap, MapPath & FieldName)
                    RangeName = ChrW(AscW(RangeName) + 1)
                Next
            Catch
                Dump &= "Stat Analysis, "
            End Try

            ' 5. Live Data Test Data
            MapField.Clear()
            MapField.Add("Test_x0020_Wavelength")           'wavelength
            MapField.Add("A_x0020_Ref")                     'V1.00.4054
            MapField.Add("B_x0020_Power")                   'V1.00.4054
            MapField.Add("AB_x0020_Link_x0020_Loss")
            MapField.Add("B_x0020_Ref")                     'V1.00.4054
            MapField.Add("A_x0020_Power")                   'V1.00.4054
            MapField.Add("BA_x0020_Link_x0020_Loss")
            MapField.Add("AV_x0020_Link_x0020_Loss")        'average link loss
            MapField.Add("IL_x0020_Margin")                 'insertion loss margin
            MapField.Add("A_x0020_Return_x0020_Loss")       'A-Return(Reflectance)
            MapField.Add("B_x0020_Return_x0020_Loss")       'B-Return(Reflectance)
            MapField.Add("ORL_x0020_Margin")
            MapField.Add("Pass_x0020_Fail_x0020_Test")      'pass/fail/margin
            MapField.Add("Test_x0020_Time")                 'V1.00.3127

            MapPath = "/KITS/Test_x0020_Data/"              'XML data-map definitions
            ' Fibre index fields go to A34 and B34, after which kitsdata stands on C34; the
            ' fourteen measurement fields then fill C34 to P34.
            kitsdata = mysheet.Range(TestDataCell)          ' Fibre Index used for Auto-Testing only, None-AutoTest has no fibre ID
            Try
                kitsdata.XPath.SetValue(ThisWorkbook.LDxmlMap, MapPath & "Fibre_x0020_Index1")
                kitsdata.Offset(1, 0).Value() = "1"                 'Dump as read only value, count as 1 to make the path unique
                kitsdata = kitsdata.Offset(0, 1)
                kitsdata.XPath.SetValue(ThisWorkbook.LDxmlMap, MapPath & "Fibre_x0020_Index2")
                kitsdata.Offset(1, 0).Value() = "1"                 'Dump as read only value, count as 1 to make the path unique
                kitsdata = kitsdata.Offset(0, 1)
            Catch
                Dump &= "Fiber Index, "
            End Try

            Try
                For Each RangeName In MapField                  ' Lines of cells as Columns
                    kitsdata.XPath.SetValue(ThisWorkbook.LDxmlMap, MapPath & RangeName)
                    kitsdata = kitsdata.Offset(0, 1)
                Next
            Catch
                Dump &= "Test Data, "
            End Try
        Catch ex As Exception
            LorraTra.General.GerrorMessenger(ModNum, 27, ex.Message & vbLf & vbLf & Dump)
            Dump = ""
        End Try

        ' Any section name collected in Dump means the map is incomplete, and the method returns
        ' False.
        If Dump <> "" Then
            ' KITS cannot initialise its XML data map
            LorraTra.General.GerrorMessenger(ModNum, 41, LorraTra.General.KITSMsg.GetString("XMLError1.Text") & LorraTra.General.KITSMsg.GetString("SheetName2.Text") & " - " & Dump & vbLf & LorraTra.General.KITSMsg.GetString("XMLError2.Text"))
        Else
            bRet = True
        End If
        CreateXMLMap = bRet
    End Function

    ''' <summary>
    ''' Works in two stages. First the top-level elements are checked (PassFail Formula 2 to 4 only
    ''' when the wavelength count needs them), and a missing one returns False with no message, so
    ''' the sheet is treated as having no XML map. Then every leaf path is checked; missing leaves
    ''' are collected by section into KitsInitErrorMsg, and the result is False. XmlMapQuery returns
    ''' Nothing when no cell is mapped to a path.
    ''' </summary>
    Private Function CheckXMLMap() As Boolean               'Check if the XML map exist in the sheet, used for backward compatibility
        Dim bRet As Boolean
        Dim i As Integer
        Dim DumpStr As String = Nothing, ErrorMsg As String = Nothing

        bRet = False

        Try
            bRet = True
            If mysheet.XmlMapQuery("/KITS/Project_x0020_Data") Is Nothing Then bRet = False
            If mysheet.XmlMapQuery("/KITS/A_x0020_Terminal") Is Nothing Then bRet = False
            If mysheet.XmlMapQuery("/KITS/B_x0020_Terminal") Is Nothing Then bRet = False
            If mysheet.XmlMapQuery("/KITS/Cable_x0020_Details") Is Nothing Then bRet = False
            If mysheet.XmlMapQuery("/KITS/PassFail_x0020_Formula1") Is Nothing Then bRet = False
            If (ThisWorkbook.m_Settings.NumOfWavelength >= 2) Then
                If mysheet.XmlMapQuery("/KITS/PassFail_x0020_Formula2") Is Nothing Then bRet = False
            End If
            If (ThisWorkbook.m_Settings.NumOfWavelength >= 3) Then
                If mysheet.XmlMapQuery("/KITS/PassFail_x0020_Formula3") Is Nothing Then bRet = False
            End If
            If (ThisWorkbook.m_Settings.NumOfWavelength >= 4) Then
                If mysheet.XmlMapQuery("/KITS/PassFail_x0020_Formula4") Is Nothing Then bRet = False
            End If
            If mysheet.XmlMapQuery("/KITS/Test_x0020_Data") Is Nothing Then bRet = False
        Catch ex As Exception
            bRet = False
        End Try

        If bRet = False Then
            ' Returns the default False with ErrorMsg untouched, so KitsInitErrorMsg is not set in
            ' this case.
            Exit Function
        End If

        Try
            Try                                                 ' Project Data
                DumpStr = ""
                If mysheet.XmlMapQuery("/KITS/Project_x0020_Data/Job_x0020_No") Is Nothing Then DumpStr &= "Job No, "
                If mysheet.XmlMapQuery("/KITS/Project_x0020_Data/Subject") Is Nothing Then DumpStr &= "Subject, "
                If mysheet.XmlMapQuery("/KITS/Project_x0020_Data/Section") Is Nothing Then DumpStr &= "Section, "
                If mysheet.XmlMapQuery("/KITS/Project_x0020_Data/Circuit_x0020_ID") Is Nothing Then DumpStr &= "Circuit_x0020_ID, "      'V1.00.2094
                If mysheet.XmlMapQuery("/KITS/Project_x0020_Data/Route") Is Nothing Then DumpStr &= "Route, "

                If mysheet.XmlMapQuery("/KITS/Project_x0020_Data/Project") Is Nothing Then DumpStr &= "Project, "
                If mysheet.XmlMapQuery("/KITS/Project_x0020_Data/Stage") Is Nothing Then DumpStr &= "Stage, "
                If mysheet.XmlMapQuery("/KITS/Project_x0020_Data/Duct") Is Nothing Then DumpStr &= "Duct, "
                If mysheet.XmlMapQuery("/KITS/Project_x0020_Data/Cable") Is Nothing Then DumpStr &= "Cable, "
                If mysheet.XmlMapQuery("/KITS/Project_x0020_Data/Sheath") Is Nothing Then DumpStr &= "Sheath, "

                If mysheet.XmlMapQuery("/KITS/Project_x0020_Data/Date") Is Nothing Then DumpStr &= "Date, "             'V1.00.2094
                If mysheet.XmlMapQuery("/KITS/Project_x0020_Data/Report_x0020_No") Is Nothing Then DumpStr &= "Report No, "
                If mysheet.XmlMapQuery("/KITS/Project_x0020_Data/Chann_x0020_Link") Is Nothing Then DumpStr &= "Chann Link, "
                If mysheet.XmlMapQuery("/KITS/Project_x0020_Data/Drawing_x0020_No") Is Nothing Then DumpStr &= "Drawing No, "
                If mysheet.XmlMapQuery("/KITS/Project_x0020_Data/Other") Is Nothing Then DumpStr &= "Other, "

                If mysheet.XmlMapQuery("/KITS/Project_x0020_Data/Address_x0020_A") Is Nothing Then DumpStr &= "Address A, "             'V1.00.2150
                If mysheet.XmlMapQuery("/KITS/Project_x0020_Data/Address_x0020_B") Is Nothing Then DumpStr &= "Address B, "             'V1.00.2150

                If DumpStr <> "" Then
                    ' ErrorMsg starts as Nothing; concatenation treats Nothing as an empty string,
                    ' so the first section appends cleanly.
                    ErrorMsg = ErrorMsg & "Project Data/" & DumpStr
                End If
            Catch ex As Exception
                ErrorMsg &= "Project Data, "
            End Try

            Try                                                     ' A Terminal
                DumpStr = ""
                If mysheet.XmlMapQuery("/KITS/A_x0020_Terminal/Terminal_x0020_ID") Is Nothing Then DumpStr &= "Terminal ID, "
                If mysheet.XmlMapQuery("/KITS/A_x0020_Terminal/Sheath_x0020_ID") Is Nothing Then DumpStr &= "Sheath ID, "
                If mysheet.XmlMapQuery("/KITS/A_x0020_Terminal/Source_x0020_Type") Is Nothing Then DumpStr &= "Source Type, "
                If mysheet.XmlMapQuery("/KITS/A_x0020_Terminal/Source_x0020_SN") Is Nothing Then DumpStr &= "Source SN, "
                If mysheet.XmlMapQuery("/KITS/A_x0020_Terminal/Meter_x0020_Type") Is Nothing Then DumpStr &= "Meter Type, "
                If mysheet.XmlMapQuery("/KITS/A_x0020_Terminal/Meter_x0020_SN") Is Nothing Then DumpStr &= "Meter SN, "
                If mysheet.XmlMapQuery("/KITS/A_x0020_Terminal/Cal_x0020_YN") Is Nothing Then DumpStr &= "Cal YN, "
                If mysheet.XmlMapQuery("/KITS/A_x0020_Terminal/Operator_x0020_Name") Is Nothing Then DumpStr &= "Operator Name, "      'V1.00.2178
                If DumpStr <> "" Then
                    ErrorMsg = ErrorMsg & "A Terminal/" & DumpStr
                End If
            Catch ex As Exception
                ErrorMsg &= "A Terminal, "
            End Try

            Try                                             ' B Terminal
                DumpStr = ""
                If mysheet.XmlMapQuery("/KITS/B_x0020_Terminal/Terminal_x0020_ID") Is Nothing Then DumpStr &= "Terminal ID, "
                If mysheet.XmlMapQuery("/KITS/B_x0020_Terminal/Sheath_x0020_ID") Is Nothing Then DumpStr &= "Sheath ID, "
                If mysheet.XmlMapQuery("/KITS/B_x0020_Terminal/Source_x0020_Type") Is Nothing Then DumpStr &= "Source Type, "
                If mysheet.XmlMapQuery("/KITS/B_x0020_Terminal/Source_x0020_SN") Is Nothing Then DumpStr &= "Source SN, "
                If mysheet.XmlMapQuery("/KITS/B_x0020_Terminal/Meter_x0020_Type") Is Nothing Then DumpStr &= "Meter Type, "
                If mysheet.XmlMapQuery("/KITS/B_x0020_Terminal/Meter_x0020_SN") Is Nothing Then DumpStr &= "Meter SN, "
                If mysheet.XmlMapQuery("/KITS/B_x0020_Terminal/Cal_x0020_YN") Is Nothing Then DumpStr &= "Cal YN, "
                If mysheet.XmlMapQuery("/KITS/B_x0020_Terminal/Operator_x0020_Name") Is Nothing Then DumpStr &= "Operator Name, "      'V1.00.2178
                If DumpStr <> "" Then
                    ErrorMsg = ErrorMsg & "B Terminal/" & DumpStr
                End If
            Catch ex As Exception
                ErrorMsg &= "B Terminal, "
            End Try

            Try                                             ' Cable Details
                DumpStr = ""
                If mysheet.XmlMapQuery("/KITS/Cable_x0020_Details/Fibre_x0020_Count") Is Nothing Then DumpStr &= "Fibre Count, "
                If mysheet.XmlMapQuery("/KITS/Cable_x0020_Details/Fibre_x0020_Type") Is Nothing Then DumpStr &= "Fibre Type, "
                If mysheet.XmlMapQuery("/KITS/Cable_x0020_Details/Connector_x0020_Type_x0020_A") Is Nothing Then DumpStr &= "Connector Type A, "
                If mysheet.XmlMapQuery("/KITS/Cable_x0020_Details/Connector_x0020_Type_x0020_B") Is Nothing Then DumpStr &= "Connector Type B, "
                If mysheet.XmlMapQuery("/KITS/Cable_x0020_Details/Reference_x0020_Method") Is Nothing Then DumpStr &= "Reference Method, "        'V1.00.2026
                If mysheet.XmlMapQuery("/KITS/Cable_x0020_Details/Reference_x0020_Type") Is Nothing Then DumpStr &= "Reference Type, "

                If mysheet.XmlMapQuery("/KITS/Cable_x0020_Details/Fibre_x0020_Cable_x0020_Length") Is Nothing Then DumpStr &= "Fibre Cable Length, "             'V1.00.2048
                If mysheet.XmlMapQuery("/KITS/Cable_x0020_Details/Number_x0020_Of_x0020_Splices") Is Nothing Then DumpStr &= "Number Of Splices, "            'V1.00.1005
                If mysheet.XmlMapQuery("/KITS/Cable_x0020_Details/Number_x0020_Of_x0020_Connectors") Is Nothing Then DumpStr &= "Number Of Connectors, "
                If mysheet.XmlMapQuery("/KITS/Cable_x0020_Details/Number_x0020_Of_x0020_Devices") Is Nothing Then DumpStr &= "Number Of Devices, "          'V1.00.2311
                If mysheet.XmlMapQuery("/KITS/Cable_x0020_Details/Test_x0020_Direction") Is Nothing Then DumpStr &= "Test Direction, "                       'V1.00.2147

                If DumpStr <> "" Then
                    ErrorMsg = ErrorMsg & "Cable Details/" & DumpStr
                End If
            Catch ex As Exception
                ErrorMsg &= "Cable Details, "
            End Try

            ' Checks only the configured formulas; with two wavelengths, PassFail Formula 1 and 2
            ' are checked.
            For i = 1 To ThisWorkbook.m_Settings.NumOfWavelength    ' PassFail Formulas
                Try
                    DumpStr = ""
                    If mysheet.XmlMapQuery("/KITS/PassFail_x0020_Formula" & CStr(i) & "/Wavelength") Is Nothing Then DumpStr &= "Wavelength, "
                    If mysheet.XmlMapQuery("/KITS/PassFail_x0020_Formula" & CStr(i) & "/Fiber_x0020_Attenuation") Is Nothing Then DumpStr &= "Fiber Attenuation, "
                    If mysheet.XmlMapQuery("/KITS/PassFail_x0020_Formula" & CStr(i) & "/Splice_x0020_Loss") Is Nothing Then DumpStr &= "Splice Loss, "
                    If mysheet.XmlMapQuery("/KITS/PassFail_x0020_Formula" & CStr(i) & "/Connector_x0020_Loss") Is Nothing Then DumpStr &= "Connector Loss, "
                    If mysheet.XmlMapQuery("/KITS/PassFail_x0020_Formula" & CStr(i) & "/Connector_x0020_Loss_x0020_Other") Is Nothing Then DumpStr &= "Connector Loss Other, "      'V1.00.2311
                    If mysheet.XmlMapQuery("/KITS/PassFail_x0020_Formula" & CStr(i) & "/Device_x0020_Loss") Is Nothing Then DumpStr &= "Device Loss, "
                    If mysheet.XmlMapQuery("/KITS/PassFail_x0020_Formula" & CStr(i) & "/Uncertainty") Is Nothing Then DumpStr &= "Uncertainty, "
                    If mysheet.XmlMapQuery("/KITS/PassFail_x0020_Formula" & CStr(i) & "/Limit_x0020_Formula") Is Nothing Then DumpStr &= "Limit Formula, "
                    If mysheet.XmlMapQuery("/KITS/PassFail_x0020_Formula" & CStr(i) & "/Max_x0020_Loss_x0020_Formula") Is Nothing Then DumpStr &= "Max Loss Formula, "
                    If mysheet.XmlMapQuery("/KITS/PassFail_x0020_Formula" & CStr(i) & "/ORL_x0020_Formula") Is Nothing Then DumpStr &= "ORL Formula, "
                    If DumpStr <> "" Then
                        ErrorMsg = ErrorMsg & "PassFail Formula" & CStr(i) & "/" & DumpStr
                    End If
                Catch ex As Exception
                    ErrorMsg &= "PassFail Formula" & CStr(i) & ", "
                End Try
            Next

            Try                                             ' Statistical Analysis
                DumpStr = ""
                If mysheet.XmlMapQuery("/KITS/Stat_x0020_Analysis/Wavelength") Is Nothing Then DumpStr &= "Wavelength, "
                If mysheet.XmlMapQuery("/KITS/Stat_x0020_Analysis/Min_x0020_Loss") Is Nothing Then DumpStr &= "Min Loss, "
                If mysheet.XmlMapQuery("/KITS/Stat_x0020_Analysis/Ave_x0020_Loss") Is Nothing Then DumpStr &= "Ave Loss, "
                If mysheet.XmlMapQuery("/KITS/Stat_x0020_Analysis/Max_x0020_Loss") Is Nothing Then DumpStr &= "Max Loss, "
                If mysheet.XmlMapQuery("/KITS/Stat_x0020_Analysis/Min_x0020_ORL") Is Nothing Then DumpStr &= "Min ORL, "
                If mysheet.XmlMapQuery("/KITS/Stat_x0020_Analysis/Ave_x0020_ORL") Is Nothing Then DumpStr &= "Ave ORL, "
                If mysheet.XmlMapQuery("/KITS/Stat_x0020_Analysis/Max_x0020_ORL") Is Nothing Then DumpStr &= "Max ORL, "
                If DumpStr <> "" Then
                    ErrorMsg = ErrorMsg & "Stat Analysis/" & DumpStr
                End If
            Catch ex As Exception
                ErrorMsg &= "Stat Analysis, "
            End Try

            Try                                             ' Test Data
                DumpStr = ""
                If mysheet.XmlMapQuery("/KITS/Test_x0020_Data/Fibre_x0020_Index1") Is Nothing Then DumpStr &= "Fibre Index1, "
                If mysheet.XmlMapQuery("/KITS/Test_x0020_Data/Fibre_x0020_Index2") Is Nothing Then DumpStr &= "Fibre Index2, "                     ' 6.10.05
                If mysheet.XmlMapQuery("/KITS/Test_x0020_Data/Test_x0020_Wavelength") Is Nothing Then DumpStr &= "Test Wavelength, "

                If mysheet.XmlMapQuery("/KITS/Test_x0020_Data/A_x0020_Ref") Is Nothing Then DumpStr &= "A Ref, "                                             'V1.00.4054
                If mysheet.XmlMapQuery("/KITS/Test_x0020_Data/B_x0020_Power") Is Nothing Then DumpStr &= "B Power, "                                         'V1.00.4054
                If mysheet.XmlMapQuery("/KITS/Test_x0020_Data/AB_x0020_Link_x0020_Loss") Is Nothing Then DumpStr &= "AB Link Loss, "
                If mysheet.XmlMapQuery("/KITS/Test_x0020_Data/B_x0020_Ref") Is Nothing Then DumpStr &= "B Ref, "                                             'V1.00.4054
                If mysheet.XmlMapQuery("/KITS/Test_x0020_Data/A_x0020_Power") Is Nothing Then DumpStr &= "A Power, "                                         'V1.00.4054
                If mysheet.XmlMapQuery("/KITS/Test_x0020_Data/BA_x0020_Link_x0020_Loss") Is Nothing Then DumpStr &= "BA Link Loss, "
                If mysheet.XmlMapQuery("/KITS/Test_x0020_Data/AV_x0020_Link_x0020_Loss") Is Nothing Then DumpStr &= "AV Link Loss, "                     ' 6.10.05     average link attenuation

                If mysheet.XmlMapQuery("/KITS/Test_x0020_Data/IL_x0020_Margin") Is Nothing Then DumpStr &= "IL Margin, "                                     ' 6.10.05     insertion loss margin

                If mysheet.XmlMapQuery("/KITS/Test_x0020_Data/A_x0020_Return_x0020_Loss") Is Nothing Then DumpStr &= "A Return Loss, "
                If mysheet.XmlMapQuery("/KITS/Test_x0020_Data/B_x0020_Return_x0020_Loss") Is Nothing Then DumpStr &= "B Return Loss, "
                If mysheet.XmlMapQuery("/KITS/Test_x0020_Data/ORL_x0020_Margin") Is Nothing Then DumpStr &= "ORL Margin, "
                If mysheet.XmlMapQuery("/KITS/Test_x0020_Data/Pass_x0020_Fail_x0020_Test") Is Nothing Then DumpStr &= "Pass Fail Test, "
                If mysheet.XmlMapQuery("/KITS/Test_x0020_Data/Test_x0020_Time") Is Nothing Then DumpStr &= "Test Time, "           'V1.00.3127
                If DumpStr <> "" Then
                    ErrorMsg = ErrorMsg & "Test Data/" & DumpStr
                End If
            Catch ex As Exception
                ErrorMsg &= "Test Data, "
            End Try
        Catch ex As Exception
            ' Replaces the collected message with the sections gathered so far, plus the leaf list
            ' of the section that failed.
            ErrorMsg = "/KITS/" & ErrorMsg & " - " & DumpStr
        End Try

        ' VB string comparison treats Nothing as equal to "", so when nothing was missing this
        ' takes the Else branch and returns True.
        If ErrorMsg <> "" Then
            'Setup global variable KitsInitErrorMsg to text the message
            ThisWorkbook.KitsInitErrorMsg = LorraTra.General.KITSMsg.GetString("XMLError3.Text") & " " & LorraTra.General.KITSMsg.GetString("SheetName2.Text") & " - " & ErrorMsg & vbLf & vbLf & LorraTra.General.KITSMsg.GetString("XMLError5.Text")
            bRet = False
        Else
            bRet = True
        End If

        CheckXMLMap = bRet
    End Function

    ''' <summary>
    ''' Classifies a cell that LiveDatacells did not claim as a measurement cell. The order of the
    ''' tests matters: the terminal block accepts a selection of up to two cells, and every later
    ''' test requires a single cell. When no test matches, the function returns its default value.
    ''' </summary>
    Private Function LDCellTypeCheck(ByVal Target As Excel.Range) As LDCell
        Dim WavelengthCol As Integer

        Try
            If Not (KitsApplication.Intersect(Target, mysheet.Range(TerminalIDCells)) Is Nothing) And Target.Cells.Count <= 2 Then      'V1.00.4259 count for multiple selected cell, not really necessary to make sure each cell in range selected is same as user cannot select range of cell on screen. Target, if range.
                LDCellTypeCheck = LDCell.LocationPara
                Exit Function
            End If
            If Target.Cells.Count > 1 Then Exit Function                                            'At this point, don't deal with multi-selected cells V1.00.4259

            If Not (KitsApplication.Intersect(Target, mysheet.Range(WavelengthsCells)) Is Nothing) Then      ' LorraTra.dll version 1.00. date 14.09.2008 V1.00.2362
                WavelengthCol = mysheet.Range(WavelengthsCells).Column
                ' Only the configured wavelength columns count. With two wavelengths, L14 gives 12
                ' - 11 = 1, which is less than 2, so it is a setup cell; M14 gives 2, which falls
                ' through.
                If Target.Column - WavelengthCol < ThisWorkbook.m_Settings.NumOfWavelength Then                         'V1.00.3286
                    LDCellTypeCheck = LDCell.TestPara
                    Exit Function
                End If
            End If

            If Not (KitsApplication.Intersect(Target, mysheet.Range(ReferenceTypeCell)) Is Nothing) Then      'V1.00.1011
                LDCellTypeCheck = LDCell.TestPara
                Exit Function
            End If

            If Not (KitsApplication.Intersect(Target, mysheet.Range(TestDirectionCell)) Is Nothing) Then      '2.13
                LDCellTypeCheck = LDCell.TestPara
                Exit Function
            End If

            If Not (KitsApplication.Intersect(Target, mysheet.Range(PassFailFormulaCells)) Is Nothing) Then      'this range include limit     'V1.00.2082
                WavelengthCol = mysheet.Range(PassFailFormulaCells).Column
                ' Same column limit as for the wavelength headers, applied to rows 15 to 23; these
                ' cells open the pass/fail dialog on its second tab.
                If Target.Column - WavelengthCol < ThisWorkbook.m_Settings.NumOfWavelength Then                         'V1.00.3286
                    LDCellTypeCheck = LDCell.PassFailPara2
                    Exit Function
                End If
            End If

            If Not (KitsApplication.Intersect(Target, mysheet.Range(CableParametersCells)) Is Nothing) Then      'V1.00.2065
                WavelengthCol = mysheet.Range(CableParametersCells).Column
                ' Columns count from C, so only offset 0 (column C) and offset 4 (column G, the
                ' last of the five columns) qualify; D16 has offset 1 and does not.
                If Target.Column = WavelengthCol Or Target.Column - WavelengthCol = mysheet.Range(CableParametersCells).Columns.Count - 1 Then
                    LDCellTypeCheck = LDCell.PassFailPara1
                    Exit Function
                End If
            End If

            If Not (KitsApplication.Intersect(Target, mysheet.Range(LengthUnitCell)) Is Nothing) Then      'V1.00.2065
                LDCellTypeCheck = LDCell.PassFailPara1
                Exit Function
            End If

            If Not (KitsApplication.Intersect(Target, mysheet.Range(FibreIDStartCells)) Is Nothing) Then      'V1.00.2065
                ' When fibre IDs are not consecutive, no derived values depend on the start IDs,
                ' so nothing needs to be refreshed.
                If ThisWorkbook.m_CableDetails.FibreIDConsecutive = False Then Exit Function        'V1.00.4043  None-consecutive fibre id, no related parameters to be refreshed
                ' The range is a single row, so Target.Row - m_MeasRow is always 0 here and the
                ' test passes whenever at least one fibre exists.
                If Target.Row - m_MeasRow < ThisWorkbook.m_CableDetails.FibreCount Then
                    LDCellTypeCheck = LDCell.PassFailPara1
                    Exit Function
                End If
            End If                                                      '                   V1.00.2065
        Catch ex As Exception
            LorraTra.General.GerrorMessenger(ModNum, 28, ex.Message)    'V1.00.3377
        End Try
    End Function

    ''' <summary>
    ''' LiveDatacells first decides whether the cell is a measurement cell; reference, power and
    ''' return loss cells are captured along with the event code. Any other cell is classified again
    ''' by LDCellTypeCheck and opens the matching setup dialog.
    ''' </summary>
    Private Sub Dispatch(ByVal Target As Excel.Range, ByVal iEvent As Integer)
        Select Case m_LiveDataCells.CellTypeCheck(Target, iEvent)
            Case LDCell.ReferenceA
                m_LiveDataCells.LiveDataCapture(Target, LDCell.ReferenceA, iEvent)  'custom made LiveDataCapture for REF in separate method below only work with automatic collection '2.25.05

            Case LDCell.PowerA
                m_LiveDataCells.LiveDataCapture(Target, LDCell.PowerA, iEvent)  'custom made LiveDataCapture for POWER in separate method below only work with automatic collection '2.25.05

            Case LDCell.ReturnLossA
                m_LiveDataCells.LiveDataCapture(Target, LDCell.ReturnLossA, iEvent)  'custom made LiveDataCapture for RTLB in separate method below only work with automatic collection '2.25.05
            Case Else
                Select Case LDCellTypeCheck(Target)
                    Case LDCell.LocationPara
                        SetTerminalIdNames()                'update job parameters

                    Case LDCell.TestPara
                        SetTestSetup()

                    Case LDCell.PassFailPara1
                        SetPassFailSetup(1)

                    Case LDCell.PassFailPara2
                        SetPassFailSetup(2)
                End Select
        End Select
    End Sub

    ''' <summary>
    ''' Runs toolbar commands by caption. The captions come from the same resources used in
    ''' CreateSollemexBar, so a changed resource string changes both the menu and the match here.
    ''' Two commands with the same caption would both run the first matching Case.
    ''' </summary>
    Public Sub Dispatch(ByVal CtrlName As String)
        ' The flag stays set for the whole command, so cell writes made by dialogs and refreshes
        ' do not start a cell dispatch; Finally clears it even if a handler throws.
        DoNotRespond = True                                 ' prevent multiple entrance
        Try
        Select Case CtrlName
            ' Command name given as a literal rather than a resource caption, used to refresh the
            ' meter number and the diagram after a connect.
            Case "UpDateSheetOnConnect"
                m_LiveDataCells.UpdateMeterNo()
                m_LiveDataCells.UpdateDiagram()

            Case ctlToolbar.GetString("SetupMenuItem2.Text")                        '09.09.2010
                SetTestSetup()

            Case ctlToolbar.GetString("SetupMenuItem3.Text")                        '09.09.2010
                SetPassFailSetup(1) 'Maybe obsolete if dispatch is not in use

            Case ctlToolbar.GetString("SetupMenuItem1.Text")                        '09.09.2010
                SetTerminalIdNames()                'update job parameters

            Case ctlToolbar.GetString("SetupMenuItem4.Text")                        '09.09.2010
                SetReference()

            Case ctlToolbar.GetString("SetupMenuItem5.Text")                        '09.09.2010
                SetManualEntry()

            Case ctlToolbar.GetString("SetupMenuItem6.Text")                        '09.09.2010
                SetAutotestWaitTime()

            ' The menu shows one of the two captions at any time, depending on the preference, and
            ' both run the same toggle.
            Case ctlToolbar.GetString("ShowHideMenu1.Text"), ctlToolbar.GetString("ShowHideMenu2.Text")                '09.09.2010
                ShowHideJobDetails()                'job displayed then hiden

            Case ctlToolbar.GetString("ShowHideMenu3.Text"), ctlToolbar.GetString("ShowHideMenu4.Text")                '09.09.2010
                ShowHidePassFailSetup()             'Job hidden then displayed

            Case ctlToolbar.GetString("ShowHideMenu5.Text"), ctlToolbar.GetString("ShowHideMenu6.Text")                '09.09.2010
                ShowHideTestSummary()

            Case ctlToolbar.GetString("TestDataMenuItem1.Text")                     '09.09.2010
                m_LiveDataCells.SaveReport(24)

            Case ctlToolbar.GetString("TestDataMenuItem4.Text")                     '09.09.2010
                ' True loads the report and replaces the data; False merges it into the data
                ' already on the sheet.
                SetLoadReport(True)

            Case ctlToolbar.GetString("TestDataMenuItem5.Text")                     '09.09.2010
                SetLoadReport(False)

            Case ctlToolbar.GetString("TestDataMenuItem6.Text")                     '09.09.2010
                SetMemoryDownload()

            Case ctlToolbar.GetString("ClearMenuItem1.Text")                        '09.09.2010
                'Delete all data items (1) except testdata (34)
                m_LiveDataCells.Dispatch(LDcmd.AllData)

            Case ctlToolbar.GetString("ClearMenuItem2.Text")                        '09.09.2010
                'Delete project data items (1-24) except testdata (34)
                m_LiveDataCells.Dispatch(LDcmd.ProjData)

            Case ctlToolbar.GetString("ClearMenuItem3.Text")                        '09.09.2010
                'Delete all live data items of data after MEAS_ROW
                'make sure other live data (above) are not touched.
                m_LiveDataCells.Dispatch(LDcmd.TestData)

            Case ctlToolbar.GetString("ClearMenuItem4.Text")                        '09.09.2010
                'Just delete the Test Type Data same as A scan 
                m_LiveDataCells.Dispatch(LDcmd.AtoBData)

            Case ctlToolbar.GetString("ClearMenuItem5.Text")                        '09.09.2010
                m_LiveDataCells.Dispatch(LDcmd.BtoAData)
        End Select
        Finally
        DoNotRespond = False
        End Try
    End Sub

    ''' <summary>
    ''' Opens the terminal-ID dialog; only OK refreshes the terminal cells and the diagram from the
    ''' settings the dialog changed.
    ''' </summary>
    Private Sub SetTerminalIdNames()
        Dim ret As DialogResult

        ret = ThisWorkbook.m_uimanager.DoTerminalIDNames()
        If ret <> DialogResult.OK Then Exit Sub
        Try
            m_LiveDataCells.UpdateTerminals()
            m_LiveDataCells.UpdateDiagram()
        Catch ex As Exception
            LorraTra.General.GerrorMessenger(ModNum, 29, ex.Message)  'V1.00.3379
        End Try
    End Sub

    ''' <summary>
    ''' Opens the test setup dialog and, on OK, rebuilds the data rows first when the wavelengths
    ''' changed, because the fills and recalculations after it work on those rows.
    ''' </summary>
    Private Sub SetTestSetup()
        Dim ret As DialogResult

        ret = ThisWorkbook.m_uimanager.DoTestSetup()
        If ret <> DialogResult.OK Then Exit Sub

        Try
            If ThisWorkbook.m_Settings.PassFail.WavelengthsChanged Then LDNumWavelenChanged()   'add new '2.7.06    
            m_LiveDataCells.FillPassFailMinMaxRange()                                  'V1.00.3347
            m_LiveDataCells.SettingsChanged()                                            'V1.00.4096
            m_LiveDataCells.UpdateMeterNo()
            m_LiveDataCells.UpdateDiagram()
            m_LiveDataCells.RecalcMinMaxLoss()
            m_LiveDataCells.UpdateTestedCellColor()
        Catch ex As Exception
            LorraTra.General.GerrorMessenger(ModNum, 30, ex.Message)  'V1.00.3386
        End Try
    End Sub

    'MaxLoosUnit
    Private Sub SetPassFailSetup(ByVal iTab As Integer)
        ' The old fibre count is taken before the dialog runs, because the dialog can change
        ' m_CableDetails.FibreCount. On OK, changes to the row layout are applied first and every
        ' dependent range is refreshed afterwards.
        Dim OldFibreCount As Integer
        Dim ret As DialogResult

        OldFibreCount = ThisWorkbook.m_CableDetails.FibreCount
        ret = ThisWorkbook.m_uimanager.DoPassFailSetup(iTab)
        If ret <> DialogResult.OK Then Exit Sub

        Try
            ' The old count is restored around LDNumWavelenChanged so that the wavelength relayout
            ' uses the fibre count the rows were built for; the new count then goes through
            ' LDFibreCntChanged. For example, 12 fibres with 2 wavelengths going to 24 with 3
            ' gives 12 x 3 rows first, then 36 rows inserted from row 71 for fibres 13 to 24.
            If ThisWorkbook.m_Settings.PassFail.WavelengthsChanged Then
                Dim tmp As Integer
                tmp = ThisWorkbook.m_CableDetails.FibreCount
                ThisWorkbook.m_CableDetails.FibreCount = OldFibreCount
                LDNumWavelenChanged()
                ThisWorkbook.m_CableDetails.FibreCount = tmp
                ' LDNumWavelenChanged has just rebuilt every data row, so the formula rebuild
                ' further down is skipped.
                ThisWorkbook.m_Settings.PassFail.FormulaChanged = False
            End If
            If OldFibreCount <> ThisWorkbook.m_CableDetails.FibreCount Then LDFibreCntChanged(OldFibreCount)        'This should be more precise
        Catch ex As Exception
            LorraTra.General.GerrorMessenger(ModNum, 31, ex.Message)  'V1.00.3387
        End Try

        Try
            ' The dialog can change the length unit, so the unit captions are rewritten before the
            ' dependent ranges are refilled.
            UpdateLengthUnit()                                                      ' maxlength unit
            'execute only if required e.g. formula changed.
            ' 01.09.09
            If ThisWorkbook.m_Settings.PassFail.FormulaChanged Then
                m_LiveDataCells.RebuildPFnILMarginFormula()
            End If
            m_LiveDataCells.FillCableDetailsRange()                                     'V1.00.3337
            m_LiveDataCells.FillPassFailMinMaxRange()                                  'V1.00.3347
            m_LiveDataCells.UpdateFibreID()                                             'V1.00.3342
            m_LiveDataCells.UpdateDiagram()
            m_LiveDataCells.RecalcMinMaxLoss()
            m_LiveDataCells.UpdateTestedCellColor()
        Catch ex As Exception
            LorraTra.General.GerrorMessenger(ModNum, 32, ex.Message)  'V1.00.3388
        End Try
    End Sub

    ''' <summary>
    ''' The dialog returns the download choices through ByRef arguments; only OK starts
    ''' FillMemoryData.
    ''' </summary>
    Private Sub SetMemoryDownload()
        Dim dlSet As New LorraTra.DownloadSettings        'V1.00.2109
        Dim ret As DialogResult
        Dim MemoryStartIndex, MemOrgType, FibreCount, FibreStartIndex As Integer

        ret = ThisWorkbook.m_uimanager.DoMemoryDownload(MemoryStartIndex, MemOrgType, FibreCount, FibreStartIndex, dlSet)
        'MemOrgType : enum MemOrgType{mTypeB1ofWL=0, mTypeWL=1,mTypeB=2, mTypeA1ofWL = 3, mTypeA=4, mTypeTableB1ofWL=5, mTypeTableWL=6, mTypeTableB=7, mTypeTableA1ofWL=32+8, mTypeTableA=32+9}  'V1.10v.4285

        If ret <> DialogResult.OK Then Exit Sub
        FillMemoryData(MemoryStartIndex, MemOrgType, FibreCount, FibreStartIndex, dlSet)                                                         'V1.00.2109
    End Sub

    ''' <summary>
    ''' Adds a final tag, writes every tag to a text file in the current directory named with
    ''' today's date, then appends the average time per fibre. At the end the tags run: loop tags,
    ''' "After the For loop", "Finishing FillMemoryData()", and this one.
    ''' </summary>
    Public Sub OutputTimeTags(ByVal iCnt As Integer)                        'V1.00.4228
        Dim avg As Double
        Dim ldt As DateTime
        Dim x As Integer, iFile As Integer
        Dim TaggedFile As String
        Dim dummy As Object = Nothing

        sTimeTag(iTimeTagCnt) = Now
        sTimeComment(iTimeTagCnt) = "Finish DoMemoryDownload()"
        iTimeTagCnt += 1

        TaggedFile = "TimeTagLiveData-" & Format(Today, "yyyyMMdd") & ".txt"                                      'V1.00.4259 
        iFile = FreeFile()
        FileOpen(iFile, TaggedFile, OpenMode.Output, OpenAccess.Write)
        WriteLine(iFile, "KITS Memory Download Time Tag Log 4.10")
        For x = 0 To iTimeTagCnt - 1
            WriteLine(iFile, Format(sTimeTag(x), "HH:mm:ss") & "    " & sTimeComment(x))
        Next

        Try
            ' With iCnt equal to the number of loop passes, the index count-3 is "After the For
            ' loop" and count-3-iCnt is the first loop tag. For example, a count of 10 with iCnt 3
            ' subtracts tag 4 from tag 7 and divides by 3. Any error leaves avg at 0.
            ldt = sTimeTag(iTimeTagCnt - 3)
            ' Each time is turned into seconds of the day, for example 10:02:05 gives 36125.
            avg = CDbl(Format(ldt, "HH")) * 3600 + CDbl(Format(ldt, "mm")) * 60 + CDbl(Format(ldt, "ss"))
            ldt = sTimeTag(iTimeTagCnt - iCnt - 3)
            avg -= CDbl(Format(ldt, "HH")) * 3600 + CDbl(Format(ldt, "mm")) * 60 + CDbl(Format(ldt, "ss"))
            avg = avg / iCnt
        Catch ex As Exception

        End Try

        WriteLine(iFile, "Average time to download data for 1 fibre is " & Format(avg, "#.##") & " seconds")

        FileClose(iFile)
    End Sub                                                                 'V1.00.4228

    Private Sub SetReference()
        ThisWorkbook.m_uimanager.DoSetReference()
    End Sub

    ''' <summary>
    ''' The cells are unlocked whatever the dialog result.
    ''' </summary>
    Private Sub SetManualEntry()
        ThisWorkbook.m_uimanager.DoManualEntry()
        m_LiveDataCells.Unlock()
    End Sub

    Public Sub SetAutotestWaitTime()
        ThisWorkbook.m_uimanager.DoSetAutotestWait()
    End Sub
    'This subroutine may caused infinit event fire trap. Use only when necessary which is the reason V1.00.4093 creatd TestWavelengthCount as integer to save changed. 
    Private Sub LDNumWavelenChanged()
        ' Rows are re-laid only when the layout count differs from the setting. The old block
        ' after row 35 is deleted and a new block is inserted, while row 35 stays in place. For
        ' example, 12 fibres going from 2 to 3 wavelengths deletes rows 36 to 58 (23 rows) and
        ' inserts rows 36 to 70, giving 36 rows from row 35. Every call then rebuilds all fibres
        ' and clears WavelengthsChanged.
        If TestWavelengthCount <> ThisWorkbook.m_Settings.NumOfWavelength Then
            ' -1 means no rows exist yet, so there is nothing to delete.
            If TestWavelengthCount <> -1 Then                                                     ' 09.09.09
                LDDeleteDataRows(m_MeasRow + 1, ThisWorkbook.m_CableDetails.FibreCount * TestWavelengthCount - 1)
            End If
            mysheet.Rows((m_MeasRow + 1) & ":" & m_MeasRow + ThisWorkbook.m_CableDetails.FibreCount * ThisWorkbook.m_Settings.NumOfWavelength - 1).EntireRow.Insert()
            TestWavelengthCount = ThisWorkbook.m_Settings.NumOfWavelength                        ' 09.09.09
        End If

        ' Runs even when the count did not change, which is how a formula-only change gets its
        ' rows rebuilt.
        m_LiveDataCells.LDRebuildDataRows(1, ThisWorkbook.m_CableDetails.FibreCount)
        ThisWorkbook.m_Settings.PassFail.WavelengthsChanged = False
    End Sub

    Private Sub ShowLiveDataSections()
        ' Content protection is lifted so that rows can be hidden; Finally protects the contents
        ' again with UserInterfaceOnly, even when hiding fails.
        mysheet.Protect(DrawingObjects:=False, Contents:=False, Scenarios:=False, UserInterfaceOnly:=False)
        Try
            If ThisWorkbook.m_Prefs.ShowProjectSection Then
                KitsApplication.Range(JobDetailsRows).EntireRow.Hidden = False
            Else
                KitsApplication.Range(JobDetailsRows).EntireRow.Hidden = True
            End If
            If ThisWorkbook.m_Prefs.ShowFormulaSection Then
                KitsApplication.Range(FormulaSectionRows).EntireRow.Hidden = False
            Else
                KitsApplication.Range(FormulaSectionRows).EntireRow.Hidden = True
            End If

            If ThisWorkbook.m_Prefs.ShowSummarySection Then
                KitsApplication.Range(StatAnalysisRows).EntireRow.Hidden = False
            Else
                KitsApplication.Range(StatAnalysisRows).EntireRow.Hidden = True
            End If
        Catch ex As Exception
            LorraTra.General.GerrorMessenger(ModNum, 33, ex.Message)  'V1.00.3389
        Finally
            mysheet.Protect(Contents:=True, Scenarios:=True, UserInterfaceOnly:=True)
        End Try
    End Sub

    ''' <summary>
    ''' Downloads meter memory into the data rows one fibre at a time, adding rows first when the
    ''' requested fibres run past the current fibre count. Every error is reported, and the progress
    ''' form is disposed in Finally.
    ''' </summary>
    Private Sub FillMemoryData(ByVal MemoryStartIndex As Integer, ByVal MemOrgType As Integer, ByVal FibreCount As Integer, ByVal FibreStartIndex As Integer, ByVal dlSelection As LorraTra.DownloadSettings) 'V1.00.2109 'V1.00.2016
        Dim i, iAns, row, Direction, iFibreCount As Integer
        Dim pb As LorraTra.frmProgress = Nothing
        Dim bMeasResult As Boolean = True

        sTimeTag(iTimeTagCnt) = Now                                             'V1.00.4228
        sTimeComment(iTimeTagCnt) = "Upon calling FillMemoryData()"
        iTimeTagCnt += 1
        Try
            iFibreCount = ThisWorkbook.m_CableDetails.FibreCount
            ' Example: 12 fibres and 2 wavelengths, start 10 and count 5, so the last fibre is 14.
            ' Rows 59 to 62 are inserted, FibreCount becomes 14 and fibres 13 and 14 are rebuilt.
            If FibreStartIndex + FibreCount - 1 > iFibreCount Then
                row = m_MeasRow + iFibreCount * ThisWorkbook.m_Settings.NumOfWavelength
                mysheet.Rows(row & ":" & row + (FibreStartIndex + FibreCount - 1 - iFibreCount) * ThisWorkbook.m_Settings.NumOfWavelength - 1).EntireRow.Insert()     'V1.00.4280
                ThisWorkbook.m_CableDetails.FibreCount = FibreStartIndex + FibreCount - 1                                                                               'V1.00.4280
                m_LiveDataCells.LDRebuildDataRows(iFibreCount + 1, FibreStartIndex + FibreCount - 1 - iFibreCount)                                                      'V1.00.4280
            End If
        Catch ex As Exception
            LorraTra.General.GerrorMessenger(ModNum, 34, ex.Message)  'V1.00.3390
        End Try

        ' The direction follows which meter is connected: 1 needs direction 1 enabled with meter
        ' 2, and 2 needs direction 2 with meter 1. Any other combination returns without
        ' downloading, though rows inserted above stay in place.
        If General.IsDirection(1, ThisWorkbook.m_Settings.TestDirections) And ThisWorkbook.m_Settings.ConnectedMeter = 2 Then                        'V1.00.2396 Version 3.12
            Direction = 1
        ElseIf General.IsDirection(2, ThisWorkbook.m_Settings.TestDirections) And ThisWorkbook.m_Settings.ConnectedMeter = 1 Then
            Direction = 2
        Else                                                            'V1.00.4043 Need to exit
            Exit Sub
        End If

        Try
            pb = New LorraTra.frmProgress()                'V1.00.3372
            pb.Maximum = FibreCount
            pb.Show()
            System.Windows.Forms.Application.DoEvents()
            For i = 0 To FibreCount - 1
                sTimeTag(iTimeTagCnt) = Now                                                             'V1.00.4228
                sTimeComment(iTimeTagCnt) = "In the For loop(" & CStr(i) & ")"
                iTimeTagCnt += 1
                ' A failed fibre asks the user whether to go on. No ends the download, and Finally
                ' still disposes the form and writes its tag; Yes continues with bMeasResult set
                ' to False for the later calls.
                If Not m_LiveDataCells.MemFillDataCells(MemoryStartIndex + i, FibreStartIndex + i, Direction, dlSelection, bMeasResult) Then        'V1.00.2396 V1.00.2038
                    'MemFillDataCells failed, ask user if want to continue
                    iAns = MsgBox(ctlToolbar.GetString("LiveDataMsg5.Text") & ControlChars.CrLf & ctlToolbar.GetString("LiveDataMsg6.Text"), MsgBoxStyle.YesNo)
                    If iAns <> MsgBoxResult.Yes Then
                        Exit Sub
                    Else
                        bMeasResult = False
                    End If
                End If
                pb.Value += 1
                System.Windows.Forms.Application.DoEvents()
            Next
            sTimeTag(iTimeTagCnt) = Now
            sTimeComment(iTimeTagCnt) = "After the For loop"
            iTimeTagCnt += 1

            ' Statistics and cell colours are recalculated once after the loop, not after each
            ' fibre.
            m_LiveDataCells.RecalcMinMaxLoss()
            m_LiveDataCells.UpdateTestedCellColor()
        Catch ex As Exception
            LorraTra.General.GerrorMessenger(ModNum, 35, ex.Message)  'V1.00.3391
        Finally
            pb.Dispose()
            sTimeTag(iTimeTagCnt) = Now
            sTimeComment(iTimeTagCnt) = "Finishing FillMemoryData()"
            iTimeTagCnt += 1
        End Try
    End Sub

    ''' <summary>
    ''' Returns a count that is 0 only when the range does not extend the sheet and no checked fibre
    ''' already holds data. Extra fibres add 10 each, and the first fibre found with data adds 1 and
    ''' ends the check.
    ''' </summary>
    Public Function CheckDataExist(ByVal MemoryStartIndex As Integer, ByVal FibreCount As Integer, ByVal FibreStartIndex As Integer, ByVal dlSelection As LorraTra.DownloadSettings) As Integer
        Dim i, iCheckCount, iDirection As Integer
        Dim pb As LorraTra.frmProgress = Nothing

        iTimeTagCnt = 0                                             'V1.00.4228
        sTimeTag(iTimeTagCnt) = Now
        sTimeComment(iTimeTagCnt) = "Before calling CheckDataExist()"
        iTimeTagCnt += 1
        Dim iCnt As Integer = 0
        ' Turns a fibre ID into a 1-based position by subtracting the numeric start that NumFilter
        ' extracts from FibreIDStart1. For example, start 101 and requested 105 gives position 5.
        FibreStartIndex = (FibreStartIndex - CInt(LorraTra.General.NumFilter(ThisWorkbook.m_CableDetails.FibreIDStart1)) + 1)
        ' Fibres past the current count. Position 5 with 10 fibres against a count of 12 gives 2
        ' extra: iCnt starts at 20 and only 8 fibres are checked.
        iCheckCount = FibreStartIndex + FibreCount - ThisWorkbook.m_CableDetails.FibreCount - 1
        If iCheckCount > 0 Then
            iCnt = iCheckCount * 10                          ' assume at least 10 WL etal are missing                 V1.00.3385
            iCheckCount = FibreCount - iCheckCount              'not extended
        Else
            iCheckCount = FibreCount
        End If

        If General.IsDirection(1, ThisWorkbook.m_Settings.TestDirections) And ThisWorkbook.m_Settings.ConnectedMeter = 2 Then                        'V1.00.2396 Version 3.12
            iDirection = 1
        ElseIf General.IsDirection(2, ThisWorkbook.m_Settings.TestDirections) And ThisWorkbook.m_Settings.ConnectedMeter = 1 Then
            iDirection = 2
        Else
            ' With no usable direction, the count so far is returned without checking, and the
            ' finish tag is not written.
            GoTo Done
        End If

        pb = New LorraTra.frmProgress()                'V1.00.3372
        pb.Maximum = iCheckCount
        pb.Show()
        System.Windows.Forms.Application.DoEvents()
        Try
            For i = 0 To iCheckCount - 1
                ' The jump leaves the Try, and Finally still disposes the progress form.
                If m_LiveDataCells.CheckDataExist(MemoryStartIndex + i, FibreStartIndex + i, iDirection, dlSelection) Then      'V1.00.2396 V1.00.2030
                    iCnt += 1
                    GoTo Done
                End If

                pb.Value += 1
                System.Windows.Forms.Application.DoEvents()
            Next
        Catch ex As Exception
        Finally
            pb.Dispose()
        End Try
        sTimeTag(iTimeTagCnt) = Now
        sTimeComment(iTimeTagCnt) = "Finished CheckDataExist()"
        iTimeTagCnt += 1
Done:
        CheckDataExist = iCnt
    End Function

    ''' <summary>
    ''' N is the fibre count the rows were built for, and the current count is read from
    ''' m_CableDetails, so the caller sets the new count first.
    ''' </summary>
    Private Sub LDFibreCntChanged(ByVal N As Integer)  '2005.01.07
        Dim Cnt, dcRow As Integer
        Cnt = ThisWorkbook.m_CableDetails.FibreCount

        Try
            ' Shrinking deletes the tail block. For example, 24 going to 12 fibres with 2
            ' wavelengths deletes 24 rows from row 59. Shrinking to 0 starts at row 35, which
            ' LDDeleteDataRows refuses.
            If Cnt < N Then                                                                         ' 09.09.2009
                LDDeleteDataRows(m_MeasRow + Cnt * ThisWorkbook.m_Settings.NumOfWavelength, (N - Cnt) * ThisWorkbook.m_Settings.NumOfWavelength)
            ElseIf Cnt > N Then                                                                     ' 09.09.2009
                ' Growing inserts after the last existing fibre and rebuilds only the new fibres
                ' N+1 to Cnt.
                dcRow = m_MeasRow + N * ThisWorkbook.m_Settings.NumOfWavelength
                mysheet.Rows(dcRow & ":" & dcRow + (Cnt - N) * ThisWorkbook.m_Settings.NumOfWavelength - 1).EntireRow.Insert()
                m_LiveDataCells.LDRebuildDataRows(N + 1, Cnt - N)

                '2.13.05 for no previous auto refs exists: wavelength count is default at 2,
                'cell selected to position at A35 assume the auto refs is plus.
            End If
        Catch ex As Exception
            LorraTra.General.GerrorMessenger(ModNum, 36, ex.Message)  'V1.00.3392
        End Try
    End Sub

    ''' <summary>
    ''' These four public wrappers pass their ByRef arguments straight through to LiveDatacells, so
    ''' callers can read the current layout.
    ''' </summary>
    Public Sub GetLiveDataJobLayout(ByRef JobCells As LorraTra.JobCellsData)      'V1.00.2319
        m_LiveDataCells.GetLiveDataJobLayout(JobCells)
    End Sub

    Public Sub GetLiveDataStatLayout(ByRef DataRow As Integer, ByRef StatColumns As LorraTra.StatColumnsData)   'V1.00.2319
        m_LiveDataCells.GetLiveDataStatLayout(DataRow, StatColumns)
    End Sub

    Public Sub GetLiveDataDataLayout(ByRef DataRow As Integer, ByRef DataColumns As LorraTra.DataColumnsData)      'V1.00.4093
        m_LiveDataCells.GetLiveDataDataLayout(DataRow, DataColumns)
    End Sub

    Public Sub GetLiveDataPassFailLayout(ByVal Wavelen As Integer, ByRef PassFailRow As Integer, ByRef PassFailCol As Integer)      'V1.00.4093
        m_LiveDataCells.GetLiveDataPassFailLayout(Wavelen, PassFailRow, PassFailCol)
    End Sub

    ''' <summary>
    ''' Parses a report log into ReportLogParas, section by section. The line before each section
    ''' header is read and discarded, and each value is fetched through CheckinLine, with 1 where
    ''' the result is used as text and 2 where it is converted to a number. Returns "" on success;
    ''' otherwise it returns the names of sections that threw, or, when a header is missing, the
    ''' errors so far plus the unexpected line in brackets.
    ''' </summary>
    Private Function CheckInReportParas(ByVal iLogFile As Integer) As String
        Dim i As Integer
        Dim ErrorMsg As String = ""
        Dim line As String
        Dim SectionText As String

        ' ReDim without Preserve clears both arrays to five empty slots (0 to 4) before reading,
        ' so no values are carried over from an earlier report.
        ReDim ReportLogParas.Wavelength(4), ReportLogParas.PassFail.WL(4)
        CheckInReportParas = ""
        line = LineInput(iLogFile)
        ' Without this header nothing is read and the unexpected line is returned.
        If InStr(line, "KITS Report Data Log 4.10", CompareMethod.Binary) > 0 Then      'V1.00.2362
            Try
                line = LineInput(iLogFile)                                                                  ' Job Details
                line = LineInput(iLogFile)

                ' A missing section header ends reading through Terminate, which returns the
                ' unexpected line.
                If InStr(line, "[Project Data]", CompareMethod.Binary) <= 0 Then GoTo Terminate
                ReportLogParas.JobDetail.JobNo = CStr(CheckinLine(iLogFile, "Job No", 1))
                ReportLogParas.JobDetail.Project = CStr(CheckinLine(iLogFile, "Project", 1))
                ReportLogParas.JobDetail.TestDate = CStr(CheckinLine(iLogFile, "Date", 1))
                ReportLogParas.JobDetail.Subject = CStr(CheckinLine(iLogFile, "Subject", 1))
                ReportLogParas.JobDetail.Stage = CStr(CheckinLine(iLogFile, "Stage", 1))
                ReportLogParas.JobDetail.ReportNo = CStr(CheckinLine(iLogFile, "Report No", 1))         'V1.00.2023
                ReportLogParas.JobDetail.Section = CStr(CheckinLine(iLogFile, "Section", 1))
                ReportLogParas.JobDetail.Duct = CStr(CheckinLine(iLogFile, "Duct", 1))
                ReportLogParas.JobDetail.ChannLink = CStr(CheckinLine(iLogFile, "Channel/Perm Link", 1))
                ' The channel/link text is also converted to the enum, which CheckReportParas and
                ' UpdateReportParameters compare with the current setting.
                ReportLogParas.PassFail.ChanLinkTest = m_LiveDataCells.ChanLinkEnum(ReportLogParas.JobDetail.ChannLink)
                ReportLogParas.JobDetail.CircuitID = CStr(CheckinLine(iLogFile, "Circuit ID", 1))       'V1.00.2023
                ReportLogParas.JobDetail.Cable = CStr(CheckinLine(iLogFile, "Cable", 1))
                ReportLogParas.JobDetail.DrawingNo = CStr(CheckinLine(iLogFile, "Drawing No", 1))
                ReportLogParas.JobDetail.Route = CStr(CheckinLine(iLogFile, "Route", 1))
                ReportLogParas.JobDetail.Sheath = CStr(CheckinLine(iLogFile, "Sheath", 1))
                ReportLogParas.JobDetail.Other = CStr(CheckinLine(iLogFile, "Other", 1))
                ReportLogParas.JobDetail.AddressA = CStr(CheckinLine(iLogFile, "Address A", 1))
                ReportLogParas.JobDetail.AddressB = CStr(CheckinLine(iLogFile, "Address B", 1))

            Catch ex As Exception
                ErrorMsg &= "[Project Data], "
            End Try
            Try
                line = LineInput(iLogFile) : line = LineInput(iLogFile)                                                     ' Terminal A
                If InStr(line, "[A Terminal]", CompareMethod.Binary) <= 0 Then GoTo Terminate
                ReportLogParas.JobDetail.TerminalA.TerminalName = CStr(CheckinLine(iLogFile, "Terminal ID", 1))
                ReportLogParas.JobDetail.TerminalA.SheathID = CStr(CheckinLine(iLogFile, "Sheath ID", 1))
                ReportLogParas.JobDetail.TerminalA.SourceType = CStr(CheckinLine(iLogFile, "Source Type", 1))
                ReportLogParas.JobDetail.TerminalA.SourceSN = CStr(CheckinLine(iLogFile, "Source SN", 1))
                ReportLogParas.JobDetail.TerminalA.MeterType = CStr(CheckinLine(iLogFile, "Meter Type", 1))
                ReportLogParas.JobDetail.TerminalA.MeterSN = CStr(CheckinLine(iLogFile, "Meter SN", 1))
                ReportLogParas.JobDetail.TerminalA.CalYN = CStr(CheckinLine(iLogFile, "CAL Y/N", 1))
                ReportLogParas.JobDetail.TerminalA.OperatorName = CStr(CheckinLine(iLogFile, "Operator Name", 1))
            Catch ex As Exception
                ErrorMsg &= "[A Terminal], "
            End Try
            Try
                line = LineInput(iLogFile) : line = LineInput(iLogFile)                                                     ' Terminal B
                If InStr(line, "[B Terminal]", CompareMethod.Binary) <= 0 Then GoTo Terminate
                ReportLogParas.JobDetail.TerminalB.TerminalName = CStr(CheckinLine(iLogFile, "Terminal ID", 1))
                ReportLogParas.JobDetail.TerminalB.SheathID = CStr(CheckinLine(iLogFile, "Sheath ID", 1))
                ReportLogParas.JobDetail.TerminalB.SourceType = CStr(CheckinLine(iLogFile, "Source Type", 1))
                ReportLogParas.JobDetail.TerminalB.SourceSN = CStr(CheckinLine(iLogFile, "Source SN", 1))
                ReportLogParas.JobDetail.TerminalB.MeterType = CStr(CheckinLine(iLogFile, "Meter Type", 1))
                ReportLogParas.JobDetail.TerminalB.MeterSN = CStr(CheckinLine(iLogFile, "Meter SN", 1))
                ReportLogParas.JobDetail.TerminalB.CalYN = CStr(CheckinLine(iLogFile, "CAL Y/N", 1))
                ReportLogParas.JobDetail.TerminalB.OperatorName = CStr(CheckinLine(iLogFile, "Operator Name", 1))
            Catch ex As Exception
                ErrorMsg &= "[B Terminal], "
            End Try

            ' Cable Details
            Try
                line = LineInput(iLogFile) : line = LineInput(iLogFile)                                                     ' Cable Details
                ' The header checked here is "[Formula Data]", and it introduces the cable
                ' details; the wavelength values that follow belong to the same section, with no
                ' header of their own.
                If InStr(line, "[Formula Data]", CompareMethod.Binary) <= 0 Then GoTo Terminate
                ReportLogParas.CableDetail.FibreCount = CInt(CheckinLine(iLogFile, "Fiber Count", 2))          'V1.00.2290
                ReportLogParas.CableDetail.FibreIDStart1 = CStr(CheckinLine(iLogFile, "Fiber ID Start A", 1))  'Modified V1.00.4040
                ReportLogParas.CableDetail.FibreIDStart2 = CStr(CheckinLine(iLogFile, "Fiber ID Start B", 1))  'Modified V1.00.4040
                'V1.00.3377 The following two lines moved down from V1.00.2290 convert the STRING to integer
                If CInt(CheckinLine(iLogFile, "Fiber ID Consecutive", 2)) = 1 Then                          'V1.00.4043
                    ReportLogParas.CableDetail.FibreIDConsecutive = True
                Else                                                                                        'New KITS reports only
                    ReportLogParas.CableDetail.FibreIDConsecutive = False                                   'V1.00.4043
                End If
                ReportLogParas.CableDetail.FibreType = CStr(CheckinLine(iLogFile, "Fiber Type", 1))
                ReportLogParas.CableDetail.ConnectorTypeA = CStr(CheckinLine(iLogFile, "A Connector Type", 1))   'V1.00.2005
                ReportLogParas.CableDetail.ConnectorTypeB = CStr(CheckinLine(iLogFile, "B Connector Type", 1))
                ReportLogParas.CableDetail.ReferenceMethod = CStr(CheckinLine(iLogFile, "Reference Method", 1))
                ReportLogParas.CableDetail.FibreCableLength = CDbl(CheckinLine(iLogFile, "Fiber Length", 2))     'V1.00.3364
                ReportLogParas.CableDetail.TotalSplices = CInt(CheckinLine(iLogFile, "Total Splices", 2))
                ReportLogParas.CableDetail.NumberOfConnectors = CInt(CheckinLine(iLogFile, "Number of Connectors", 2))  'V1.00.2368
                ReportLogParas.CableDetail.NumberOfDevices = CInt(CheckinLine(iLogFile, "Number of Devices", 2))                'V1.00.2311
            Catch ex As Exception
                ErrorMsg &= "[Formula Data], "
            End Try

            ' Wavelen Data
            Try
                ReportLogParas.NumOfWavelength = CInt(CheckinLine(iLogFile, "Number of Wavelength", 2))
                ReportLogParas.PassFail.PassFailFormula = CInt(CheckinLine(iLogFile, "Pass Fail Formula", 2))     'V1.00.2050
                ReportLogParas.PassFail.iStandardIndex = CInt(CheckinLine(iLogFile, "Standard Selected", 2))   '2.7.06
                ReportLogParas.PassFail.SL = CDbl(CheckinLine(iLogFile, "Splice Loss", 2))
                ReportLogParas.PassFail.CT = CDbl(CheckinLine(iLogFile, "Connector Loss", 2))
                ReportLogParas.PassFail.CL = CDbl(CheckinLine(iLogFile, "Connector Loss Other", 2))             'V1.00.2311
                ReportLogParas.PassFail.DL = CDbl(CheckinLine(iLogFile, "Device Loss", 2))
                ReportLogParas.PassFail.UA = CDbl(CheckinLine(iLogFile, "Uncertainty", 2))
                ' Keys get ordinal prefixes, so two wavelengths read "1st Wavelength" through "2nd
                ' ORL Limit". A fifth wavelength jumps straight to the implicit parameters, and
                ' its entries are never read.
                For i = 0 To ReportLogParas.NumOfWavelength - 1
                    Select Case i
                        Case 0
                            SectionText = "1st "
                        Case 1
                            SectionText = "2nd "
                        Case 2
                            SectionText = "3rd "
                        Case 3
                            SectionText = "4th "
                        Case Else
                            GoTo LoadAllWL
                    End Select
                    ReportLogParas.Wavelength(i) = CInt(CheckinLine(iLogFile, SectionText & "Wavelength", 2))
                    ReportLogParas.PassFail.WL(i).FA = CDbl(CheckinLine(iLogFile, SectionText & "Fiber Attenuation", 2))
                    ReportLogParas.PassFail.WL(i).ML = CDbl(CheckinLine(iLogFile, SectionText & "Max Loss", 2))
                    ReportLogParas.PassFail.WL(i).OL = CDbl(CheckinLine(iLogFile, SectionText & "ORL Loss", 2))
                    ReportLogParas.PassFail.WL(i).SimpleLimit = CDbl(CheckinLine(iLogFile, SectionText & "Simple Limit", 2))        'V1.00.1592
                    ReportLogParas.PassFail.WL(i).SimpleLimitR = CDbl(CheckinLine(iLogFile, SectionText & "ORL Limit", 2))          'V1.00.2003
                Next
            Catch ex As Exception
                ErrorMsg &= "Wavelength Data, "
            End Try

LoadAllWL:
            Try
                line = LineInput(iLogFile)
                line = LineInput(iLogFile)
                If InStr(line, "[Implicit Params]", CompareMethod.Binary) <= 0 Then GoTo Terminate
                ReportLogParas.TestDirections = CInt(CheckinLine(iLogFile, "Test Directions", 2))               'V1.00.2051
                ReportLogParas.NumCharDisplay = CInt(CheckinLine(iLogFile, "Num Char Display", 2))              'V1.00.2314
            Catch ex As Exception
                ErrorMsg &= "[Implicit Params], "
            End Try
            ' Partial failures are returned as a list while the values that did parse stay in
            ' ReportLogParas; the caller treats any text as a failed load.
            CheckInReportParas = ErrorMsg
            Exit Function
        End If
Terminate:
        ' Reached from any missing header, including the first line; an empty ErrorMsg still
        ' yields at least "[]", so the caller always sees a failure.
        CheckInReportParas = ErrorMsg & "[" & line & "]"
    End Function

    'Called when loading or merging
    Private Sub UpdateReportParameters(ByVal bJobDetails As Boolean, ByVal bParameters As Boolean, ByVal bMappingDirect As Boolean) 'V1.00.4093
        ' Applies ReportLogParas to the workbook in three guarded steps (job details, fibre count,
        ' parameters) and then refreshes the sheet. Errors are collected and reported once with
        ' code 37. bMappingDirect False swaps the A and B ends.
        Dim i, cnt As Integer
        Dim ErrorMsg As String = ""
        'V1.00.4040 logic to load job details //////////////////////////////////////////////////////
        Try
            If bJobDetails Then
                ThisWorkbook.JobDetailInfo = ReportLogParas.JobDetail               'V1.00.2178
                If bMappingDirect Then
                    ThisWorkbook.m_Settings.TerminalA = ReportLogParas.JobDetail.TerminalA
                    ThisWorkbook.m_Settings.TerminalB = ReportLogParas.JobDetail.TerminalB
                Else
                    ThisWorkbook.m_Settings.TerminalA = ReportLogParas.JobDetail.TerminalB
                    ThisWorkbook.m_Settings.TerminalB = ReportLogParas.JobDetail.TerminalA
                End If
                m_LiveDataCells.LoadJobDetails()
            End If
        Catch ex As Exception
            ErrorMsg &= "Job Dertails, "
        End Try

        Try
            ' A larger report count always grows the rows; the new count is stored before
            ' LDFibreCntChanged, which reads it. A smaller report count shrinks the rows only when
            ' parameters are being loaded.
            If ThisWorkbook.m_CableDetails.FibreCount < ReportLogParas.CableDetail.FibreCount Then
                cnt = ThisWorkbook.m_CableDetails.FibreCount
                ThisWorkbook.m_CableDetails.FibreCount = ReportLogParas.CableDetail.FibreCount
                LDFibreCntChanged(cnt)
            ElseIf ThisWorkbook.m_CableDetails.FibreCount > ReportLogParas.CableDetail.FibreCount Then
                If bParameters Then
                    cnt = ThisWorkbook.m_CableDetails.FibreCount
                    ThisWorkbook.m_CableDetails.FibreCount = ReportLogParas.CableDetail.FibreCount
                    LDFibreCntChanged(cnt)
                End If
            End If
        Catch ex As Exception
            ErrorMsg &= "Fibre Count, "
        End Try
        'set live data sheet paras from ThisWorkbook.m_Setting. 'in the above code writes from report against ThisWorkbook.m_Setting.
        'report change are flaged and detected.
        'consecutive (boolean) is detected by code change above.
        'V1.00.4040 logic to load parameters ////////////////////////////////////////////////////
        Try
            'load parameters eventually to ThisWorkbook.m_Setting cable details
            If bParameters Then
                ' Replaces the whole cable-details structure with the report's; for swapped
                ' mapping the two start IDs are exchanged afterwards.
                ThisWorkbook.m_CableDetails = ReportLogParas.CableDetail
                If bMappingDirect = False Then
                    ThisWorkbook.m_CableDetails.FibreIDStart1 = ReportLogParas.CableDetail.FibreIDStart2
                    ThisWorkbook.m_CableDetails.FibreIDStart2 = ReportLogParas.CableDetail.FibreIDStart1
                End If
                'keep the column categories same as report categories
                TestWavelengthCount = ThisWorkbook.m_Settings.NumOfWavelength

                'load parameters to LiveData spreadsheet ThisWorkbook.m_Setting PassFail
                For i = 0 To ReportLogParas.NumOfWavelength - 1
                    ThisWorkbook.m_Settings.Wavelength(i) = ReportLogParas.Wavelength(i)
                Next

                ' TestWavelengthCount was just set to the count before this change, so
                ' LDNumWavelenChanged re-lays the rows from the old count to the report's count.
                ' For example, 2 to 3 wavelengths deletes the 2-wavelength block and inserts a
                ' 3-wavelength block.
                If ThisWorkbook.m_Settings.NumOfWavelength <> ReportLogParas.NumOfWavelength Then
                    ThisWorkbook.m_Settings.NumOfWavelength = ReportLogParas.NumOfWavelength
                    LDNumWavelenChanged()
                End If
                ThisWorkbook.m_Settings.PassFail.FormulaChanged = False
                'format can be changed by report checkout phase. 10.09.09 V1.00.4040
                If ReportLogParas.PassFail.ChanLinkTest <> ThisWorkbook.m_Settings.PassFail.ChanLinkTest Then
                    If (ReportLogParas.PassFail.ChanLinkTest = LorraTra.LossTestType.Link Or ThisWorkbook.m_Settings.PassFail.ChanLinkTest = LorraTra.LossTestType.Link) Then
                        ThisWorkbook.m_Settings.PassFail.FormulaChanged = True
                    End If
                    'chan link has now been used to set pass fail alarm formula.
                End If
                ' Replaces the pass/fail block with the report's values, keeping the change flags.
                Dim bWLChanged As Boolean = ThisWorkbook.m_Settings.PassFail.WavelengthsChanged
                Dim bFmChanged As Boolean = ThisWorkbook.m_Settings.PassFail.FormulaChanged
                ThisWorkbook.m_Settings.PassFail = ReportLogParas.PassFail  'un-validate 11.09.09
                ThisWorkbook.m_Settings.PassFail.WavelengthsChanged = bWLChanged
                ThisWorkbook.m_Settings.PassFail.FormulaChanged = bFmChanged
                'wavelength values V1.00.4040 one again. reset above again.
                For i = 0 To ThisWorkbook.m_Settings.NumOfWavelength - 1
                    ThisWorkbook.m_Settings.Wavelength(i) = ReportLogParas.Wavelength(i)
                Next

                'our of WL check
                If ThisWorkbook.m_Settings.PassFail.WavelengthsChanged = True Then
                    ' At this point TestWavelengthCount already equals NumOfWavelength, so either
                    ' flag only rebuilds the data rows and clears WavelengthsChanged, without a
                    ' new layout.
                    LDNumWavelenChanged()
                ElseIf ThisWorkbook.m_Settings.PassFail.FormulaChanged = True Then
                    LDNumWavelenChanged()
                End If
                'Implicit variables 
                ThisWorkbook.m_Settings.TestDirections = ReportLogParas.TestDirections
                ThisWorkbook.m_Settings.NumCharDisplay = ReportLogParas.NumCharDisplay
            End If
        Catch ex As Exception
            ErrorMsg &= "Update Parameters, "
        End Try

        'Reflect change on spreadsheet     'Data overwritting is done at EVT_DATA_ACTIVATE/CHANGE/DEACTIVATE modes
        Try
            ' Writes the updated settings back to the sheet, with the terminals and cable ranges
            ' first and the diagram last.
            m_LiveDataCells.UpdateTerminals()
            m_LiveDataCells.SettingsChanged()
            'update the connectors earlier 11.09.09 V1.00.4040
            m_LiveDataCells.FillCableDetailsRange()                                     'V1.00.3337
            m_LiveDataCells.FillPassFailMinMaxRange()                               'V1.00.3347
            m_LiveDataCells.UpdateDiagram()
        Catch ex As Exception
            ErrorMsg &= "Update Sheet, "
        End Try

        If ErrorMsg <> "" Then
            LorraTra.General.GerrorMessenger(ModNum, 37, ErrorMsg)  'V1.00.3393
        End If
    End Sub

    ''' <summary>
    ''' Full replacement: all report parameters are applied with direct mapping, then test data is
    ''' read in fibre-major order (for each fibre, wavelengths 1 to N), so the file must list its
    ''' entries in that order, and the "[End]" header is expected last.
    ''' </summary>
    Private Function LoadReportData(ByVal iLogFile As Integer) As String
        Dim i, iFibre As Integer
        Dim ErrorMsg As String
        Dim Dummy As String = ""
        Dim line As String

        ErrorMsg = ""
        Try
            UpdateReportParameters(True, True, True)                                        'V1.00.4093
        Catch ex As Exception
            ErrorMsg &= "[Report Parameters], "
        End Try

        Try
            ' Live Data
            line = LineInput(iLogFile) : line = LineInput(iLogFile)
            If InStr(line, "[Test Data]", CompareMethod.Binary) <= 0 Then GoTo Terminate
            For iFibre = 0 To ThisWorkbook.m_CableDetails.FibreCount - 1                         ' cable length is not used all 0
                For i = 1 To ThisWorkbook.m_Settings.NumOfWavelength
                    m_LiveDataCells.CheckinTestData(iLogFile, iFibre, i)
                Next
            Next
            m_LiveDataCells.RecalcMinMaxLoss()                  'V1.00.3349
        Catch ex As Exception
            ErrorMsg &= "[Test Data], "
        End Try

        Try
            line = LineInput(iLogFile) : line = LineInput(iLogFile)
            If InStr(line, "[End]", CompareMethod.Binary) <= 0 Then GoTo Terminate
            m_LiveDataCells.UpdateTestedCellColor()
        Catch ex As Exception
            ErrorMsg &= "[End], "
        End Try
        Dummy = ErrorMsg

Terminate:
        LoadReportData = Dummy
    End Function

    'Note original Version 2: Function overload of CheckReportPara(bLoadNotMerge As Boolean)
    Private Function CheckReportParas(ByVal bLoadNotMerge As Boolean) As Boolean    'original V2 name choice = CheckReportParas2
        ' Lists the differences between the report and the current settings under an intro line; j
        ' holds the intro's length, so an unchanged length means no differences and True is
        ' returned without asking. Otherwise the user confirms with Yes/No. WavelengthsChanged is
        ' set even when the user declines.
        Dim bRet As Boolean = False
        Dim i, j As Integer
        Dim ErrorMsg, SecondMsg As String
        Dim bWavelenChanged As Boolean

        Try
            ErrorMsg = ctlToolbar.GetString("LiveDataMsg10.Text") & vbLf & vbLf
            j = Len(ErrorMsg)
            bWavelenChanged = False

            If ThisWorkbook.m_Settings.NumOfWavelength <> ReportLogParas.NumOfWavelength Then
                bWavelenChanged = True
            End If
            ' Only the report's wavelengths are compared. Current 1310 and 1550 against a report
            ' with 1310 and 1625 marks a change at index 1.
            For i = 0 To ReportLogParas.NumOfWavelength - 1
                If ThisWorkbook.m_Settings.Wavelength(i) <> ReportLogParas.Wavelength(i) Then
                    bWavelenChanged = True
                End If
            Next
            If bWavelenChanged Then
                ErrorMsg = ErrorMsg & "* " & ReportLogParas.NumOfWavelength & ctlToolbar.GetString("LiveDataMsg13.Text")
                For i = 0 To ReportLogParas.NumOfWavelength - 1
                    ErrorMsg = ErrorMsg & ReportLogParas.Wavelength(i)
                    If i < ReportLogParas.NumOfWavelength - 1 Then
                        ErrorMsg = ErrorMsg & ", "
                    Else
                        ErrorMsg = ErrorMsg & vbLf
                    End If
                Next
            End If
            ThisWorkbook.m_Settings.PassFail.WavelengthsChanged = bWavelenChanged       'V1.00.3363

            If ReportLogParas.JobDetail.ChannLink <> m_LiveDataCells.ChanLinkText(ThisWorkbook.m_Settings.PassFail.ChanLinkTest) Then
                ErrorMsg = ErrorMsg & "* " & ctlToolbar.GetString("LiveDataMsg22.Text") & ReportLogParas.JobDetail.ChannLink & vbLf       'V1.00.4040
            End If

            If ReportLogParas.CableDetail.FibreCount <> ThisWorkbook.m_CableDetails.FibreCount Then
                ErrorMsg = ErrorMsg & "* " & ctlToolbar.GetString("LiveDataMsg14.Text") & ReportLogParas.CableDetail.FibreCount & vbLf
            End If
            ' Start IDs are compared as strings, so "1" and "01" count as different.
            If CStr(ThisWorkbook.m_CableDetails.FibreIDStart1) <> ReportLogParas.CableDetail.FibreIDStart1 Or CStr(ThisWorkbook.m_CableDetails.FibreIDStart2) <> ReportLogParas.CableDetail.FibreIDStart2 Then     'V1.00.2097
                ErrorMsg = ErrorMsg & "* " & ctlToolbar.GetString("LiveDataMsg15.Text") & " A = " & ReportLogParas.CableDetail.FibreIDStart1 & ", B = " & ReportLogParas.CableDetail.FibreIDStart2 & vbLf     'V1.00.2097 ' V1.00.4040
            End If
            If ThisWorkbook.m_CableDetails.FibreIDConsecutive <> ReportLogParas.CableDetail.FibreIDConsecutive Then    'V1.00.4043
                ErrorMsg = ErrorMsg & "* " & ctlToolbar.GetString("LiveDataMsg23.Text") & " = " & ReportLogParas.CableDetail.FibreIDConsecutive & vbLf
            End If

            'V1.00.2160 If no difference (XML?) continue silently (exit  right away)
            If Len(ErrorMsg) = j Then
                bRet = True
                GoTo Terminate
            End If

            ' Loading with changed wavelengths gets message 16; a merge with changed wavelengths,
            ' or a report with more fibres, gets message 17; any other difference gets no second
            ' line.
            If bWavelenChanged And bLoadNotMerge Then
                SecondMsg = ctlToolbar.GetString("LiveDataMsg16.Text")
            ElseIf bWavelenChanged Or ReportLogParas.CableDetail.FibreCount > ThisWorkbook.m_CableDetails.FibreCount Then    'V1.00.2145 V1.00.2090
                SecondMsg = ctlToolbar.GetString("LiveDataMsg17.Text")
            Else
                SecondMsg = ""
            End If
            ErrorMsg = ErrorMsg & vbLf & vbLf & SecondMsg & " " & ctlToolbar.GetString("LiveDataMsg11.Text")
            If MsgBox(ErrorMsg, MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                bRet = True
            End If
        Catch ex As Exception
            LorraTra.General.GerrorMessenger(ModNum, 38, ex.Message)  'V1.00.3394
        End Try
Terminate:
        CheckReportParas = bRet    'False by default; True only if all ok
    End Function

    ''' <summary>
    ''' Asks for an .rlg file, opens it with a free file number, parses and compares the parameters,
    ''' then loads or merges. Finally closes the file on every path, including each early Exit Sub.
    ''' </summary>
    Public Sub SetLoadReport(ByVal bLoadNotMerge As Boolean)
        Dim FileNameStr, strFileType, ErrorMsg As String
        Dim iLogFile As Integer
        Dim line As Object

        Try
            line = KitsApplication.GetOpenFilename("KITS Log Files (*.rlg),*.rlg")
            ' GetOpenFilename returns False instead of a string when the dialog is cancelled, so
            ' any non-string result ends the method.
            If VarType(line) <> VariantType.String Then Exit Sub
            FileNameStr = CType(line, String)

            Try
                iLogFile = FreeFile()
                FileOpen(iLogFile, FileNameStr, OpenMode.Input, OpenAccess.Read)
            Catch ex As Exception
                MsgBox(FileNameStr & ": " & ctlToolbar.GetString("LiveDataMsg8.Text"), MsgBoxStyle.OkOnly)         'V1.00.3378
                FileClose(iLogFile)
                Exit Sub
            End Try
            strFileType = Right(FileNameStr, 4)
            If strFileType = ".rlg" Then
                ' The header and parameter sections are consumed here, leaving the file positioned
                ' at the test data for LoadReportData or MergeReportData.
                ErrorMsg = CheckInReportParas(iLogFile)

                If ErrorMsg <> "" Then
                    MsgBox(FileNameStr & ": " & ctlToolbar.GetString("LiveDataMsg9.Text") & vbLf & vbLf & ErrorMsg, MsgBoxStyle.OkOnly)   'V1.00.3378
                    Exit Sub
                End If
                If Not CheckReportParas(bLoadNotMerge) Then Exit Sub
                If bLoadNotMerge Then
                    ErrorMsg = LoadReportData(iLogFile)                                 'V1.00.2090
                Else
                    ErrorMsg = MergeReportData(iLogFile)                                'V1.00.2090
                End If
                If ErrorMsg <> "" Then
                    MsgBox(FileNameStr & ": " & ctlToolbar.GetString("LiveDataMsg12.Text") & vbLf & vbLf & ErrorMsg, MsgBoxStyle.OkOnly)       'V1.00.3378
                    Exit Sub
                End If

            ElseIf strFileType = ".xls" Then
                MsgBox("Not implemented to read .xls file", MsgBoxStyle.Information)
                Exit Sub
            ElseIf strFileType = ".txt" Then
                MsgBox("Not implemented to read .txt file", MsgBoxStyle.Information)
                Exit Sub
            Else
                MsgBox(LorraTra.General.KITSMsg.GetString("FileError1.Text") & " " & LorraTra.General.FilterExt(FileNameStr), MsgBoxStyle.Information)
                Exit Sub
            End If
        Catch ex As Exception
            LorraTra.General.GerrorMessenger(ModNum, 39, ex.Message)  'V1.00.3395
        Finally
            FileClose(iLogFile)
        End Try
    End Sub

    ''' <summary>
    ''' Asks the user how to merge, applies the chosen parameters, then merges the report's test
    ''' data into the existing rows. Cancel or any result other than OK returns "".
    ''' </summary>
    Private Function MergeReportData(ByVal iLogFile As Integer) As String
        Dim bRet As DialogResult
        Dim i, tcnt, scnt As Integer
        Dim ErrorMsg As String = ""
        Dim line As String
        Dim bCableDetail, bParameters, bMappingDirect, bORLPassFail As Boolean      '2.15
        Dim iLogWL(4) As Integer
        Dim iPassFailSel, iTestSel As Integer      '2.15

        MergeReportData = ""
        bRet = ThisWorkbook.m_uimanager.DoMergeReport(CType(mysheet.Range(JobDetailsCol1).Value, String), ThisWorkbook.JobDetailInfo.TestDate, ReportLogParas.JobDetail.JobNo, ReportLogParas.JobDetail.TestDate, ReportLogParas.JobDetail.TerminalA.TerminalName, ReportLogParas.JobDetail.TerminalB.TerminalName, bCableDetail, bParameters, bMappingDirect, iPassFailSel, iTestSel, bORLPassFail)
        If bRet = DialogResult.Cancel Then
            MergeReportData = ""
        End If

        If bRet = DialogResult.OK Then
            Try
                UpdateReportParameters(bCableDetail, bParameters, bMappingDirect)
            Catch ex As Exception
                ErrorMsg &= "[Report Parameters], "
            End Try

            Try
                For i = 0 To 3
                    iLogWL(i) = -1
                Next
                ' Maps each report wavelength to the index of the matching current wavelength, or
                ' -1 if there is none. Current 1310 and 1550 with report 1550 and 1625 gives [1,
                ' -1].
                For i = 0 To ReportLogParas.NumOfWavelength - 1
                    For tcnt = 0 To ThisWorkbook.m_Settings.NumOfWavelength - 1
                        If ThisWorkbook.m_Settings.Wavelength(tcnt) = ReportLogParas.Wavelength(i) Then
                            iLogWL(i) = tcnt
                        End If
                    Next
                Next
                ' Live Data

                line = LineInput(iLogFile) : line = LineInput(iLogFile)
                If InStr(line, "[Test Data]", CompareMethod.Binary) <= 0 Then GoTo Terminate
                For tcnt = 0 To ThisWorkbook.m_CableDetails.FibreCount - 1             ' Total Live Data
                    ' Merges only the fibres present on both sides; the inner loop visits every
                    ' report wavelength, unmatched ones included, so entries are passed to
                    ' MergeTestData in file order.
                    If tcnt >= ReportLogParas.CableDetail.FibreCount Then Exit For
                    For scnt = 0 To ReportLogParas.NumOfWavelength - 1          ' Log Data
                        m_LiveDataCells.MergeTestData(iLogFile, tcnt, iLogWL(scnt), bMappingDirect, bParameters, iPassFailSel, iTestSel, bORLPassFail)
                    Next
                Next
                m_LiveDataCells.RecalcMinMaxLoss()                  'V1.00.3349
            Catch ex As Exception
                ErrorMsg &= "[Test Data], "
            End Try

            Try
                line = LineInput(iLogFile) : line = LineInput(iLogFile)
                If InStr(line, "[End]", CompareMethod.Binary) <= 0 Then GoTo Terminate
                m_LiveDataCells.UpdateTestedCellColor()
            Catch ex As Exception
                ErrorMsg &= "[End], "
            End Try
            MergeReportData = ErrorMsg
        End If

Terminate:
    End Function

    ''' <summary>
    ''' Order matters: the resource manager is created first because LiveDatacells and the toolbar
    ''' use it; then the sheet is found, the XML map is created (new sheets) or checked (existing
    ''' ones), and LiveDatacells is built last with the sheet. Any error is reported as 40 and
    ''' leaves the remaining fields unset.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        Dim myOLEObject As OLEObject
        Dim myOLEObjects As OLEObject = Nothing
        Dim idx As Integer
        myOLEObject = Nothing

        Try                                                                                     '09.09.2010
            ctlToolbar = New System.Resources.ResourceManager(GetType(LorraTra.ctlLiveDataToolbar))          'Utilise KitsIDR... assembly name
            mysheet = CType(KitsWorkbook.Sheets(ThisWorkbook.m_sheets.SheetName(ThisWorkbook.KitsSheet.SheetId.LiveData, -1)), Excel.Worksheet)
            If ThisWorkbook.bIsNewKITS Then      'V1.00.2176
                m_HasXml = CreateXMLMap()
                ' A new sheet has no data rows yet, so the layout count starts at -1; an existing
                ' sheet takes the wavelength count stored in its hidden variables.
                TestWavelengthCount = -1                                                            ' 09.09.09
            Else
                Try
                    m_HasXml = CheckXMLMap()
                Catch
                    m_HasXml = False
                End Try
                TestWavelengthCount = CInt(ThisWorkbook.m_hidden.GetVariable0("Number of Wavelengths", 2))
            End If

            ' Only an object named "imgLogo" is chosen, and the last one found wins; the other
            ' listed names do nothing. The deletion happens after the loop so that the indices do
            ' not shift while iterating.
            For idx = 1 To CInt(mysheet.OLEObjects.count)                      ' remove old OLE Objects! 12.29.01 Use Integer for line unless set is changed from Excel date Object
                myOLEObjects = mysheet.OLEObjects(idx)
                Select Case myOLEObjects.Object.Name
                    Case "imgLogo"
                        myOLEObject = myOLEObjects
                    Case "cmdJobDetails"                                                        'V1.00.3983 2009.04.01
                    Case "cmdFormulaSec"
                    Case "cmdStatAnalysis"
                End Select
            Next

            If Not myOLEObject Is Nothing Then
                myOLEObject.Delete()
            End If

            m_LiveDataCells = New LiveDatacells(mysheet, ctlToolbar)                                     '09.09.2010
        Catch ex As Exception
            LorraTra.General.GerrorMessenger(ModNum, 40, ex.Message)  'V1.00.3395
        End Try
    End Sub

    ''' <summary>
    ''' Drops the references, releases the COM wrapper of the sheet and forces a collection so that
    ''' the interop objects are let go promptly.
    ''' </summary>
    Public Overridable Sub Dispose()
        ctlToolbar = Nothing
        m_LiveDataCells = Nothing
        System.Runtime.InteropServices.Marshal.ReleaseComObject(mysheet)
        GC.Collect()
    End Sub

End Class
End Namespace
