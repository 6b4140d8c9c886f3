' Drives one report worksheet of the workbook through Excel interop. It reacts to the sheet's
' Activate and Deactivate events, builds a toolbar for the sheet, and acts on that toolbar's
' buttons through Dispatch, which opens the setup dialog, fills the report or clears it. Filling
' reads cells of the live data sheet at addresses supplied by the GetLiveData layout helpers and
' writes them into the cells that the sheet's XML map exposes for each element path under /KITS/,
' found with XmlMapQuery; clearing empties the same mapped cells. The per-report settings in
' NRParas are loaded from hidden workbook variables in the constructor and written back in
' DoNRSetup, keyed by NRid + 1. The fibre count in m_CableDetails and the wavelength count in
' m_Settings set how many rows the list blocks read, write or resize and how many wavelength
' blocks are visited, so both must be current before a populate or clear runs.
Imports System.Reflection.Missing
Imports Microsoft.Office.Interop.Excel
Imports WelsaNix

Namespace TaltaDor
Public Class NewReport

    ''' <summary>
    ''' Passed as the first argument of every GerrorMessenger call here, with a second number that
    ''' is mostly unique per call site (1 to 29), so a reported error can be traced to its place in
    ''' this class; it also feeds toolbar button parameters in CreateSollemexBar.
    ''' </summary>
    Const ModNum As Integer = 64
    ''' <summary>
    ''' Set to True while DoActivate builds the toolbar and while Dispatch runs a button action,
    ''' then back to False; DoActivate resets it in its Finally block, Dispatch only after its
    ''' Select ends.
    ''' </summary>
    Dim DoNotRespond As Boolean = False
    ''' <summary>
    ''' Resource lookup for toolbar captions and tooltips; CreateSollemexBar puts these captions on
    ''' buttons 3 to 5 and Dispatch matches clicked control names against the same captions, so
    ''' editing a caption resource changes both sides together.
    ''' </summary>
    Private ctlToolbar As System.Resources.ResourceManager
    ''' <summary>
    ''' Lets DoActivate call InitialiseMe only on the first activation of this instance.
    ''' </summary>
    Private m_Initialised As Boolean
    ''' <summary>
    ''' Index of this report among the NewReport sheets, taken from the constructor argument; it
    ''' selects the sheet name in m_sheets and, plus one, numbers the hidden variables, so index 0
    ''' reads and writes keys such as "New Report XSD 1".
    ''' </summary>
    Private NRid As Integer
    ''' <summary>
    ''' Per-report settings shared by most methods: XSD path, map name, sheet name, iDataLayout (0
    ''' or 1 choose how PopulateData fills test data), iStatsLayout and the WLSelected flags used by
    ''' layout 1.
    ''' </summary>
    Private NRParas As NRConfigData
    ''' <summary>
    ''' Holds the XmlMap handed to the constructor for a new workbook; for an existing workbook it
    ''' is never assigned.
    ''' </summary>
    Private NRxmlMap As XmlMap


    ''' <summary>
    ''' The worksheet this instance serves, looked up by name in the constructor; WithEvents lets
    ''' the Handles clauses below receive its Activate and Deactivate events, and Dispose releases
    ''' its COM reference.
    ''' </summary>
    Private WithEvents mysheet As Microsoft.Office.Interop.Excel.Worksheet


    ''' <summary>
    ''' Activation is ignored entirely when the workbook version check fails. bDoActivateIsDone is
    ''' set after DoActivate returns, including when DoActivate returned at once because
    ''' bSheetExclusive was set.
    ''' </summary>
    Private Sub mysheet_Activate() Handles mysheet.Activate
        If Not ThisWorkbook.m_hidden.CheckWorkbookVersion Then
            Return
        End If

        DoActivate()
        ThisWorkbook.bDoActivateIsDone = True
    End Sub


    ''' <summary>
    ''' Public so it can also be called outside the activation event. Screen updating is switched
    ''' off only after the exclusive check, and the Finally block restores it and clears
    ''' DoNotRespond even when initialisation, recording or the toolbar build throws; such errors
    ''' are reported under 1 instead of being raised.
    ''' </summary>
    Public Sub DoActivate()
        If ThisWorkbook.bSheetExclusive Then Return

        KitsApplication.ScreenUpdating = False
        Try
            If Not m_Initialised Then
                InitialiseMe()
                m_Initialised = True
            End If

            ' Records this sheet and its report index as the current sheet before the toolbar is
            ' rebuilt for it.
            ThisWorkbook.RecordCurrentSheet(mysheet, NRid)
            DoNotRespond = True
            CreateSollemexBar()

        Catch ex As Exception
            WelsaNix.General.GerrorMessenger(ModNum, 1, ex.Message)
        Finally
            DoNotRespond = False
            KitsApplication.ScreenUpdating = True
        End Try
    End Sub


    ''' <summary>
    ''' On leaving the sheet its current tab name is passed to UpdateSheetName, so a rename made
    ''' while on the sheet is recorded; nothing is recorded during exclusive use, while a template
    ''' is being opened, or when the version check fails.
    ''' </summary>
    Private Sub mysheet_Deactivate() Handles mysheet.Deactivate
        If ThisWorkbook.bSheetExclusive Then Return
        If ThisWorkbook.bOpenKitsTemplate Then Exit Sub

        If Not ThisWorkbook.m_hidden.CheckWorkbookVersion Then
            Return
        End If
        ThisWorkbook.UpdateSheetName(mysheet.Name, ThisWorkbook.KitsSheet.SheetId.NewReport)
    End Sub

    ''' <summary>
    ''' Runs once per instance from DoActivate; any exception is reported under 2.
    ''' </summary>
    Private Sub InitialiseMe()

        Try

        Catch ex As Exception
            WelsaNix.General.GerrorMessenger(ModNum, 2, ex.Message)
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Public entry that rebuilds this sheet's toolbar from outside the activation path.
    ''' </summary>
    Public Sub ReloadSollemexbar()
        CreateSollemexBar()
    End Sub

    ''' <summary>
    ''' Builds the toolbar for this report. ki, this report's position in the sheet registry, is
    ''' passed to AddSollemexBars and to every AddButtonToBar call. Each button is added inside its
    ''' own Try, so one failing button is reported (4 to 8) and the rest are still added; errors
    ''' outside those blocks, such as a failed CommandBars lookup, are reported under 9.
    ''' </summary>
    Private Sub CreateSollemexBar()
        Dim vb As Microsoft.Office.Core.CommandBar
        Dim strCaption As String = ""
        Dim strTooltip As String = ""
        Dim ki As Integer
        ki = ThisWorkbook.m_sheets.IndexOf(ThisWorkbook.KitsSheet.SheetId.NewReport, NRid)

        Try
            Try
                ' An index out of range is reported under 3 and the build carries on; any other
                ' exception leaves through the outer catch and no buttons are added.
                ThisWorkbook.m_tbMan.AddSollemexBars(ki)
            Catch ex As System.ArgumentOutOfRangeException
                WelsaNix.General.GerrorMessenger(ModNum, 3, ex.Message)
            End Try

            vb = KitsApplication.CommandBars(TOOLBAR_NAME)
            ' When no command bar with this name exists the method ends here, without adding
            ' buttons or reporting anything.
            If vb Is Nothing Then Exit Sub
            ' Runs only once the bar is known to exist, ahead of every AddButtonToBar call.
            ThisWorkbook.m_tbMan.ClearSollemexbar()

            Try
                ' The first button's caption and tooltip are filled in by GetConnectNameTip, not
                ' taken from the resource manager.
                ThisWorkbook.m_tbMan.GetConnectNameTip(strCaption, strTooltip)
                ThisWorkbook.m_tbMan.AddButtonToBar(vb, strCaption, 15, strTooltip, ModNum, ki)

            Catch ex As Exception
                WelsaNix.General.GerrorMessenger(ModNum, 4, ex.Message)
            End Try

            Try
                ' Buttons 3, 4 and 5 take their captions and tooltips from the resource manager;
                ' these captions are exactly what Dispatch compares against, mapping to setup,
                ' populate and clear respectively.
                strCaption = ctlToolbar.GetString("NewReportToolBarButton3.Text")
                strTooltip = ctlToolbar.GetString("NewReportToolBarButton3.ToolTipText")
                ThisWorkbook.m_tbMan.AddButtonToBar(vb, strCaption, 16, strTooltip, 8, ki)

            Catch ex As Exception
                WelsaNix.General.GerrorMessenger(ModNum, 5, ex.Message)
            End Try

            Try
                strCaption = ctlToolbar.GetString("NewReportToolBarButton4.Text")
                strTooltip = ctlToolbar.GetString("NewReportToolBarButton4.ToolTipText")
                ThisWorkbook.m_tbMan.AddButtonToBar(vb, strCaption, 17, strTooltip, 44, ki)

            Catch ex As Exception
                WelsaNix.General.GerrorMessenger(ModNum, 6, ex.Message)
            End Try

            Try
                strCaption = ctlToolbar.GetString("NewReportToolBarButton5.Text")
                strTooltip = ctlToolbar.GetString("NewReportToolBarButton5.ToolTipText")
                ThisWorkbook.m_tbMan.AddButtonToBar(vb, strCaption, 18, strTooltip, 47, ki)

            Catch ex As Exception
                WelsaNix.General.GerrorMessenger(ModNum, 7, ex.Message)
            End Try

            Try
                ThisWorkbook.m_tbMan.GetJumpNameTip(strCaption, strTooltip)
                ' The last button's fifth argument is computed: with ModNum 64 it is 64 * 15 + 23
                ' = 983.
                ThisWorkbook.m_tbMan.AddButtonToBar(vb, strCaption, 1, strTooltip, (ModNum * 15) + 23, ki)

            Catch ex As Exception
                WelsaNix.General.GerrorMessenger(ModNum, 8, ex.Message)
            End Try
            ' Processes pending window messages once all buttons have been added.
            System.Windows.Forms.Application.DoEvents()

        Catch ex As Exception
            WelsaNix.General.GerrorMessenger(ModNum, 9, ex.Message)
        End Try

    End Sub


    ''' <summary>
    ''' Copies one value from cell sRefCell of worksheet sSht into the first cell of rng. A failed
    ''' read, such as an unknown sheet or address, is reported under 10 and, like a read that
    ''' returns Nothing, leaves the target cell unchanged instead of blanking it.
    ''' </summary>
    Private Sub FillCell(rng As Microsoft.Office.Interop.Excel.Range, sSht As String, sRefCell As String)
        Dim vValue As Object = Nothing
        Try
            vValue = KitsWorkbook.Worksheets(sSht).Range(sRefCell).Value
        Catch ex As Exception
            WelsaNix.General.GerrorMessenger(ModNum, 10, ex.Message)
        End Try
        If Not vValue Is Nothing Then
            rng(1, 1).Value = vValue
        End If
    End Sub

    ''' <summary>
    ''' Fills the project data block and the A and B terminal blocks; GetLiveDataJobLayout fills v
    ''' with the source cell addresses on the live data sheet. Each block has its own Try: the first
    ''' failure in a block skips its remaining fields, appends the block's name to sError and moves
    ''' on, so if only the A terminal block fails one message is shown, the XMLError3 text followed
    ''' by "A Terminal, ". Elements that XmlMapQuery returns as Nothing are skipped without error.
    ''' </summary>
    Private Sub PopulateJobData(sSht As String)
        Dim v As New JobCellsData
        Dim sPath As String
        Dim rng As Microsoft.Office.Interop.Excel.Range = Nothing
        Dim sError As String = ""

        ThisWorkbook.GetLiveDataJobLayout(v)
        ' Element names spell spaces as _x0020_, the XML name encoding, so the paths match the
        ' element names of the mapped schema.
        sPath = "/KITS/Project_x0020_Data/"
        Try
            Try
                rng = mysheet.XmlMapQuery(sPath & "Job_x0020_No")
                If Not rng Is Nothing Then
                    FillCell(rng, sSht, v.JobNo)
                End If

                rng = mysheet.XmlMapQuery(sPath & "Project")
                If Not rng Is Nothing Then
                    FillCell(rng, sSht, v.Project)
                End If

                rng = mysheet.XmlMapQuery(sPath & "Operator1_x0020_Name")
                If Not rng Is Nothing Then
                    FillCell(rng, sSht, v.Operator1)
                End If

                rng = mysheet.XmlMapQuery(sPath & "Operator2_x0020_Name")
                If Not rng Is Nothing Then
                    FillCell(rng, sSht, v.Operator2)
                End If

                rng = mysheet.XmlMapQuery(sPath & "Report_x0020_Date")
                If Not rng Is Nothing Then
                    FillCell(rng, sSht, v.TestDate)
                End If

                rng = mysheet.XmlMapQuery(sPath & "Report_x0020_No")
                If Not rng Is Nothing Then
                    FillCell(rng, sSht, v.ReportNo)
                End If

                rng = mysheet.XmlMapQuery(sPath & "Chann_x0020_Link")
                If Not rng Is Nothing Then
                    FillCell(rng, sSht, v.ChannLink)
                End If

            Catch ex As Exception
                sError += "Job Details, "
            End Try

            sPath = "/KITS/A_x0020_Terminal/"
            Try
                rng = mysheet.XmlMapQuery(sPath & "Terminal_x0020_ID")
                If Not rng Is Nothing Then
                    FillCell(rng, sSht, v.TerminalA.TerminalName)
                End If

                rng = mysheet.XmlMapQuery(sPath & "Source_x0020_Type")
                If Not rng Is Nothing Then
                    FillCell(rng, sSht, v.TerminalA.SourceType)
                End If

                rng = mysheet.XmlMapQuery(sPath & "Source_x0020_SN")
                If Not rng Is Nothing Then
                    FillCell(rng, sSht, v.TerminalA.SourceSN)
                End If

                rng = mysheet.XmlMapQuery(sPath & "Meter_x0020_Type")
                If Not rng Is Nothing Then
                    FillCell(rng, sSht, v.TerminalA.MeterType)
                End If

                rng = mysheet.XmlMapQuery(sPath & "Meter_x0020_SN")
                If Not rng Is Nothing Then
                    FillCell(rng, sSht, v.TerminalA.MeterSN)
                End If

                rng = mysheet.XmlMapQuery(sPath & "Cal_x0020_YN")
                If Not rng Is Nothing Then
                    FillCell(rng, sSht, v.TerminalA.CalYN)
                End If

            Catch ex As Exception
                sError += "A Terminal, "
            End Try


            sPath = "/KITS/B_x0020_Terminal/"
            Try
                rng = mysheet.XmlMapQuery(sPath & "Terminal_x0020_ID")
                If Not rng Is Nothing Then
                    FillCell(rng, sSht, v.TerminalB.TerminalName)
                End If

                rng = mysheet.XmlMapQuery(sPath & "Source_x0020_Type")
                If Not rng Is Nothing Then
                    FillCell(rng, sSht, v.TerminalB.SourceType)
                End If

                rng = mysheet.XmlMapQuery(sPath & "Source_x0020_SN")
                If Not rng Is Nothing Then
                    FillCell(rng, sSht, v.TerminalB.SourceSN)
                End If

                rng = mysheet.XmlMapQuery(sPath & "Meter_x0020_Type")
                If Not rng Is Nothing Then
                    FillCell(rng, sSht, v.TerminalB.MeterType)
                End If

                rng = mysheet.XmlMapQuery(sPath & "Meter_x0020_SN")
                If Not rng Is Nothing Then
                    FillCell(rng, sSht, v.TerminalB.MeterSN)
                End If

                rng = mysheet.XmlMapQuery(sPath & "Cal_x0020_YN")
                If Not rng Is Nothing Then
                    FillCell(rng, sSht, v.TerminalB.CalYN)
                End If

            Catch ex As Exception
                sError += "B Terminal, "
            End Try

        Catch ex As Exception
            ' Only reached for failures outside the three block Trys; sError is reset so the
            ' summary message below is not shown as well.
            WelsaNix.General.GerrorMessenger(ModNum, 11, ex.Message & vbLf & vbLf & sError)
            sError = ""
        End Try

        If Not sError = "" Then
            sError = WelsaNix.General.KITSMsg.GetString("XMLError3.Text") & " " & sError
            WelsaNix.General.GerrorMessenger(ModNum, 12, sError)
        End If

    End Sub

    ''' <summary>
    ''' Writes the cable details straight from the in-memory m_CableDetails, m_tester and m_Settings
    ''' objects instead of reading the live data sheet. All fields share one Try, so the first
    ''' failure skips every later field and is reported under 13 with the block name.
    ''' </summary>
    Private Sub PopulateCableDetailsData(sSht As String)
        Dim sPath As String
        Dim rng As Microsoft.Office.Interop.Excel.Range = Nothing
        Dim sError As String = ""

        sPath = "/KITS/Cable_x0020_Details/"
        Try
            rng = mysheet.XmlMapQuery(sPath & "Number_x0020_Of_x0020_Test")
            If Not rng Is Nothing Then
                rng(1, 1).value = m_CableDetails.FibreCount
            End If

            rng = mysheet.XmlMapQuery(sPath & "Fibre_x0020_Type")
            If Not rng Is Nothing Then
                rng(1, 1).value = m_CableDetails.FibreType
            End If

            rng = mysheet.XmlMapQuery(sPath & "Connector_x0020_Type_x0020_A")
            If Not rng Is Nothing Then
                rng(1, 1).value = m_CableDetails.ConnectorTypeA
            End If

            rng = mysheet.XmlMapQuery(sPath & "Connector_x0020_Type_x0020_B")
            If Not rng Is Nothing Then
                rng(1, 1).value = m_CableDetails.ConnectorTypeB
            End If

            rng = mysheet.XmlMapQuery(sPath & "Reference_x0020_Cords")
            If Not rng Is Nothing Then
                rng(1, 1).value = m_CableDetails.ReferenceCords
            End If

            rng = mysheet.XmlMapQuery(sPath & "Reference_x0020_End")
            If Not rng Is Nothing Then
                rng(1, 1).value = m_tester.ReferenceEndStr
            End If

            rng = mysheet.XmlMapQuery(sPath & "Fibre_x0020_Cable_x0020_Length")
            If Not rng Is Nothing Then
                rng(1, 1).value = m_CableDetails.FibreCableLength
            End If

            rng = mysheet.XmlMapQuery(sPath & "Number_x0020_Of_x0020_Splices")
            If Not rng Is Nothing Then
                rng(1, 1).value = m_CableDetails.TotalSplices
            End If

            rng = mysheet.XmlMapQuery(sPath & "Number_x0020_Of_x0020_Connectors")
            If Not rng Is Nothing Then
                rng(1, 1).value = m_CableDetails.NumberOfConnectors
            End If

            rng = mysheet.XmlMapQuery(sPath & "Number_x0020_Of_x0020_Devices")
            If Not rng Is Nothing Then
                rng(1, 1).value = m_CableDetails.NumberOfDevices
            End If

            rng = mysheet.XmlMapQuery(sPath & "Test_x0020_Direction")
            If Not rng Is Nothing Then
                rng(1, 1).value = m_tester.TestDirectionStr
            End If

            rng = mysheet.XmlMapQuery(sPath & "Propagation_x0020_Delay")
            If Not rng Is Nothing Then
                rng(1, 1).value = m_CableDetails.PropagationDelay
            End If

            rng = mysheet.XmlMapQuery(sPath & "Number_x0020_Of_x0020_Wavelengths")
            If Not rng Is Nothing Then
                rng(1, 1).value = m_Settings.NumOfWavelength
            End If

        Catch ex As Exception
            sError = WelsaNix.General.KITSMsg.GetString("XMLError3.Text") & " Cable Details"
            WelsaNix.General.GerrorMessenger(ModNum, 13, ex.Message & vbLf & vbLf & sError)
        End Try

    End Sub

    ''' <summary>
    ''' Fills one PassFail_x0020_FormulaN block per wavelength, N running from 1 to NumOfWavelength.
    ''' For each index GetLiveDataPassFailLayout supplies iCol and iRow, and the ten elements read
    ''' ten adjacent cells by adding 0 through 9 to iCol: wavelength 0 uses
    ''' /KITS/PassFail_x0020_Formula1/, reading Wavelength at offset 0 and ORL Formula at offset 9.
    ''' A failure stops all remaining wavelengths and is reported under 14.
    ''' </summary>
    Private Sub PopulatePassFailData(sSht As String)
        Dim i As Integer
        Dim sPath As String
        Dim iRow, iCol As Integer
        Dim rng As Microsoft.Office.Interop.Excel.Range
        Dim sError As String = ""

        Try
            For i = 0 To m_Settings.NumOfWavelength - 1
                GetLiveDataPassFailLayout(i, iCol, iRow)

                sPath = "/KITS/PassFail_x0020_Formula" & i + 1 & "/"
                rng = mysheet.XmlMapQuery(sPath & "Wavelength")
                If Not rng Is Nothing Then
                    FillCell(rng, sSht, MakeCell(iRow, iCol))
                End If

                rng = mysheet.XmlMapQuery(sPath & "Fiber_x0020_Attenuation")
                If Not rng Is Nothing Then
                    FillCell(rng, sSht, MakeCell(iRow, iCol + 1))
                End If

                rng = mysheet.XmlMapQuery(sPath & "Splice_x0020_Loss")
                If Not rng Is Nothing Then
                    FillCell(rng, sSht, MakeCell(iRow, iCol + 2))
                End If

                rng = mysheet.XmlMapQuery(sPath & "Connector_x0020_Loss")
                If Not rng Is Nothing Then
                    FillCell(rng, sSht, MakeCell(iRow, iCol + 3))
                End If

                rng = mysheet.XmlMapQuery(sPath & "Connector_x0020_Loss_x0020_Other")
                If Not rng Is Nothing Then
                    FillCell(rng, sSht, MakeCell(iRow, iCol + 4))
                End If

                rng = mysheet.XmlMapQuery(sPath & "Device_x0020_Loss")
                If Not rng Is Nothing Then
                    FillCell(rng, sSht, MakeCell(iRow, iCol + 5))
                End If

                rng = mysheet.XmlMapQuery(sPath & "Uncertainty")
                If Not rng Is Nothing Then
                    FillCell(rng, sSht, MakeCell(iRow, iCol + 6))
                End If

                rng = mysheet.XmlMapQuery(sPath & "Limit_x0020_Formula")
                If Not rng Is Nothing Then
                    FillCell(rng, sSht, MakeCell(iRow, iCol + 7))
                End If

                rng = mysheet.XmlMapQuery(sPath & "Max_x0020_Loss_x0020_Formula")
                If Not rng Is Nothing Then
                    FillCell(rng, sSht, MakeCell(iRow, iCol + 8))
                End If

                rng = mysheet.XmlMapQuery(sPath & "ORL_x0020_Formula")
                If Not rng Is Nothing Then
                    FillCell(rng, sSht, MakeCell(iRow, iCol + 9))
                End If
            Next

        Catch ex As Exception
            sError = WelsaNix.General.KITSMsg.GetString("XMLError3.Text") & " Pass Fail Parameters"
            WelsaNix.General.GerrorMessenger(ModNum, 14, ex.Message & vbLf & vbLf & sError)
        End Try
    End Sub

    ''' <summary>
    ''' Copies one statistics column: for wavelength i it reads cell MakeCell(StatColumn, DataRow +
    ''' i) of the live sheet and writes it to row i + 2 of rng, so row 1 of the mapped list is never
    ''' written. With three wavelengths and DataRow 20, source rows 20 to 22 go to list rows 2 to 4.
    ''' Read failures are swallowed and leave the target as it was.
    ''' </summary>
    Private Sub FillStatAnalysisCells(rng As Microsoft.Office.Interop.Excel.Range, ssht As String, StatColumn As Integer, DataRow As Integer)
        Dim vValue As Object
        Dim i As Integer

        For i = 0 To m_Settings.NumOfWavelength - 1
            vValue = Nothing
            Try
                vValue = KitsWorkbook.Worksheets(ssht).Range(MakeCell(StatColumn, DataRow + i)).Value
            Catch ex As Exception
            End Try

            If Not vValue Is Nothing Then
                rng(i + 2, 1).Value = vValue
            End If
        Next

    End Sub
    ''' <summary>
    ''' Fills the seven statistics lists; GetLiveDataStatLayout supplies the first data row and, in
    ''' v, one source column per statistic, and each list is copied by FillStatAnalysisCells. The
    ''' first failure stops the rest and is reported under 15.
    ''' </summary>
    Private Sub PopulateStatAnalysisData(sSht As String)
        Dim iRow As Integer
        Dim sPath As String
        Dim rng As Microsoft.Office.Interop.Excel.Range = Nothing
        Dim v As StatColumnsData
        Dim sError As String = ""

        GetLiveDataStatLayout(iRow, v)

        sPath = "/KITS/Stat_x0020_Analysis/"
        Try
            rng = mysheet.XmlMapQuery(sPath & "Wavelength")
            If Not rng Is Nothing Then
                FillStatAnalysisCells(rng, sSht, v.Wavelength, iRow)
            End If

            rng = mysheet.XmlMapQuery(sPath & "Min_x0020_Loss")
            If Not rng Is Nothing Then
                FillStatAnalysisCells(rng, sSht, v.MinLoss, iRow)
            End If

            rng = mysheet.XmlMapQuery(sPath & "Ave_x0020_Loss")
            If Not rng Is Nothing Then
                FillStatAnalysisCells(rng, sSht, v.AveLoss, iRow)
            End If

            rng = mysheet.XmlMapQuery(sPath & "Max_x0020_Loss")
            If Not rng Is Nothing Then
                FillStatAnalysisCells(rng, sSht, v.MaxLoss, iRow)
            End If

            rng = mysheet.XmlMapQuery(sPath & "Min_x0020_ORL")
            If Not rng Is Nothing Then
                FillStatAnalysisCells(rng, sSht, v.MinORL, iRow)
            End If

            rng = mysheet.XmlMapQuery(sPath & "Ave_x0020_ORL")
            If Not rng Is Nothing Then
                FillStatAnalysisCells(rng, sSht, v.AveORL, iRow)
            End If

            rng = mysheet.XmlMapQuery(sPath & "Max_x0020_ORL")
            If Not rng Is Nothing Then
                FillStatAnalysisCells(rng, sSht, v.MaxORL, iRow)
            End If

        Catch ex As Exception
            sError = WelsaNix.General.KITSMsg.GetString("XMLError3.Text") & " Statistical Analysis"
            WelsaNix.General.GerrorMessenger(ModNum, 15, ex.Message & vbLf & vbLf & sError)
        End Try

    End Sub

    ''' <summary>
    ''' Copies one column of a single wavelength block in layout 0. The live sheet holds one row per
    ''' fibre and wavelength, fibres outermost, so fibre i at wavelength ith is at DataRow + i *
    ''' NumOfWavelength + ith - 1: with two wavelengths, ith 2 and DataRow 10, fibres 0, 1 and 2
    ''' come from rows 11, 13 and 15. The fibre count is capped at rng.Count - 1 because row 1 of
    ''' the list is not written; with FibreCount 10 and a 9-cell range only 8 fibres are copied.
    ''' Read errors are swallowed.
    ''' </summary>
    Private Sub FillTestDataColumn0(rng As Microsoft.Office.Interop.Excel.Range, ith As Integer, sSht As String, StatColumn As Integer, DataRow As Integer)
        Dim iFibre As Integer
        Dim i As Integer
        Dim sCell As String
        Dim vValue As Object

        iFibre = m_CableDetails.FibreCount
        If iFibre > (rng.Count - 1) Then
            iFibre = rng.Count - 1
        End If

        For i = 0 To iFibre - 1
            sCell = MakeCell(StatColumn, DataRow + (i * m_Settings.NumOfWavelength) + ith - 1)
            vValue = Nothing
            Try
                vValue = KitsWorkbook.Worksheets(sSht).Range(sCell).Value
            Catch ex As Exception
            End Try

            If Not vValue Is Nothing Then
                rng(i + 2, 1).Value = vValue
            End If
        Next

    End Sub

    ''' <summary>
    ''' Fills the test data block for wavelength ith, counted from 1, in layout 0. Block 1 is
    ''' /KITS/Test_x0020_Data/ and later blocks append the number, so ith 3 uses
    ''' /KITS/Test_x0020_Data3/. AdjustTestDataDataLS runs first and ends by clearing the block, so
    ''' nothing from an earlier fill remains. The first failure stops the remaining columns and is
    ''' reported under 16.
    ''' </summary>
    Private Sub PopulateTestDataData0(ith As Integer, sSht As String)
        Dim v As DataColumnsData
        Dim iRow As Integer
        Dim rng As Microsoft.Office.Interop.Excel.Range = Nothing
        Dim sPath As String
        Dim sError As String = ""

        GetLiveDataDataLayout(iRow, v)

        If ith = 1 Then
            sPath = "/KITS/Test_x0020_Data/"
        Else
            sPath = "/KITS/Test_x0020_Data" & ith & "/"
        End If

        AdjustTestDataDataLS(sPath, ith)

        Try
            rng = mysheet.XmlMapQuery(sPath & "Fibre_x0020_ID1")
            If Not rng Is Nothing Then
                FillTestDataColumn0(rng, ith, sSht, v.FibreID1, iRow)
            End If

            rng = mysheet.XmlMapQuery(sPath & "Fibre_x0020_ID2")
            If Not rng Is Nothing Then
                FillTestDataColumn0(rng, ith, sSht, v.FibreID2, iRow)
            End If

            rng = mysheet.XmlMapQuery(sPath & "Fibre_x0020_Length")
            If Not rng Is Nothing Then
                FillTestDataColumn0(rng, ith, sSht, v.FibreLength, iRow)
            End If

            rng = mysheet.XmlMapQuery(sPath & "Number_x0020_Of_x0020_Splices")
            If Not rng Is Nothing Then
                FillTestDataColumn0(rng, ith, sSht, v.NumberSplices, iRow)
            End If

            rng = mysheet.XmlMapQuery(sPath & "Number_x0020_Of_x0020_Connectors")
            If Not rng Is Nothing Then
                FillTestDataColumn0(rng, ith, sSht, v.NumberConnectors, iRow)
            End If

            rng = mysheet.XmlMapQuery(sPath & "Mem_x0020_Location_x0020_A")
            If Not rng Is Nothing Then
                FillTestDataColumn0(rng, ith, sSht, v.MemLocationA, iRow)
            End If

            rng = mysheet.XmlMapQuery(sPath & "Mem_x0020_Location_x0020_B")
            If Not rng Is Nothing Then
                FillTestDataColumn0(rng, ith, sSht, v.MemLocationB, iRow)
            End If

            rng = mysheet.XmlMapQuery(sPath & "ID_TAG_x0020_A")
            If Not rng Is Nothing Then
                FillTestDataColumn0(rng, ith, sSht, v.ID_TagA, iRow)
            End If

            rng = mysheet.XmlMapQuery(sPath & "ID_TAG_x0020_B")
            If Not rng Is Nothing Then
                FillTestDataColumn0(rng, ith, sSht, v.ID_TagB, iRow)
            End If

            rng = mysheet.XmlMapQuery(sPath & "Test_x0020_Wavelength")
            If Not rng Is Nothing Then
                FillTestDataColumn0(rng, ith, sSht, v.TestWavelength, iRow)
            End If

            rng = mysheet.XmlMapQuery(sPath & "Fibre_x0020_Max_x0020_Loss")
            If Not rng Is Nothing Then
                FillTestDataColumn0(rng, ith, sSht, v.FibreMaxLoss, iRow)
            End If

            rng = mysheet.XmlMapQuery(sPath & "A_x0020_Ref")
            If Not rng Is Nothing Then
                FillTestDataColumn0(rng, ith, sSht, v.ReferenceA, iRow)
            End If

            rng = mysheet.XmlMapQuery(sPath & "B_x0020_Power")
            If Not rng Is Nothing Then
                FillTestDataColumn0(rng, ith, sSht, v.PowerB, iRow)
            End If

            rng = mysheet.XmlMapQuery(sPath & "AB_x0020_Link_x0020_Loss")
            If Not rng Is Nothing Then
                FillTestDataColumn0(rng, ith, sSht, v.LinkLossAtoB, iRow)
            End If

            rng = mysheet.XmlMapQuery(sPath & "B_x0020_Ref")
            If Not rng Is Nothing Then
                FillTestDataColumn0(rng, ith, sSht, v.ReferenceB, iRow)
            End If

            rng = mysheet.XmlMapQuery(sPath & "A_x0020_Power")
            If Not rng Is Nothing Then
                FillTestDataColumn0(rng, ith, sSht, v.PowerA, iRow)
            End If

            rng = mysheet.XmlMapQuery(sPath & "BA_x0020_Link_x0020_Loss")
            If Not rng Is Nothing Then
                FillTestDataColumn0(rng, ith, sSht, v.LinkLossBtoA, iRow)
            End If

            rng = mysheet.XmlMapQuery(sPath & "AV_x0020_Link_x0020_Loss")
            If Not rng Is Nothing Then
                FillTestDataColumn0(rng, ith, sSht, v.LinkLossAverage, iRow)
            End If

            rng = mysheet.XmlMapQuery(sPath & "A_x0020_Return_x0020_Loss")
            If Not rng Is Nothing Then
                FillTestDataColumn0(rng, ith, sSht, v.ReturnLossA, iRow)
            End If

            rng = mysheet.XmlMapQuery(sPath & "B_x0020_Return_x0020_Loss")
            If Not rng Is Nothing Then
                FillTestDataColumn0(rng, ith, sSht, v.ReturnLossB, iRow)
            End If

            rng = mysheet.XmlMapQuery(sPath & "Test_x0020_Time")
            If Not rng Is Nothing Then
                FillTestDataColumn0(rng, ith, sSht, v.TestTime, iRow)
            End If

            rng = mysheet.XmlMapQuery(sPath & "IL_x0020_Margin")
            If Not rng Is Nothing Then
                ' The margin and pass/fail columns pass 1 instead of ith, so every wavelength
                ' block shows the values from each fibre's first wavelength row.
                FillTestDataColumn0(rng, 1, sSht, v.ILMargin, iRow)
            End If

            rng = mysheet.XmlMapQuery(sPath & "ORL_x0020_Margin")
            If Not rng Is Nothing Then
                FillTestDataColumn0(rng, 1, sSht, v.ORLMargin, iRow)
            End If

            rng = mysheet.XmlMapQuery(sPath & "Pass_x0020_Fail_x0020_Test")
            If Not rng Is Nothing Then
                FillTestDataColumn0(rng, 1, sSht, v.PassFailTest, iRow)
            End If

        Catch ex As Exception
            sError = WelsaNix.General.KITSMsg.GetString("XMLError3.Text") & " Test Data"
            WelsaNix.General.GerrorMessenger(ModNum, 16, ex.Message & vbLf & vbLf & sError)
        End Try
    End Sub

    ''' <summary>
    ''' Fills the three Test_x0020_Result lists for layout 0 from each fibre's first wavelength row,
    ''' after AdjustTestResultDataLS has cleared them. Errors are reported under 16, the same number
    ''' PopulateTestDataData0 uses, and are told apart by the Test Result text.
    ''' </summary>
    Private Sub PopulateTestResultData0(sSht As String)
        Dim v As New DataColumnsData
        Dim iRow As Integer
        Dim rng As Microsoft.Office.Interop.Excel.Range = Nothing
        Dim sPath As String
        Dim sError As String = ""

        GetLiveDataDataLayout(iRow, v)

        sPath = "/KITS/Test_x0020_Result/"

        AdjustTestResultDataLS(sPath)

        Try
            rng = mysheet.XmlMapQuery(sPath & "IL_x0020_Margin")
            If Not rng Is Nothing Then
                FillTestDataColumn0(rng, 1, sSht, v.ILMargin, iRow)
            End If

            rng = mysheet.XmlMapQuery(sPath & "ORL_x0020_Margin")
            If Not rng Is Nothing Then
                FillTestDataColumn0(rng, 1, sSht, v.ORLMargin, iRow)
            End If

            rng = mysheet.XmlMapQuery(sPath & "Pass_x0020_Fail_x0020_Test")
            If Not rng Is Nothing Then
                FillTestDataColumn0(rng, 1, sSht, v.PassFailTest, iRow)
            End If

        Catch ex As Exception
            sError = WelsaNix.General.KITSMsg.GetString("XMLError3.Text") & " Test Result"
            WelsaNix.General.GerrorMessenger(ModNum, 16, ex.Message & vbLf & vbLf & sError)
        End Try
    End Sub

    ''' <summary>
    ''' Copies one column for layout 1, where a single list holds one row per fibre and selected
    ''' wavelength, fibres outermost. enDisplayed is the next list row to write and starts at 2;
    ''' unselected wavelengths use neither a read nor a row. With 2 fibres, 3 wavelengths,
    ''' wavelengths 0 and 2 selected and DataRow 10, source rows 10, 12, 13 and 15 go to list rows 2
    ''' to 5. The method returns once the last cell of rng is used; a failed read still uses up its
    ''' row.
    ''' </summary>
    Private Sub FillTestDataColumn1(rng As Microsoft.Office.Interop.Excel.Range, sSht As String, StatColumn As Integer, DataRow As Integer)
        Dim iFibre As Integer
        Dim enDisplayed As Integer = 2
        Dim i As Integer
        Dim sCell As String
        Dim vValue As Object

        For iFibre = 0 To m_CableDetails.FibreCount - 1
            For i = 0 To m_Settings.NumOfWavelength - 1
                If NRParas.WLSelected(i) Then
                    sCell = MakeCell(StatColumn, DataRow + iFibre * m_Settings.NumOfWavelength + i)
                    vValue = Nothing

                    Try
                        vValue = KitsWorkbook.Worksheets(sSht).Range(sCell).Value
                    Catch ex As Exception
                    End Try

                    If Not vValue Is Nothing Then
                        rng(enDisplayed, 1).Value = vValue
                    End If

                    enDisplayed += 1
                    If enDisplayed > rng.Count Then
                        Return
                    End If
                End If
            Next
        Next

    End Sub

    ''' <summary>
    ''' Compares FibreCount with the data rows of one wavelength block's Fibre ID1 list, counted as
    ''' list rows minus one, and selects the first data cell when they differ. A block without that
    ''' mapping skips the check. Errors are reported under 28 with the XMLError6 text, and
    ''' ClearTestDataData(ith) runs afterwards in every case.
    ''' </summary>
    Private Sub AdjustTestDataDataLS(ns As String, ith As Integer)
        Dim rng As Microsoft.Office.Interop.Excel.Range = Nothing
        Dim sError As String = ""
        Dim i As Integer = 0
        Dim j As Integer = 0

        Try
            j = m_CableDetails.FibreCount
            rng = mysheet.XmlMapQuery(ns & "Fibre_x0020_ID1")
            If rng Is Nothing Then Exit Try

            If j <> rng.Rows.Count - 1 Then
                rng.Offset(1, 0).Select()
                If j < rng.Rows.Count - 1 Then
                    For i = 1 To rng.Rows.Count - 1 - j
                    Next
                Else
                    For i = 1 To j - (rng.Rows.Count - 1)
                    Next
                End If
            End If

        Catch ex As Exception
            sError = WelsaNix.General.KITSMsg.GetString("XMLError6") & " Test Data " & ith
            WelsaNix.General.GerrorMessenger(ModNum, 28, ex.Message & vbLf & vbLf & sError)
        End Try

        ClearTestDataData(ith)
    End Sub

    ''' <summary>
    ''' Layout 1 path: resizes the single Test_x0020_Data list to one row per fibre and selected
    ''' wavelength, clears all test data and result blocks, then fills every column through
    ''' FillTestDataColumn1. Resizing failures are reported under 27 and filling still goes ahead; a
    ''' filling failure stops the remaining columns and is reported under 17.
    ''' </summary>
    Private Sub PopulateTestDataData1(sSht As String)
        Dim v As DataColumnsData
        Dim iRow As Integer
        Dim i As Integer
        Dim sPath As String
        Dim rng As Microsoft.Office.Interop.Excel.Range = Nothing
        Dim NumRowsNeeded As Integer = 0
        Dim iRowNdx As Integer = 0
        Dim sError As String = ""
        Dim sScell As String = ""

        GetLiveDataDataLayout(iRow, v)

        sPath = "/KITS/Test_x0020_Data/"

        Try
            NumRowsNeeded = 0
            For i = 0 To m_Settings.NumOfWavelength - 1
                If NRParas.WLSelected(i) Then
                    NumRowsNeeded += 1
                End If
            Next
            ' Rows needed are FibreCount times the number of selected wavelengths; 12 fibres with
            ' 2 of 4 wavelengths selected need 24 rows.
            NumRowsNeeded = m_CableDetails.FibreCount * NumRowsNeeded

            rng = mysheet.XmlMapQuery(sPath & "Fibre_x0020_ID1")
            ' Fibre ID1 is the reference column for resizing; without that mapping rng is Nothing,
            ' reading Rows throws, and the catch below reports it and skips the resize.
            If NumRowsNeeded <> rng.Rows.Count - 1 Then
                ' Takes the first cell of an address such as $B$5:$B$40, giving $B$5; the text
                ' after the second dollar sign is the row, 5, and adding one gives 6, the row just
                ' below the list's first row.
                sScell = Left(rng.Address, InStr(rng.Address, ":") - 1)
                iRowNdx = CInt(Right(sScell, Len(sScell) - InStr(2, sScell, "$"))) + 1

                ' Deletes or inserts whole sheet rows starting at iRowNdx so the data rows become
                ' NumRowsNeeded, and any other content on those rows moves too. From 10 data rows
                ' (Rows.Count 11) down to 6, rows 6 to 6 + 11 - 2 - 6 = 9 are deleted, four rows;
                ' up to 14, rows 6 to 6 + 14 - 11 = 9 are inserted, also four.
                If NumRowsNeeded < rng.Rows.Count - 1 Then
                    mysheet.Rows(iRowNdx & ":" & iRowNdx + rng.Rows.Count - 2 - NumRowsNeeded).EntireRow.Delete(Shift:=XlDeleteShiftDirection.xlShiftUp)
                Else
                    mysheet.Rows(iRowNdx & ":" & iRowNdx + NumRowsNeeded - rng.Rows.Count).EntireRow.Insert()
                End If
            End If

        Catch ex As Exception
            sError = WelsaNix.General.KITSMsg.GetString("XMLError6") & " Test Data 1"
            WelsaNix.General.GerrorMessenger(ModNum, 27, ex.Message & vbLf & vbLf & sError)
        End Try

        ' Clearing runs after resizing and before filling, so cells from an earlier fill are
        ' emptied in every wavelength block and in the result block, whatever the layout was
        ' before.
        For i = 1 To m_Settings.NumOfWavelength
            ClearTestDataData(i)
        Next
        ClearTestResultData()

        Try
            rng = mysheet.XmlMapQuery(sPath & "Fibre_x0020_ID1")
            If Not rng Is Nothing Then
                FillTestDataColumn1(rng, sSht, v.FibreID1, iRow)
            End If

            rng = mysheet.XmlMapQuery(sPath & "Fibre_x0020_ID2")
            If Not rng Is Nothing Then
                FillTestDataColumn1(rng, sSht, v.FibreID2, iRow)
            End If

            rng = mysheet.XmlMapQuery(sPath & "Fibre_x0020_Length")
            If Not rng Is Nothing Then
                FillTestDataColumn1(rng, sSht, v.FibreLength, iRow)
            End If

            rng = mysheet.XmlMapQuery(sPath & "Number_x0020_Of_x0020_Splices")
            If Not rng Is Nothing Then
                FillTestDataColumn1(rng, sSht, v.NumberSplices, iRow)
            End If

            rng = mysheet.XmlMapQuery(sPath & "Number_x0020_Of_x0020_Connectors")
            If Not rng Is Nothing Then
                FillTestDataColumn1(rng, sSht, v.NumberConnectors, iRow)
            End If

            rng = mysheet.XmlMapQuery(sPath & "Mem_x0020_Location_x0020_A")
            If Not rng Is Nothing Then
                FillTestDataColumn1(rng, sSht, v.MemLocationA, iRow)
            End If

            rng = mysheet.XmlMapQuery(sPath & "Mem_x0020_Location_x0020_B")
            If Not rng Is Nothing Then
                FillTestDataColumn1(rng, sSht, v.MemLocationB, iRow)
            End If

            rng = mysheet.XmlMapQuery(sPath & "ID_TAG_x0020_A")
            If Not rng Is Nothing Then
                FillTestDataColumn1(rng, sSht, v.ID_TagA, iRow)
            End If

            rng = mysheet.XmlMapQuery(sPath & "ID_TAG_x0020_B")
            If Not rng Is Nothing Then
                FillTestDataColumn1(rng, sSht, v.ID_TagB, iRow)
            End If

            rng = mysheet.XmlMapQuery(sPath & "Test_x0020_Wavelength")
            If Not rng Is Nothing Then
                FillTestDataColumn1(rng, sSht, v.TestWavelength, iRow)
            End If

            rng = mysheet.XmlMapQuery(sPath & "Fibre_x0020_Max_x0020_Loss")
            If Not rng Is Nothing Then
                FillTestDataColumn1(rng, sSht, v.FibreMaxLoss, iRow)
            End If

            rng = mysheet.XmlMapQuery(sPath & "A_x0020_Ref")
            If Not rng Is Nothing Then
                FillTestDataColumn1(rng, sSht, v.ReferenceA, iRow)
            End If

            rng = mysheet.XmlMapQuery(sPath & "B_x0020_Power")
            If Not rng Is Nothing Then
                FillTestDataColumn1(rng, sSht, v.PowerB, iRow)
            End If

            rng = mysheet.XmlMapQuery(sPath & "AB_x0020_Link_x0020_Loss")
            If Not rng Is Nothing Then
                FillTestDataColumn1(rng, sSht, v.LinkLossAtoB, iRow)
            End If

            rng = mysheet.XmlMapQuery(sPath & "B_x0020_Ref")
            If Not rng Is Nothing Then
                FillTestDataColumn1(rng, sSht, v.ReferenceB, iRow)
            End If

            rng = mysheet.XmlMapQuery(sPath & "A_x0020_Power")
            If Not rng Is Nothing Then
                FillTestDataColumn1(rng, sSht, v.PowerA, iRow)
            End If

            rng = mysheet.XmlMapQuery(sPath & "BA_x0020_Link_x0020_Loss")
            If Not rng Is Nothing Then
                FillTestDataColumn1(rng, sSht, v.LinkLossBtoA, iRow)
            End If

            rng = mysheet.XmlMapQuery(sPath & "AV_x0020_Link_x0020_Loss")
            If Not rng Is Nothing Then
                FillTestDataColumn1(rng, sSht, v.LinkLossAverage, iRow)
            End If

            rng = mysheet.XmlMapQuery(sPath & "A_x0020_Return_x0020_Loss")
            If Not rng Is Nothing Then
                FillTestDataColumn1(rng, sSht, v.ReturnLossA, iRow)
            End If

            rng = mysheet.XmlMapQuery(sPath & "B_x0020_Return_x0020_Loss")
            If Not rng Is Nothing Then
                FillTestDataColumn1(rng, sSht, v.ReturnLossB, iRow)
            End If

            rng = mysheet.XmlMapQuery(sPath & "Test_x0020_Time")
            If Not rng Is Nothing Then
                FillTestDataColumn1(rng, sSht, v.TestTime, iRow)
            End If

            rng = mysheet.XmlMapQuery(sPath & "IL_x0020_Margin")
            If Not rng Is Nothing Then
                ' Unlike layout 0, margins and pass/fail are read for every selected wavelength
                ' row, not only for each fibre's first one.
                FillTestDataColumn1(rng, sSht, v.ILMargin, iRow)
            End If

            rng = mysheet.XmlMapQuery(sPath & "ORL_x0020_Margin")
            If Not rng Is Nothing Then
                FillTestDataColumn1(rng, sSht, v.ORLMargin, iRow)
            End If

            rng = mysheet.XmlMapQuery(sPath & "Pass_x0020_Fail_x0020_Test")
            If Not rng Is Nothing Then
                FillTestDataColumn1(rng, sSht, v.PassFailTest, iRow)
            End If

        Catch ex As Exception
            sError = WelsaNix.General.KITSMsg.GetString("XMLError3.Text") & " Test Data 1"
            WelsaNix.General.GerrorMessenger(ModNum, 17, ex.Message & vbLf & vbLf & sError)
        End Try

    End Sub


    ''' <summary>
    ''' Source data always comes from the LiveData sheet, looked up with index -1. The shared blocks
    ''' are filled first; test data then follows iDataLayout: 0 fills one block per wavelength plus
    ''' the result block, 1 fills the single combined list, and any other value fills no test data.
    ''' </summary>
    Private Sub PopulateData()
        Dim sSht As String
        Dim ith As Integer

        sSht = ThisWorkbook.m_sheets.SheetName(ThisWorkbook.KitsSheet.SheetId.LiveData, -1)
        PopulateJobData(sSht)

        PopulateCableDetailsData(sSht)
        PopulatePassFailData(sSht)
        PopulateStatAnalysisData(sSht)
        If NRParas.iDataLayout = 0 Then
            For ith = 1 To m_Settings.NumOfWavelength
                PopulateTestDataData0(ith, sSht)
            Next
            PopulateTestResultData0(sSht)
        ElseIf NRParas.iDataLayout = 1 Then
            PopulateTestDataData1(sSht)
        End If
    End Sub


    ''' <summary>
    ''' Clears only the first cell of rng; if ClearContents throws, an empty string is written
    ''' instead. A Nothing range is skipped.
    ''' </summary>
    Private Sub ClearReportCell(rng As Microsoft.Office.Interop.Excel.Range)

        Try
            If Not rng Is Nothing Then
                rng(1, 1).ClearContents()
            End If

        Catch ex As Exception
            rng(1, 1).Value = ""
        End Try

    End Sub

    ''' <summary>
    ''' Clears every cell of rng with one ClearContents call; a Nothing range is skipped and any
    ''' error is ignored.
    ''' </summary>
    Private Sub ClearReportCells(rng As Microsoft.Office.Interop.Excel.Range, iCnt As Integer)
        ' NOTE: XSD restricts max items allowed in NumberOfTests, XMLMapQuery now returns all
        ' item rows from column 1. So if (say) FibreCount=10,  but XSD restricted to 8. Now,
        ' in "results" XSLX, we get up to 10 rows returned by XMLMapQuery, but only fill in 8
        ' rows with data. So the result layout needs to delete 2 rows irrespective of layout!

        Try
            If Not rng Is Nothing Then
                rng.ClearContents()
            End If

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Clears the project data and terminal blocks, including elements such as Subject, Sheath ID
    ''' and Operator Name that PopulateJobData never fills. Error handling mirrors PopulateJobData:
    ''' per-block Trys collect block names into one summary with the ClearCellError1 text, reported
    ''' under 19, while failures outside them go to 18.
    ''' </summary>
    Private Sub ClearJobData()
        Dim sPath As String
        Dim rng As Microsoft.Office.Interop.Excel.Range = Nothing
        Dim sError As String = ""


        sPath = "/KITS/Project_x0020_Data/"
        Try
            Try

                ClearReportCell(mysheet.XmlMapQuery(sPath & "Job_x0020_No"))
                ClearReportCell(mysheet.XmlMapQuery(sPath & "Project"))
                ClearReportCell(mysheet.XmlMapQuery(sPath & "Report_x0020_Date"))
                ClearReportCell(mysheet.XmlMapQuery(sPath & "Subject"))
                ClearReportCell(mysheet.XmlMapQuery(sPath & "Stage"))
                ClearReportCell(mysheet.XmlMapQuery(sPath & "Report_x0020_No"))
                ClearReportCell(mysheet.XmlMapQuery(sPath & "Section"))
                ClearReportCell(mysheet.XmlMapQuery(sPath & "Duct"))
                ClearReportCell(mysheet.XmlMapQuery(sPath & "Chann_x0020_Link"))
                ClearReportCell(mysheet.XmlMapQuery(sPath & "Circuit_x0020_ID"))
                ClearReportCell(mysheet.XmlMapQuery(sPath & "Cable"))
                ClearReportCell(mysheet.XmlMapQuery(sPath & "Drawing_x0020_No"))
                ClearReportCell(mysheet.XmlMapQuery(sPath & "Route"))
                ClearReportCell(mysheet.XmlMapQuery(sPath & "Sheath"))
                ClearReportCell(mysheet.XmlMapQuery(sPath & "Other"))
                ClearReportCell(mysheet.XmlMapQuery(sPath & "Address_x0020_A"))
                ClearReportCell(mysheet.XmlMapQuery(sPath & "Address_x0020_B"))

            Catch ex As Exception
                sError = "Job Details, "
            End Try

            sPath = "/KITS/A_x0020_Terminal/"
            Try
                ClearReportCell(mysheet.XmlMapQuery(sPath & "Terminal_x0020_ID"))
                ClearReportCell(mysheet.XmlMapQuery(sPath & "Sheath_x0020_ID"))
                ClearReportCell(mysheet.XmlMapQuery(sPath & "Source_x0020_Type"))
                ClearReportCell(mysheet.XmlMapQuery(sPath & "Source_x0020_SN"))
                ClearReportCell(mysheet.XmlMapQuery(sPath & "Meter_x0020_Type"))
                ClearReportCell(mysheet.XmlMapQuery(sPath & "Meter_x0020_SN"))
                ClearReportCell(mysheet.XmlMapQuery(sPath & "Cal_x0020_YN"))
                ClearReportCell(mysheet.XmlMapQuery(sPath & "Operator_x0020_Name"))

            Catch ex As Exception
                sError += "A Terminal, "
            End Try


            sPath = "/KITS/B_x0020_Terminal/"
            Try
                ClearReportCell(mysheet.XmlMapQuery(sPath & "Terminal_x0020_ID"))
                ClearReportCell(mysheet.XmlMapQuery(sPath & "Sheath_x0020_ID"))
                ClearReportCell(mysheet.XmlMapQuery(sPath & "Source_x0020_Type"))
                ClearReportCell(mysheet.XmlMapQuery(sPath & "Source_x0020_SN"))
                ClearReportCell(mysheet.XmlMapQuery(sPath & "Meter_x0020_Type"))
                ClearReportCell(mysheet.XmlMapQuery(sPath & "Meter_x0020_SN"))
                ClearReportCell(mysheet.XmlMapQuery(sPath & "Cal_x0020_YN"))
                ClearReportCell(mysheet.XmlMapQuery(sPath & "Operator_x0020_Name"))

            Catch ex As Exception
                sError += "B Terminal, "
            End Try

        Catch ex As Exception
            WelsaNix.General.GerrorMessenger(ModNum, 18, ex.Message & vbLf & vbLf & sError)
            sError = ""
        End Try

        If Not sError = "" Then
            sError = WelsaNix.General.KITSMsg.GetString("ClearCellError1.Text") & " " & sError
            WelsaNix.General.GerrorMessenger(ModNum, 19, sError)
        End If

    End Sub

    ''' <summary>
    ''' Clears each cable detail cell in turn; the first failure skips the rest and is reported
    ''' under 20.
    ''' </summary>
    Private Sub ClearCableDetailsData()
        Dim sPath As String
        Dim rng As Microsoft.Office.Interop.Excel.Range = Nothing

        sPath = "/KITS/Cable_x0020_Details/"
        Try
            ClearReportCell(mysheet.XmlMapQuery(sPath & "Number_x0020_Of_x0020_Test"))
            ClearReportCell(mysheet.XmlMapQuery(sPath & "Fibre_x0020_Type"))
            ClearReportCell(mysheet.XmlMapQuery(sPath & "Connector_x0020_Type_x0020_A"))
            ClearReportCell(mysheet.XmlMapQuery(sPath & "Connector_x0020_Type_x0020_B"))
            ClearReportCell(mysheet.XmlMapQuery(sPath & "Reference_x0020_Cords"))
            ClearReportCell(mysheet.XmlMapQuery(sPath & "Reference_x0020_End"))
            ClearReportCell(mysheet.XmlMapQuery(sPath & "Fibre_x0020_Cable_x0020_Length"))
            ClearReportCell(mysheet.XmlMapQuery(sPath & "Number_x0020_Of_x0020_Splices"))
            ClearReportCell(mysheet.XmlMapQuery(sPath & "Number_x0020_Of_x0020_Connectors"))
            ClearReportCell(mysheet.XmlMapQuery(sPath & "Number_x0020_Of_x0020_Devices"))
            ClearReportCell(mysheet.XmlMapQuery(sPath & "Test_x0020_Direction"))
            ClearReportCell(mysheet.XmlMapQuery(sPath & "Propagation_x0020_Delay"))
            ClearReportCell(mysheet.XmlMapQuery(sPath & "Number_x0020_Of_x0020_Wavelengths"))

        Catch ex As Exception
            Dim sError As String
            sError = WelsaNix.General.KITSMsg.GetString("ClearCellError1.Text") & " Cable Details"
            WelsaNix.General.GerrorMessenger(ModNum, 20, ex.Message & vbLf & vbLf & sError)
        End Try

    End Sub

    ''' <summary>
    ''' Clears the ten cells of each PassFail_x0020_FormulaN block for N from 1 to NumOfWavelength;
    ''' blocks numbered above that count are left alone. A failure stops all later blocks and is
    ''' reported under 21.
    ''' </summary>
    Private Sub ClearPassFailData()
        Dim i As Integer
        Dim sPath As String

        Try
            For i = 0 To m_Settings.NumOfWavelength - 1
                sPath = "/KITS/PassFail_x0020_Formula" & i + 1 & "/"
                ClearReportCell(mysheet.XmlMapQuery(sPath & "Wavelength"))
                ClearReportCell(mysheet.XmlMapQuery(sPath & "Fiber_x0020_Attenuation"))
                ClearReportCell(mysheet.XmlMapQuery(sPath & "Splice_x0020_Loss"))
                ClearReportCell(mysheet.XmlMapQuery(sPath & "Connector_x0020_Loss"))
                ClearReportCell(mysheet.XmlMapQuery(sPath & "Connector_x0020_Loss_x0020_Other"))
                ClearReportCell(mysheet.XmlMapQuery(sPath & "Device_x0020_Loss"))
                ClearReportCell(mysheet.XmlMapQuery(sPath & "Uncertainty"))
                ClearReportCell(mysheet.XmlMapQuery(sPath & "Limit_x0020_Formula"))
                ClearReportCell(mysheet.XmlMapQuery(sPath & "Max_x0020_Loss_x0020_Formula"))
                ClearReportCell(mysheet.XmlMapQuery(sPath & "ORL_x0020_Formula"))
            Next

        Catch ex As Exception
            Dim sError As String
            sError = WelsaNix.General.KITSMsg.GetString("ClearCellError1.Text") & " Pass/Fail Data"
            WelsaNix.General.GerrorMessenger(ModNum, 21, ex.Message & vbLf & vbLf & sError)
        End Try
    End Sub

    ''' <summary>
    ''' Empties each statistics list as a whole. ClearReportCells swallows its own errors, so this
    ''' catch sees only failures of the XmlMapQuery lookups, reported under 22.
    ''' </summary>
    Private Sub ClearStatAnalysisData()
        Dim sPath As String

        sPath = "/KITS/Stat_x0020_Analysis/"
        Try
            ClearReportCells(mysheet.XmlMapQuery(sPath & "Wavelength"), m_Settings.NumOfWavelength)
            ClearReportCells(mysheet.XmlMapQuery(sPath & "Min_x0020_Loss"), m_Settings.NumOfWavelength)
            ClearReportCells(mysheet.XmlMapQuery(sPath & "Ave_x0020_Loss"), m_Settings.NumOfWavelength)
            ClearReportCells(mysheet.XmlMapQuery(sPath & "Max_x0020_Loss"), m_Settings.NumOfWavelength)
            ClearReportCells(mysheet.XmlMapQuery(sPath & "Min_x0020_ORL"), m_Settings.NumOfWavelength)
            ClearReportCells(mysheet.XmlMapQuery(sPath & "Ave_x0020_ORL"), m_Settings.NumOfWavelength)
            ClearReportCells(mysheet.XmlMapQuery(sPath & "Max_x0020_ORL"), m_Settings.NumOfWavelength)
        Catch ex As Exception
            Dim sError As String
            sError = WelsaNix.General.KITSMsg.GetString("ClearCellError1.Text") & " Stat Analysis"
            WelsaNix.General.GerrorMessenger(ModNum, 22, ex.Message & vbLf & vbLf & sError)
        End Try

    End Sub

    ''' <summary>
    ''' Clears every column list of wavelength block ith, using the same path rule as
    ''' PopulateTestDataData0. iCnt is the row count for the current layout: FibreCount for layout 0
    ''' and any unknown value, NumOfWavelength times FibreCount for layout 1, for example 3 * 8 =
    ''' 24.
    ''' </summary>
    Private Sub ClearTestDataData(ith As Integer)
        Dim sPath As String
        Dim iCnt As Integer

        If ith = 1 Then
            sPath = "/KITS/Test_x0020_Data/"
        Else
            sPath = "/KITS/Test_x0020_Data" & ith & "/"
        End If

        If NRParas.iDataLayout = 0 Then
            iCnt = m_CableDetails.FibreCount
        ElseIf NRParas.iDataLayout = 1 Then
            iCnt = m_Settings.NumOfWavelength * m_CableDetails.FibreCount
        Else
            iCnt = m_CableDetails.FibreCount
        End If

        Try
            ClearReportCells(mysheet.XmlMapQuery(sPath & "Fibre_x0020_ID1"), iCnt)
            ClearReportCells(mysheet.XmlMapQuery(sPath & "Fibre_x0020_ID2"), iCnt)
            ClearReportCells(mysheet.XmlMapQuery(sPath & "Fibre_x0020_Length"), iCnt)
            ClearReportCells(mysheet.XmlMapQuery(sPath & "Number_x0020_Of_x0020_Splices"), iCnt)
            ClearReportCells(mysheet.XmlMapQuery(sPath & "Number_x0020_Of_x0020_Connectors"), iCnt)
            ClearReportCells(mysheet.XmlMapQuery(sPath & "Mem_x0020_Location_x0020_A"), iCnt)
            ClearReportCells(mysheet.XmlMapQuery(sPath & "Mem_x0020_Location_x0020_B"), iCnt)
            ClearReportCells(mysheet.XmlMapQuery(sPath & "ID_TAG_x0020_A"), iCnt)
            ClearReportCells(mysheet.XmlMapQuery(sPath & "ID_TAG_x0020_B"), iCnt)
            ClearReportCells(mysheet.XmlMapQuery(sPath & "Fibre_x0020_Max_x0020_Loss"), iCnt)
            ClearReportCells(mysheet.XmlMapQuery(sPath & "Test_x0020_Wavelength"), iCnt)
            ClearReportCells(mysheet.XmlMapQuery(sPath & "A_x0020_Ref"), iCnt)
            ClearReportCells(mysheet.XmlMapQuery(sPath & "B_x0020_Power"), iCnt)
            ClearReportCells(mysheet.XmlMapQuery(sPath & "AB_x0020_Link_x0020_Loss"), iCnt)
            ClearReportCells(mysheet.XmlMapQuery(sPath & "B_x0020_Ref"), iCnt)
            ClearReportCells(mysheet.XmlMapQuery(sPath & "A_x0020_Power"), iCnt)
            ClearReportCells(mysheet.XmlMapQuery(sPath & "BA_x0020_Link_x0020_Loss"), iCnt)
            ClearReportCells(mysheet.XmlMapQuery(sPath & "AV_x0020_Link_x0020_Loss"), iCnt)
            ClearReportCells(mysheet.XmlMapQuery(sPath & "A_x0020_Return_x0020_Loss"), iCnt)
            ClearReportCells(mysheet.XmlMapQuery(sPath & "B_x0020_Return_x0020_Loss"), iCnt)
            ClearReportCells(mysheet.XmlMapQuery(sPath & "Test_x0020_Time"), iCnt)
            ClearReportCells(mysheet.XmlMapQuery(sPath & "IL_x0020_Margin"), iCnt)
            ClearReportCells(mysheet.XmlMapQuery(sPath & "ORL_x0020_Margin"), iCnt)
            ClearReportCells(mysheet.XmlMapQuery(sPath & "Pass_x0020_Fail_x0020_Test"), iCnt)

        Catch ex As Exception
            Dim sError As String
            sError = WelsaNix.General.KITSMsg.GetString("ClearCellError1.Text") & " Test Data"
            WelsaNix.General.GerrorMessenger(ModNum, 23, ex.Message & vbLf & vbLf & sError)
        End Try

    End Sub

    ''' <summary>
    ''' Clears the three Test_x0020_Result lists, with iCnt chosen by the same layout rule as
    ''' ClearTestDataData; errors are reported under 24.
    ''' </summary>
    Private Sub ClearTestResultData()
        Dim sPath As String
        Dim iCnt As Integer

        sPath = "/KITS/Test_x0020_Result/"

        If NRParas.iDataLayout = 0 Then
            iCnt = m_CableDetails.FibreCount
        ElseIf NRParas.iDataLayout = 1 Then
            iCnt = m_Settings.NumOfWavelength * m_CableDetails.FibreCount
        Else
            iCnt = m_CableDetails.FibreCount
        End If

        Try
            ClearReportCells(mysheet.XmlMapQuery(sPath & "IL_x0020_Margin"), iCnt)
            ClearReportCells(mysheet.XmlMapQuery(sPath & "ORL_x0020_Margin"), iCnt)
            ClearReportCells(mysheet.XmlMapQuery(sPath & "Pass_x0020_Fail_x0020_Test"), iCnt)

        Catch ex As Exception
            Dim sError As String
            sError = WelsaNix.General.KITSMsg.GetString("ClearCellError1.Text") & " Test Result"
            WelsaNix.General.GerrorMessenger(ModNum, 24, ex.Message & vbLf & vbLf & sError)
        End Try

    End Sub

    ''' <summary>
    ''' Result-block counterpart of AdjustTestDataDataLS: compares FibreCount with the data rows of
    ''' the IL Margin list and selects the first data cell when they differ, skips the check when
    ''' that list is not mapped, reports errors under 29 with the ClearCellError1 text, and always
    ''' clears the result block afterwards.
    ''' </summary>
    Private Sub AdjustTestResultDataLS(ns As String)
        Dim rng As Microsoft.Office.Interop.Excel.Range = Nothing
        Dim sError As String
        Dim i As Integer
        Dim j As Integer

        Try
            j = m_CableDetails.FibreCount
            rng = mysheet.XmlMapQuery(ns & "IL_x0020_Margin")
            If rng Is Nothing Then Exit Try

            If j <> rng.Rows.Count - 1 Then
                rng.Offset(1, 0).Select()
                If j < rng.Rows.Count - 1 Then
                    For i = 1 To rng.Rows.Count - 1 - j
                    Next
                Else
                    For i = 1 To rng.Rows.Count - 1 - j
                    Next
                End If
            End If

        Catch ex As Exception
            sError = WelsaNix.General.KITSMsg.GetString("ClearCellError1.Text") & " Test Result"
            WelsaNix.General.GerrorMessenger(ModNum, 29, ex.Message & vbLf & vbLf & sError)
        End Try

        ClearTestResultData()
    End Sub

    ''' <summary>
    ''' Empties every mapped block without changing the size of any list, visiting test data blocks
    ''' 1 to NumOfWavelength whatever the layout.
    ''' </summary>
    Private Sub ClearData()
        Dim ith As Integer

        ClearJobData()
        ClearCableDetailsData()
        ClearPassFailData()
        ClearStatAnalysisData()

        For ith = 1 To m_Settings.NumOfWavelength
            ClearTestDataData(ith)
        Next

        ClearTestResultData()
    End Sub

    ''' <summary>
    ''' Opens the report setup dialog for this sheet and applies what it returns. The registry's
    ''' sheet name goes into NRParas before the dialog, and the old XSD path is kept so a change can
    ''' be detected and undone. Any result other than OK ends the method before the workbook or any
    ''' hidden variable is changed.
    ''' </summary>
    Private Sub DoNRSetup()
        Dim sSht As String
        Dim sXSDPath As String
        Dim xmlmap As XmlMap

        sSht = ThisWorkbook.m_sheets.SheetName(ThisWorkbook.KitsSheet.SheetId.NewReport, NRid)
        sXSDPath = NRParas.sXSDPath
        NRParas.sShtName = sSht

        If m_uimanager.DoNewReport(NRParas, 2) <> Windows.Forms.DialogResult.OK Then
            Exit Sub
        End If

        ' A changed XSD path replaces this report's map. Deleting the old map ignores errors, so a
        ' map that is already gone does not stop the new one being recorded.
        If sXSDPath <> NRParas.sXSDPath Then
            ' If the new schema cannot be added, the user is told, the old XSD path is put back
            ' into NRParas and the method ends before the sheet is renamed or any setting is
            ' saved.
            xmlmap = ThisWorkbook.AddKitsXsd(NRParas.sXSDPath)
            If xmlmap Is Nothing Then
                MsgBox(WelsaNix.General.KITSMsg.GetString("UIManagerMsg9.Text") & " " & NRParas.sXSDPath, MsgBoxStyle.Critical)
                NRParas.sXSDPath = sXSDPath
                Exit Sub
            End If

            Try
                KitsWorkbook.XmlMaps(NRParas.sXMLMap).Delete()
            Catch ex As Exception
            End Try

            ' Only once the new map exists are its name and the filtered XSD path stored, under
            ' keys numbered NRid + 1 that the constructor reads back when the workbook is
            ' reopened.
            NRParas.sXMLMap = xmlmap.Name
            m_hidden.SetVariable("New Report XML " & NRid + 1, xmlmap.Name)
            m_hidden.SetVariable("New Report XSD " & NRid + 1, WelsaNix.General.FilterName(NRParas.sXSDPath))
        End If

        ' Renames the sheet tab when the dialog returned a different name and stores the new name
        ' under "New Report N".
        If mysheet.Name <> NRParas.sShtName Then
            mysheet.Name = NRParas.sShtName
            m_hidden.SetVariable("New Report " & NRid + 1, NRParas.sShtName)
        End If

        ' Layout numbers and wavelength flags are saved on every confirmed run. Flags are stored
        ' as TRUE or FALSE under keys such as "NR WL Select(1) 1" for the first wavelength of
        ' report index 0; the constructor treats anything but FALSE as selected.
        m_hidden.SetVariable("NR Data Layout " & NRid + 1, CStr(NRParas.iDataLayout))
        m_hidden.SetVariable("NR Stats Layout " & NRid + 1, CStr(NRParas.iStatsLayout))
        For i As Integer = 0 To m_Settings.NumOfWavelength - 1
            m_hidden.SetVariable("NR WL Select(" & i + 1 & ") " & NRid + 1, CStr(IIf(NRParas.WLSelected(i), "TRUE", "FALSE")))
        Next
    End Sub

    ''' <summary>
    ''' Runs the action for a toolbar control by matching its name against the resource captions of
    ''' buttons 3, 4 and 5: setup, populate or clear. A name matching none of them does nothing.
    ''' DoNotRespond is True while the action runs.
    ''' </summary>
    Public Sub Dispatch(CtrlName As String)
        DoNotRespond = True
        Select Case CtrlName

            Case ctlToolbar.GetString("NewReportToolBarButton3.Text")
                DoNRSetup()

            Case ctlToolbar.GetString("NewReportToolBarButton4.Text")
                PopulateData()

            Case ctlToolbar.GetString("NewReportToolBarButton5.Text")
                ClearData()

        End Select
        DoNotRespond = False
    End Sub
    ''' <summary>
    ''' Called only from the constructor, for a new workbook; errors are reported under 25.
    ''' </summary>
    Private Sub CreateXMLMap()
        Dim sPath As String
        Dim sError As String = ""

        sPath = "/"
        Try
            ' NOTE: Do not create xmap here, leave xmlmap empty as "empty" NR XML
            ' (a) "/" is meaningless if we are to have multiple maps
            ' (b) we will create xmap after system defaults or user xelection XSD mapping
        Catch ex As Exception
            sError = WelsaNix.General.KITSMsg.GetString("XMLError3.Text") & " " & sError
            WelsaNix.General.GerrorMessenger(ModNum, 25, ex.Message)
        End Try

    End Sub


    ''' <summary>
    ''' Binds this instance to NewReport sheet iNum and loads its settings; it must run before any
    ''' event, since ctlToolbar, mysheet and NRParas are used throughout. Everything sits in one
    ''' Try, so a failure, reported under 26, leaves later settings unset. For a new workbook the
    ''' passed map is kept and its name stored when given; otherwise map name and XSD path come from
    ''' hidden variables, and a missing map only produces an information message.
    ''' </summary>
    Public Sub New(iNum As Integer, Optional ByVal xmlmap As XmlMap = Nothing)
        Dim i As Integer

        Try
            ctlToolbar = New System.Resources.ResourceManager(GetType(WelsaNix.ctlNewReportToolbar))
            mysheet = KitsWorkbook.Sheets(ThisWorkbook.m_sheets.SheetName(ThisWorkbook.KitsSheet.SheetId.NewReport, iNum))

            NRid = iNum

            ' Allocates indices 0 to 4, so five wavelength flags fit; a NumOfWavelength above five
            ' makes the loop below throw into the catch.
            ReDim NRParas.WLSelected(4)
            If ThisWorkbook.bIsNewKITS Then
                NRxmlMap = xmlmap
                If Not xmlmap Is Nothing Then
                    NRParas.sXMLMap = NRxmlMap.Name
                End If
                NRParas.sXSDPath = m_hidden.GetVariable("New Report XSD " & iNum + 1)
                CreateXMLMap()
            Else
                NRParas.sXMLMap = m_hidden.GetVariable("New Report XML " & iNum + 1)
                NRParas.sXSDPath = m_hidden.GetVariable("New Report XSD " & iNum + 1)
                If Not XmlMapExists(NRParas.sXMLMap) Then
                    MsgBox(WelsaNix.General.KITSMsg.GetString("XMLError4.Text") & " " & mysheet.Name, MsgBoxStyle.Information, m_ProgName & " " & WelsaNix.General.KITSMsg.GetString("WarningText.Text"))
                End If
            End If

            ' Layouts are read with GetVariable0, passing 1 for the data layout and 0 for the
            ' stats layout as second arguments, and converted with CInt.
            NRParas.iDataLayout = CInt(m_hidden.GetVariable0("NR Data Layout " & iNum + 1, 1))
            NRParas.iStatsLayout = CInt(m_hidden.GetVariable0("NR Stats Layout " & iNum + 1, 0))
            For i = 0 To m_Settings.NumOfWavelength - 1
                ' A stored value of exactly FALSE gives False; any other stored text gives True.
                NRParas.WLSelected(i) = CBool(IIf(m_hidden.GetVariable("NR WL Select(" & i + 1 & ") " & iNum + 1) = "FALSE", False, True))
            Next

        Catch ex As Exception
            WelsaNix.General.GerrorMessenger(ModNum, 26, ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Reports whether the workbook has an XML map named sMap; any exception from the lookup yields
    ''' False.
    ''' </summary>
    Private Function XmlMapExists(sMap As String) As Boolean
        Dim vObj As Object

        XmlMapExists = False
        Try
            vObj = KitsWorkbook.XmlMaps(sMap)
            If Not vObj Is Nothing Then
                XmlMapExists = True
            End If
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Releases the COM reference to the worksheet and forces a garbage collection; after this call
    ''' mysheet still refers to the released COM object.
    ''' </summary>
    Public Overridable Sub Dispose()
        ctlToolbar = Nothing
        If System.Runtime.InteropServices.Marshal.IsComObject(mysheet) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(mysheet)
        GC.Collect()
    End Sub

End Class
End Namespace
