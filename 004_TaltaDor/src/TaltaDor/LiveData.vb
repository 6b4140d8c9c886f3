' Handles the events of one Excel worksheet that holds live test data. The first activation builds
' the sheet's cell model through m_LiveDataCells; every activation then rebuilds the toolbar,
' terminals, length-unit labels, visible sections and diagram. Change and selection events all
' pass through DoLiveDataDispatch, which uses the shared DoNotRespond flag so that Dispatch, and
' the sheet's own refresh, cannot set off nested handling. SelectionChange records whether the
' selected cell holds a number, so the next Change can send event code 3 instead of 2. Other
' methods toggle hidden row sections, delete data rows and copy pass/fail and terminal cell values
' into hidden workbook variables.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.Excel
Imports Excel = Microsoft.Office.Interop.Excel
Imports LanreLix
Imports WelsaNix

Namespace TaltaDor
Partial Public Class LiveData
    ''' <summary>
    ''' Passed as the first argument to GerrorMessenger, with a second number from 1 to 5 that tells
    ''' which handler caught the error.
    ''' </summary>
    Private Const ModNum As Integer = 57
    Private sTestStr As String

    ' Basic Properties of the Job
    Const MaxLengthUnitCell = "G11"
    ''' <summary>
    ''' A third length-unit label cell; UpdateLengthUnit writes it with the same text as the other
    ''' two label cells.
    ''' </summary>
    Const LengthUnitCell2 = "U18"
    Const FibreIDStartCells As String = "A32:B32"

    Protected ctlToolbar As System.Resources.ResourceManager
    ''' <summary>
    ''' Set after the first initialisation attempt in DoActivate, even if that attempt threw, so the
    ''' sequence is never retried. DoLiveDataDispatch also checks it, so cell events before the
    ''' first activation are ignored.
    ''' </summary>
    Private m_Initialised As Boolean
    ''' <summary>
    ''' Chooses between the XML and non-XML initialisation paths in InitialiseMe.
    ''' </summary>
    Private m_HasXml As Boolean

    Friend m_LiveDataCells As LiveDataCells

    ''' <summary>
    ''' The Handles clauses below attach to whichever worksheet is assigned here.
    ''' </summary>
    Protected WithEvents mysheet As Excel.Worksheet

    Private TestWavelengthCount As Integer
    Private ReportLogParas As General.ReportLogParaData

    ''' <summary>
    ''' If the version check fails, neither the activation work nor the done flag is applied.
    ''' </summary>
    Private Sub mysheet_Activate() Handles mysheet.Activate
        If Not ThisWorkbook.m_hidden.CheckWorkbookVersion() Then
            Exit Sub
        End If
        DoActivate()
        ThisWorkbook.bDoActivateIsDone = True
    End Sub

    Public Sub DoActivate()
        ' In exclusive mode activation does nothing, not even toggling screen updating.
        If ThisWorkbook.bSheetExclusive Then
            Exit Sub
        End If
        Try
            ' Screen updating stays off while cells are written; the outer Finally turns it back
            ' on on every path out of the Try.
            General.KitsApplication.ScreenUpdating = False
            If Not m_Initialised Then
                Try
                    ' Protection is lifted before the initial cell writes and applied again at the
                    ' end, using the secure-data setting.
                    m_LiveDataCells.UnProtectSheet()
                    InitialiseMe()
                    m_LiveDataCells.SemiAutoInputColor()
                    m_LiveDataCells.FillCableDetailsRange()
                    m_LiveDataCells.FillPassFailMinMaxRange()
                    ' A new workbook builds its test data from the wavelength count; an existing
                    ' one refreshes the test data range instead.
                    If ThisWorkbook.bIsNewKITS Then
                        LDNumWavelenChanged()
                    Else
                        m_LiveDataCells.UpdateTestDataRange()
                    End If
                    m_LiveDataCells.SettingsChanged()
                    m_LiveDataCells.RecalcMinMaxLoss()
                    m_LiveDataCells.LDSetFibreLength()
                    m_LiveDataCells.SetProtectSheet(ThisWorkbook.m_SecureData.bSecureData)
                Catch ex As Exception
                    WelsaNix.General.GerrorMessenger(ModNum, 1, ex.Message)
                End Try
                ' Outside the inner Try, so a failed initialisation is still marked done and is
                ' not repeated on later activations.
                m_Initialised = True
            End If
            ' The reminder appears only when the workbook is neither being created nor being
            ' loaded.
            If Not (ThisWorkbook.bIsNewKITS Or ThisWorkbook.bIsLoadKITS) Then
                ThisWorkbook.PopUpReminder()
            End If
            ThisWorkbook.RecordCurrentSheet(mysheet, -1)
            Try
                ' While set, any Change or SelectionChange events raised by the refresh writes
                ' below are dropped by DoLiveDataDispatch. The Finally clears the flag even if a
                ' step throws.
                DoNotRespond = True
                CreateSollemexBar()
                m_LiveDataCells.UpdateTerminals()
                UpdateLengthUnit()
                ShowLiveDataSections()
                m_LiveDataCells.UpdateDiagram()
                ' A wavelength count of zero or less triggers a localized information warning.
                If ThisWorkbook.m_Settings.NumOfWavelength <= 0 Then
                    MsgBox(ctlToolbar.GetString("LiveDataMsg1.Text"), MsgBoxStyle.Information, General.m_ProgName & " " & WelsaNix.General.KITSMsg.GetString("WarningText.Text"))
                End If
            Catch ex As Exception
                WelsaNix.General.GerrorMessenger(ModNum, 2, ex.Message)
            Finally
                DoNotRespond = False
            End Try
        Catch ex As Exception
        Finally
            General.KitsApplication.ScreenUpdating = True
        End Try
    End Sub

    ''' <summary>
    ''' Picks one of four localized strings from two flags and writes it to all three label cells.
    ''' For example, metric Excel with KLengthUnit False gives LengthUnit1, and non-metric Excel
    ''' with KLengthUnit True gives LengthUnit4.
    ''' </summary>
    Private Sub UpdateLengthUnit()
        If CBool(General.KitsApplication.International(Excel.XlApplicationInternational.xlMetric)) Then
            If ThisWorkbook.m_CableDetails.KLengthUnit Then
                mysheet.Range(LengthUnitCell).Value = WelsaNix.General.KITSMsg.GetString("LengthUnit3.Text")
                mysheet.Range(MaxLengthUnitCell).Value = WelsaNix.General.KITSMsg.GetString("LengthUnit3.Text")
                mysheet.Range(LengthUnitCell2).Value = WelsaNix.General.KITSMsg.GetString("LengthUnit3.Text")
            Else
                mysheet.Range(LengthUnitCell).Value = WelsaNix.General.KITSMsg.GetString("LengthUnit1.Text")
                mysheet.Range(MaxLengthUnitCell).Value = WelsaNix.General.KITSMsg.GetString("LengthUnit1.Text")
                mysheet.Range(LengthUnitCell2).Value = WelsaNix.General.KITSMsg.GetString("LengthUnit1.Text")
            End If
        ElseIf ThisWorkbook.m_CableDetails.KLengthUnit Then
            mysheet.Range(LengthUnitCell).Value = WelsaNix.General.KITSMsg.GetString("LengthUnit4.Text")
            mysheet.Range(MaxLengthUnitCell).Value = WelsaNix.General.KITSMsg.GetString("LengthUnit4.Text")
            mysheet.Range(LengthUnitCell2).Value = WelsaNix.General.KITSMsg.GetString("LengthUnit4.Text")
        Else
            mysheet.Range(LengthUnitCell).Value = WelsaNix.General.KITSMsg.GetString("LengthUnit2.Text")
            mysheet.Range(MaxLengthUnitCell).Value = WelsaNix.General.KITSMsg.GetString("LengthUnit2.Text")
            mysheet.Range(LengthUnitCell2).Value = WelsaNix.General.KITSMsg.GetString("LengthUnit2.Text")
        End If
    End Sub

    ''' <summary>
    ''' Leaving the sheet removes its toolbar, saves the job details and records the sheet name. All
    ''' three steps are skipped in exclusive mode, while a template is opening, or when the version
    ''' check fails.
    ''' </summary>
    Private Sub mysheet_Deactivate() Handles mysheet.Deactivate
        If ThisWorkbook.bSheetExclusive Then
            Exit Sub
        End If
        If ThisWorkbook.bOpenKitsTemplate Then
            Exit Sub
        End If
        If Not ThisWorkbook.m_hidden.CheckWorkbookVersion() Then
            Exit Sub
        End If
        ThisWorkbook.m_tbMan.RemoveSollemexBars()
        m_LiveDataCells.SaveJobDetails()
        ThisWorkbook.UpdateSheetName(mysheet.Name, ThisWorkbook.KitsSheet.SheetId.LiveData)
    End Sub

    Private Sub mysheet_BeforeDoubleClick(ByVal Target As Excel.Range, ByRef Cancel As Boolean) Handles mysheet.BeforeDoubleClick

    End Sub

    ''' <summary>
    ''' DoNotRespond2 guards only this handler against re-entry. DoLiveDataDispatch catches
    ''' exceptions from Dispatch, so the flag is cleared afterwards.
    ''' </summary>
    Private Sub mysheet_Change(ByVal Target As Excel.Range) Handles mysheet.Change
        If DoNotRespond2 Then
            Exit Sub
        End If
        If Not ThisWorkbook.m_hidden.CheckWorkbookVersion() Then
            Exit Sub
        End If
        DoNotRespond2 = True
        ' bCellHasValue comes from the last SelectionChange. Code 3 means the edited cell held a
        ' number when it was selected; code 2 means it did not.
        If bCellHasValue Then
            DoLiveDataDispatch(Target, 3)
        Else
            DoLiveDataDispatch(Target, 2)
        End If
        DoNotRespond2 = False
    End Sub

    Private Sub mysheet_SelectionChange(ByVal Target As Excel.Range) Handles mysheet.SelectionChange
        If Not ThisWorkbook.m_hidden.CheckWorkbookVersion() Then
            Exit Sub
        End If
        ' An empty cell and a non-numeric value both count as having no value.
        If Target.Value Is Nothing Then
            bCellHasValue = False
        ElseIf IsNumeric(Target.Value) Then
            bCellHasValue = True
        Else
            bCellHasValue = False
        End If
        ' Event code 1 marks a selection change.
        DoLiveDataDispatch(Target, 1)
    End Sub

    ''' <summary>
    ''' Skipped during the activation refresh, during another dispatch, or before initialisation.
    ''' DoNotRespond stays set while Dispatch runs, so events raised by its own cell writes are
    ''' ignored.
    ''' </summary>
    Private Sub DoLiveDataDispatch(ByVal Target As Excel.Range, ByVal iEvent As Integer)
        If DoNotRespond Then
            Exit Sub
        End If
        If Not m_Initialised Then
            Exit Sub
        End If
        Try
            DoNotRespond = True
            Dispatch(Target, iEvent)
        Catch ex As Exception
            WelsaNix.General.GerrorMessenger(ModNum, 3, ex.Message)
        Finally
            DoNotRespond = False
        End Try
    End Sub

    ''' <summary>
    ''' Each call flips the stored preference, hides or shows the job detail rows to match, and sets
    ''' the menu text for the next toggle. The two methods below work the same way for the formula
    ''' and summary sections.
    ''' </summary>
    Private Sub ShowHideJobDetails()
        If ThisWorkbook.m_Prefs.ShowProjectSection Then
            ThisWorkbook.m_Prefs.ShowProjectSection = False
            General.KitsApplication.Range(JobDetailsRows).EntireRow.Hidden = True
            ThisWorkbook.m_tbMan.sMenuItemText = ctlToolbar.GetString("ShowHideMenu1.Text")
        Else
            ThisWorkbook.m_Prefs.ShowProjectSection = True
            General.KitsApplication.Range(JobDetailsRows).EntireRow.Hidden = False
            ThisWorkbook.m_tbMan.sMenuItemText = ctlToolbar.GetString("ShowHideMenu2.Text")
        End If
    End Sub

    Private Sub ShowHidePassFailSetup()
        If ThisWorkbook.m_Prefs.ShowFormulaSection Then
            ThisWorkbook.m_Prefs.ShowFormulaSection = False
            General.KitsApplication.Range(FormulaSectionRows).EntireRow.Hidden = True
            ThisWorkbook.m_tbMan.sMenuItemText = ctlToolbar.GetString("ShowHideMenu3.Text")
        Else
            ThisWorkbook.m_Prefs.ShowFormulaSection = True
            General.KitsApplication.Range(FormulaSectionRows).EntireRow.Hidden = False
            ThisWorkbook.m_tbMan.sMenuItemText = ctlToolbar.GetString("ShowHideMenu4.Text")
        End If
    End Sub

    Private Sub ShowHideTestSummary()
        If ThisWorkbook.m_Prefs.ShowSummarySection Then
            ThisWorkbook.m_Prefs.ShowSummarySection = False
            General.KitsApplication.Range(StatAnalysisRows).EntireRow.Hidden = True
            ThisWorkbook.m_tbMan.sMenuItemText = ctlToolbar.GetString("ShowHideMenu5.Text")
        Else
            ThisWorkbook.m_Prefs.ShowSummarySection = True
            General.KitsApplication.Range(StatAnalysisRows).EntireRow.Hidden = False
            ThisWorkbook.m_tbMan.sMenuItemText = ctlToolbar.GetString("ShowHideMenu6.Text")
        End If
    End Sub

    ''' <summary>
    ''' Rows at or above m_MeasRow are never deleted, and a count of zero or less does nothing. For
    ''' example, StartRow 40 with DelRowCount 3 deletes rows "40:42" and shifts the rows below up.
    ''' </summary>
    Private Sub LDDeleteDataRows(ByVal StartRow As Integer, ByVal DelRowCount As Integer)
        If StartRow <= m_MeasRow Then
            Exit Sub
        End If
        If DelRowCount <= 0 Then
            Exit Sub
        End If
        Try
            ' Events are off so that the deletion raises no Change handling. The Finally turns
            ' them back on even if the delete fails.
            General.KitsApplication.EnableEvents = False
            mysheet.Rows("" & CStr(StartRow) & ":" & CStr(StartRow + DelRowCount - 1)).EntireRow.Delete(Shift:=Excel.XlDeleteShiftDirection.xlShiftUp)
        Catch ex As Exception
            WelsaNix.General.GerrorMessenger(ModNum, 4, ex.Message)
        Finally
            General.KitsApplication.EnableEvents = True
        End Try
    End Sub

    ''' <summary>
    ''' The non-XML path must set the cell regions before initialising. A new workbook also records
    ''' its test data header.
    ''' </summary>
    Private Sub InitialiseMe()
        Try
            If m_HasXml Then
                m_LiveDataCells.LDInitialiseXML()
            Else
                SetLiveDataCellsRegions()
                m_LiveDataCells.LDInitialiseNoXML()
            End If
            If ThisWorkbook.bIsNewKITS Then
                m_LiveDataCells.RecordTestDataHead()
            End If
            SetSecureStatus()
        Catch ex As Exception
            WelsaNix.General.GerrorMessenger(ModNum, 5, ex.Message)
        Finally
            ' Runs whether or not initialisation throws, so the data-changed flag is always
            ' cleared.
            General.m_LD_Data_Changed = False
        End Try
    End Sub

    ''' <summary>
    ''' Stores the cell as a number converted back to text. A blank cell is skipped, and a
    ''' non-numeric cell throws inside the Try, which leaves the hidden variable unchanged.
    ''' </summary>
    Private Sub GetCustomLDPara0(ByVal oCell As Excel.Range, ByVal sHidden As String)
        Try
            If General.IsBlank(oCell) Then
                Exit Sub
            End If
            ThisWorkbook.m_hidden.SetVariable(sHidden, CStr(CDbl(oCell.Value)))
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Stores the cell's value as text without numeric conversion; a blank cell is skipped.
    ''' </summary>
    Private Sub GetCustomLDPara1(ByVal oCell As Excel.Range, ByVal sHidden As String)
        Try
            If General.IsBlank(oCell) Then
                Exit Sub
            End If
            ThisWorkbook.m_hidden.SetVariable(sHidden, CStr(oCell.Value))
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Reads column iTh, counted from PassFailFormulaCell: row 0 holds the wavelength, row 1 the
    ''' fibre attenuation and row 9 the ORL limit. Only column 0 also reads rows 2 to 6 (splice,
    ''' connector, other connector, device loss and uncertainty). A blank or unconvertible cell
    ''' stops the reads and returns False.
    ''' </summary>
    Private Function GetCustomLDParaWL(ByVal iTh As Integer) As Boolean
        Dim dConnLossOther, dConnLoss, dDeviceLoss, dSpliceLoss, dUncertainty As Double
        Dim dFibreAtt, dOrlLimit As Double
        Dim bResult As Boolean
        Dim iWavelength As Integer
        Dim oCell As Excel.Range = Nothing
        bResult = False
        Try
            oCell = mysheet.Range(PassFailFormulaCell).Offset(0, iTh)
            If General.IsBlank(oCell) Then
                Exit Try
            End If
            iWavelength = CInt(oCell.Value)
            oCell = oCell.Offset(1, 0)
            If General.IsBlank(oCell) Then
                Exit Try
            End If
            dFibreAtt = CDbl(oCell.Value)
            If iTh = 0 Then
                oCell = oCell.Offset(1, 0)
                If General.IsBlank(oCell) Then
                    Exit Try
                End If
                dSpliceLoss = CDbl(oCell.Value)
                oCell = oCell.Offset(1, 0)
                If General.IsBlank(oCell) Then
                    Exit Try
                End If
                dConnLoss = CDbl(oCell.Value)
                oCell = oCell.Offset(1, 0)
                If General.IsBlank(oCell) Then
                    Exit Try
                End If
                dConnLossOther = CDbl(oCell.Value)
                oCell = oCell.Offset(1, 0)
                If General.IsBlank(oCell) Then
                    Exit Try
                End If
                dDeviceLoss = CDbl(oCell.Value)
                oCell = oCell.Offset(1, 0)
                If General.IsBlank(oCell) Then
                    Exit Try
                End If
                dUncertainty = CDbl(oCell.Value)
            End If
            oCell = mysheet.Range(PassFailFormulaCell).Offset(9, iTh)
            If General.IsBlank(oCell) Then
                Exit Try
            End If
            dOrlLimit = CDbl(oCell.Value)
            ' Writes start only after every read has succeeded, so a partly filled column leaves
            ' all the variables as they were. For example, iTh 1 writes "Wavelength 2", "Fiber
            ' Attenuation 2" and "ORL Limit 2".
            ThisWorkbook.m_hidden.SetVariable("Wavelength " & CStr(iTh + 1), CStr(iWavelength))
            ThisWorkbook.m_hidden.SetVariable("Fiber Attenuation " & CStr(iTh + 1), CStr(dFibreAtt))
            If iTh = 0 Then
                ThisWorkbook.m_hidden.SetVariable("Splice Loss", CStr(dSpliceLoss))
                ThisWorkbook.m_hidden.SetVariable("Connector Loss", CStr(dConnLoss))
                ThisWorkbook.m_hidden.SetVariable("Connector Loss Other", CStr(dConnLossOther))
                ThisWorkbook.m_hidden.SetVariable("Device Loss", CStr(dDeviceLoss))
                ThisWorkbook.m_hidden.SetVariable("Uncertainty Allowance", CStr(dUncertainty))
            End If
            ThisWorkbook.m_hidden.SetVariable("ORL Limit " & CStr(iTh + 1), CStr(dOrlLimit))
            bResult = True
        Catch ex As Exception
        End Try
        Return bResult
    End Function

    ''' <summary>
    ''' Terminal A's name is read from TerminalCell and Terminal B's from the cell below it. They
    ''' are stored as hidden variables, with blank cells skipped, and then copied into the settings
    ''' whatever the hidden-variable step did.
    ''' </summary>
    Public Sub GetDlgLDPara()
        Try
            GetCustomLDPara1(mysheet.Range(TerminalCell), "Terminal A Name")
            GetCustomLDPara1(mysheet.Range(TerminalCell).Offset(1, 0), "Terminal B Name")
        Catch ex As Exception
        End Try
        ThisWorkbook.m_Settings.TerminalA.TerminalName = CStr(mysheet.Range(TerminalCell).Value)
        ThisWorkbook.m_Settings.TerminalB.TerminalName = CStr(mysheet.Range(TerminalCell).Offset(1, 0).Value)
    End Sub

End Class
End Namespace
