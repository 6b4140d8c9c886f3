' Reads the live data sheet's custom parameters into the workbook settings and builds that sheet's
' command bar. Fixed cell addresses describe the sheet layout. SetLiveDataCellsRegions publishes
' those addresses to ThisWorkbook.LDSheetRegions, and GetCustomLDPara reads terminal names, cable
' details and up to four wavelengths of pass/fail limits from offsets of those addresses.
' ReloadSollemexbar reruns CreateSollemexBar, which calls AddSollemexBars, finds the bar by name,
' clears it, then adds a button, three popup menus and a second button. Each control is built in
' its own Try, so a failure is reported through GerrorMessenger with its own code and the
' remaining controls are still built.
Option Explicit On
Option Strict On
Imports Microsoft.VisualBasic.FileIO
Imports KIDriver
Imports VB = Microsoft.VisualBasic
Imports excel = Microsoft.Office.Interop.Excel
Namespace TaltaDor
Partial Public Class LiveData

    ''' <summary>
    ''' Top-left anchors of the live data sheet regions; the code in this file reaches neighbouring
    ''' cells through Offset from these anchors, so any move must keep the same relative layout.
    ''' </summary>
    Private Const JobDetailsCol1 As String = "B4"
    Private Const JobDetailsCol2 As String = "H4"
    Private Const JobDetailsCol3 As String = "N4"
    ''' <summary>
    ''' Terminal A's name is at P5 and terminal B's is one row below, at P6.
    ''' </summary>
    Private Const TerminalCell As String = "P5"
    ''' <summary>
    ''' Cable details run down column D from D12: fiber count, fiber type, A connector, B connector
    ''' and reference cords at D16.
    ''' </summary>
    Private Const CableDetailsCol1 As String = "D12"
    Private Const CableDetailsCol2 As String = "H12"
    ''' <summary>
    ''' Anchor of the pass/fail grid, with wavelengths across L11 to O11 and the limits in the rows
    ''' below them.
    ''' </summary>
    Private Const PassFailFormulaCell As String = "L11"
    Private Const LengthUnitCell As String = "G12"
    Private Const StatAnalysisCol As String = "I"
    Private Const StatAnalysisRow As Integer = 23
    Private Const TestDataCell As String = "A31"
    Private Const m_MeasRow As Integer = 32


    ''' <summary>
    ''' Passes each parameter cell and its label to the GetCustomLDPara helpers, then reads the cell
    ''' values back into m_Settings and m_CableDetails. The read-back runs outside the Try, so
    ''' conversion errors reach the caller.
    ''' </summary>
    Public Sub GetCustomLDPara()
        Dim WL As Integer
        Dim NumOfWL As Integer

        ' Exceptions are swallowed silently. A failure before the loop leaves NumOfWL at its
        ' default of 0, which skips the wavelength settings. A failure inside the loop leaves
        ' NumOfWL at 4.
        Try
            GetCustomLDPara1(mysheet.Range(TerminalCell), "Terminal A Name")
            GetCustomLDPara1(mysheet.Range(TerminalCell).Offset(1, 0), "Terminal B Name")

            GetCustomLDPara0(mysheet.Range(CableDetailsCol1), "Fiber Count")
            GetCustomLDPara1(mysheet.Range(CableDetailsCol1).Offset(1, 0), "Fiber Type")
            GetCustomLDPara1(mysheet.Range(CableDetailsCol1).Offset(2, 0), "A Connector Type")
            GetCustomLDPara1(mysheet.Range(CableDetailsCol1).Offset(3, 0), "B Connector Type")
            GetCustomLDPara1(mysheet.Range(CableDetailsCol1).Offset(4, 0), "Reference Cords")

            ' The count stops at the first wavelength the helper rejects. If all four are
            ' accepted, the count stays 4. If GetCustomLDParaWL(2) returns False, NumOfWL becomes
            ' 2 and only wavelengths 0 and 1 are used. If wavelength 0 is rejected, the count is
            ' 0.
            NumOfWL = 4
            For WL = 0 To 3
                If Not GetCustomLDParaWL(WL) Then
                    NumOfWL = WL
                    Exit For
                End If
            Next WL

            ' The count is written, as text, only when at least one wavelength was accepted.
            If NumOfWL > 0 Then ThisWorkbook.m_hidden.SetVariable("Number of Wavelengths", CStr(NumOfWL))

        Catch ex As Exception
        End Try
        ' An empty cell gives an empty string through CStr and 0 through CInt or CDbl. Non-numeric
        ' text in a numeric cell throws InvalidCastException here, uncaught.
        ThisWorkbook.m_Settings.TerminalA.TerminalName = CStr(mysheet.Range(TerminalCell).Value)
        ThisWorkbook.m_Settings.TerminalB.TerminalName = CStr(mysheet.Range(TerminalCell).Offset(1, 0).Value)
        ThisWorkbook.m_CableDetails.FibreCount = CInt(mysheet.Range(CableDetailsCol1).Value)
        ThisWorkbook.m_CableDetails.FibreType = CStr(mysheet.Range(CableDetailsCol1).Offset(1, 0).Value)
        ThisWorkbook.m_CableDetails.ConnectorTypeA = CStr(mysheet.Range(CableDetailsCol1).Offset(2, 0).Value)
        ThisWorkbook.m_CableDetails.ConnectorTypeB = CStr(mysheet.Range(CableDetailsCol1).Offset(3, 0).Value)
        ThisWorkbook.m_CableDetails.ReferenceCords = CStr(mysheet.Range(CableDetailsCol1).Offset(4, 0).Value)

        ' With no wavelengths accepted, the settings keep their previous wavelength count and
        ' limits.
        If NumOfWL <= 0 Then Return

        With ThisWorkbook.m_Settings
            .NumOfWavelength = NumOfWL
            For WL = 0 To NumOfWL - 1
                ' Each wavelength index is a column offset from L11. For example, WL = 2 reads its
                ' wavelength from N11, its FA from N12 and its OL from N20.
                .Wavelength(WL) = CInt(mysheet.Range(PassFailFormulaCell).Offset(0, WL).Value)
                With .PassFail
                    .WL(WL).FA = CDbl(mysheet.Range(PassFailFormulaCell).Offset(1, WL).Value)
                    ' SL, CT, CL, DL and UA are single values, not per-wavelength ones, so they
                    ' are read only from the first column, L13 to L17.
                    If WL = 0 Then
                        .SL = CDbl(mysheet.Range(PassFailFormulaCell).Offset(2, WL).Value)
                        .CT = CDbl(mysheet.Range(PassFailFormulaCell).Offset(3, WL).Value)
                        .CL = CDbl(mysheet.Range(PassFailFormulaCell).Offset(4, WL).Value)
                        .DL = CDbl(mysheet.Range(PassFailFormulaCell).Offset(5, WL).Value)
                        .UA = CDbl(mysheet.Range(PassFailFormulaCell).Offset(6, WL).Value)
                    End If
                    ' OL comes from nine rows below the anchor, row 20. Offsets 7 and 8 are not
                    ' read.
                    .WL(WL).OL = CDbl(mysheet.Range(PassFailFormulaCell).Offset(9, WL).Value)
                End With
            Next WL
        End With

    End Sub

    ''' <summary>
    ''' Copies every layout constant into LDSheetRegions, so code that reads the workbook's region
    ''' table uses the same addresses as this class.
    ''' </summary>
    Private Sub SetLiveDataCellsRegions()

        With ThisWorkbook.LDSheetRegions
            .JobDetailsCol1 = JobDetailsCol1
            .JobDetailsCol2 = JobDetailsCol2
            .JobDetailsCol3 = JobDetailsCol3
            .TerminalCell = TerminalCell
            .CableDetailsCol1 = CableDetailsCol1
            .CableDetailsCol2 = CableDetailsCol2
            .PassFailFormulaCell = PassFailFormulaCell
            .LengthUnitCell = LengthUnitCell
            .StatAnalysisCol = StatAnalysisCol
            .StatAnalysisRow = StatAnalysisRow
            .TestDataCell = TestDataCell
            .m_MeasRow = m_MeasRow
        End With

    End Sub

    ''' <summary>
    ''' Clears any existing comment first, because Excel's AddComment fails on a cell that already
    ''' has one. Any failure is reported with code 6 rather than thrown.
    ''' </summary>
    Private Sub AddCellComment(ByVal ThisCell As String)
        Try
            mysheet.Range(ThisCell).ClearComments()
            mysheet.Range(ThisCell).AddComment()
            mysheet.Range(ThisCell).Comment.Text("Data is overwritten")
        Catch ex As Exception
            WelsaNix.General.GerrorMessenger(ModNum, 6, ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Public entry point for rebuilding the live data command bar.
    ''' </summary>
    Public Sub ReloadSollemexbar()
        CreateSollemexBar()
    End Sub


    ''' <summary>
    ''' The order of the steps matters. It registers the bars for this sheet, finds the bar by name,
    ''' clears it, and only then adds controls. bText and tText are reused for every caption and
    ''' tooltip.
    ''' </summary>
    Private Sub CreateSollemexBar()
        Dim sheetId As Integer
        Dim popMenuBar As Microsoft.Office.Core.CommandBar
        Dim popMenu As Microsoft.Office.Core.CommandBarPopup = Nothing
        Dim bText As String = ""
        Dim tText As String = ""

        ' The live data sheet's position in m_sheets is passed along with every control added
        ' below.
        sheetId = ThisWorkbook.m_sheets.IndexOf(ThisWorkbook.KitsSheet.SheetId.LiveData, -1)
        'Insert Sollemex bar here
        Try
            ThisWorkbook.m_tbMan.AddSollemexBars(sheetId)
        Catch ex As ArgumentOutOfRangeException
            WelsaNix.General.GerrorMessenger(ModNum, 7, ex.Message)
        End Try

        ' The name lookup in CommandBars throws when no bar has that name, so the exception is
        ' turned into Nothing.
        Try
            popMenuBar = General.KitsApplication.CommandBars(General.TOOLBAR_NAME)
        Catch ex As Exception
            popMenuBar = Nothing
        End Try

        ' Without the bar nothing is built, and the method returns silently.
        If popMenuBar Is Nothing Then Exit Sub


        ' Clearing first means a rebuild through ReloadSollemexbar starts from an empty bar.
        ThisWorkbook.m_tbMan.ClearSollemexbar()

        Try
            ' Both strings are handed to GetConnectNameTip and then used as the button's caption
            ' and tooltip.
            ThisWorkbook.m_tbMan.GetConnectNameTip(bText, tText)
            ThisWorkbook.m_tbMan.AddButtonToBar(popMenuBar, bText, 14, tText, 64, sheetId)
        Catch ex As Exception
            WelsaNix.General.GerrorMessenger(ModNum, 8, ex.Message)
        End Try

        ' add the Setup button
        Try
            ' If a menu's own caption lookup or AddMenuToBar throws, the outer catch (code 43)
            ' skips every item of that menu. A failing item is caught by its own Try, so the items
            ' after it are still added.
            bText = ctlToolbar.GetString("LiveDataToolbarButton3.Text")
            tText = ctlToolbar.GetString("LiveDataToolbarButton3.ToolTipText")
            popMenu = ThisWorkbook.m_tbMan.AddMenuToBar(popMenuBar, bText, tText)
            'add an ID and entry point:
            Try
                bText = ctlToolbar.GetString("SetupMenuItem3.Text")
                ThisWorkbook.m_tbMan.AddItemToMenu(popMenu, bText, 17, 222, sheetId, False)
            Catch ex As Exception
                WelsaNix.General.GerrorMessenger(ModNum, 10, ex.Message)
            End Try
            Try
                bText = ctlToolbar.GetString("SetupMenuItem2.Text")
                ThisWorkbook.m_tbMan.AddItemToMenu(popMenu, bText, 16, 107, sheetId, False)
            Catch ex As Exception
                WelsaNix.General.GerrorMessenger(ModNum, 9, ex.Message)
            End Try
            Try
                bText = ctlToolbar.GetString("SetupMenuItem1.Text")
                ThisWorkbook.m_tbMan.AddItemToMenu(popMenu, bText, 15, 31, sheetId, False)
            Catch ex As Exception
                WelsaNix.General.GerrorMessenger(ModNum, 42, ex.Message)
            End Try
            Try
                bText = ctlToolbar.GetString("SetupMenuItem4.Text")
                ThisWorkbook.m_tbMan.AddItemToMenu(popMenu, bText, 18, 0, sheetId, True) 'Start of group
            Catch ex As Exception
                WelsaNix.General.GerrorMessenger(ModNum, 11, ex.Message)
            End Try
            Try
                bText = ctlToolbar.GetString("SetupMenuItem5.Text")
            Catch ex As Exception
                WelsaNix.General.GerrorMessenger(ModNum, 12, ex.Message)
            End Try
            Try
                bText = ctlToolbar.GetString("SetupMenuItem6.Text")
                ThisWorkbook.m_tbMan.AddItemToMenu(popMenu, bText, 20, 0, sheetId, False)
            Catch ex As Exception
                WelsaNix.General.GerrorMessenger(ModNum, 13, ex.Message)
            End Try
            Try
                ' Toggle captions reflect the current preference. For example, with
                ' ShowProjectSection True the item takes ShowHideMenu2's text, and otherwise
                ' ShowHideMenu1's.
                If ThisWorkbook.m_Prefs.ShowProjectSection Then
                    bText = ctlToolbar.GetString("ShowHideMenu2.Text")
                Else
                    bText = ctlToolbar.GetString("ShowHideMenu1.Text")
                End If
                ThisWorkbook.m_tbMan.AddItemToMenu(popMenu, bText, 21, 183, sheetId, True) 'Start of group
            Catch ex As Exception
                WelsaNix.General.GerrorMessenger(ModNum, 14, ex.Message)
            End Try
            Try
                If ThisWorkbook.m_Prefs.ShowFormulaSection Then
                    bText = ctlToolbar.GetString("ShowHideMenu4.Text")
                Else
                    bText = ctlToolbar.GetString("ShowHideMenu3.Text")
                End If
                ThisWorkbook.m_tbMan.AddItemToMenu(popMenu, bText, 22, 183, sheetId, False)
            Catch ex As Exception
                WelsaNix.General.GerrorMessenger(ModNum, 15, ex.Message)
            End Try
            Try
                If ThisWorkbook.m_Prefs.ShowSummarySection Then
                    bText = ctlToolbar.GetString("ShowHideMenu6.Text")
                Else
                    bText = ctlToolbar.GetString("ShowHideMenu5.Text")
                End If
                ThisWorkbook.m_tbMan.AddItemToMenu(popMenu, bText, 23, 183, sheetId, False)
            Catch ex As Exception
                WelsaNix.General.GerrorMessenger(ModNum, 16, ex.Message)
            End Try
            Try
                ' The caption is chosen by the workbook's bKITSUnlinked state, using
                ' SetupMenuItem8 when it is True.
                If ThisWorkbook.bKITSUnlinked Then
                    bText = ctlToolbar.GetString("SetupMenuItem8.Text")
                Else
                    bText = ctlToolbar.GetString("SetupMenuItem7.Text")
                End If
                ThisWorkbook.m_tbMan.AddItemToMenu(popMenu, bText, 36, 0, sheetId, True) 'Start of group
            Catch ex As Exception
                WelsaNix.General.GerrorMessenger(ModNum, 47, ex.Message)
            End Try
        Catch ex As Exception
            WelsaNix.General.GerrorMessenger(ModNum, 43, ex.Message)
        End Try

        Try
            ' The second popup menu is built the same way, and a failure in its caption or
            ' creation is reported with code 48.
            bText = ctlToolbar.GetString("LiveDataToolbarButton4.Text")
            tText = ctlToolbar.GetString("LiveDataToolbarButton4.ToolTipText")
            popMenu = ThisWorkbook.m_tbMan.AddMenuToBar(popMenuBar, bText, tText)
            Try
                bText = ctlToolbar.GetString("TestDataMenuItem1.Text")
            Catch ex As Exception
                WelsaNix.General.GerrorMessenger(ModNum, 17, ex.Message)
            End Try
            Try
                bText = ctlToolbar.GetString("TestDataMenuItem4.Text")
            Catch ex As Exception
                WelsaNix.General.GerrorMessenger(ModNum, 18, ex.Message)
            End Try
            Try
                bText = ctlToolbar.GetString("TestDataMenuItem5.Text")
                ThisWorkbook.m_tbMan.AddItemToMenu(popMenu, bText, 26, 0, sheetId, False)
            Catch ex As Exception
                WelsaNix.General.GerrorMessenger(ModNum, 19, ex.Message)
            End Try
            Try
                ' bSecureData True selects SetupMenuItem9's text, and False selects
                ' SetupMenuItem10's.
                If ThisWorkbook.m_SecureData.bSecureData Then
                    bText = ctlToolbar.GetString("SetupMenuItem9.Text")
                Else
                    bText = ctlToolbar.GetString("SetupMenuItem10.Text")
                End If
                ThisWorkbook.m_tbMan.AddItemToMenu(popMenu, bText, 19, 205, sheetId, False)
            Catch ex As Exception
                WelsaNix.General.GerrorMessenger(ModNum, 52, ex.Message)
            End Try

            Try
                bText = ctlToolbar.GetString("TestDataMenuItem7.Text")
                ThisWorkbook.m_tbMan.AddItemToMenu(popMenu, bText, 28, 0, sheetId, True) 'Start of group
            Catch ex As Exception
                WelsaNix.General.GerrorMessenger(ModNum, 44, ex.Message)
            End Try

            Try
                bText = ctlToolbar.GetString("TestDataMenuItem8.Text")
                ThisWorkbook.m_tbMan.AddItemToMenu(popMenu, bText, 29, 0, sheetId, False)
            Catch ex As Exception
                WelsaNix.General.GerrorMessenger(ModNum, 43, ex.Message)
            End Try
            Try
                bText = ctlToolbar.GetString("TestDataMenuItem9.Text")
                ThisWorkbook.m_tbMan.AddItemToMenu(popMenu, bText, 30, 0, sheetId, False)
            Catch ex As Exception
                WelsaNix.General.GerrorMessenger(ModNum, 46, ex.Message)
            End Try

            Try
                bText = ctlToolbar.GetString("TestDataMenuItem6.Text")
                ThisWorkbook.m_tbMan.AddItemToMenu(popMenu, bText, 27, 184, sheetId, True) 'Start of group
            Catch ex As Exception
                WelsaNix.General.GerrorMessenger(ModNum, 20, ex.Message)
            End Try

        Catch ex As Exception
            WelsaNix.General.GerrorMessenger(ModNum, 48, ex.Message)
        End Try


        Try
            ' The third popup menu gathers the Clear items, and a failure in its caption or
            ' creation is reported with code 45.
            bText = ctlToolbar.GetString("LiveDataToolbarButton5.Text")
            tText = ctlToolbar.GetString("LiveDataToolbarButton5.ToolTipText")
            popMenu = ThisWorkbook.m_tbMan.AddMenuToBar(popMenuBar, bText, tText)
            'add an ID and entry point:
            Try
                bText = ctlToolbar.GetString("ClearMenuItem1.Text")
                ThisWorkbook.m_tbMan.AddItemToMenu(popMenu, bText, 31, 1088, sheetId, False)
            Catch ex As Exception
                WelsaNix.General.GerrorMessenger(ModNum, 21, ex.Message)
            End Try
            Try
                bText = ctlToolbar.GetString("ClearMenuItem2.Text")
                ThisWorkbook.m_tbMan.AddItemToMenu(popMenu, bText, 32, 0, sheetId, False)
            Catch ex As Exception
                WelsaNix.General.GerrorMessenger(ModNum, 22, ex.Message)
            End Try
            Try
                bText = ctlToolbar.GetString("ClearMenuItem3.Text")
                ThisWorkbook.m_tbMan.AddItemToMenu(popMenu, bText, 33, 0, sheetId, False)
            Catch ex As Exception
                WelsaNix.General.GerrorMessenger(ModNum, 23, ex.Message)
            End Try
            Try
                bText = ctlToolbar.GetString("ClearMenuItem4.Text")
                ThisWorkbook.m_tbMan.AddItemToMenu(popMenu, bText, 34, 0, sheetId, True)
            Catch ex As Exception
                WelsaNix.General.GerrorMessenger(ModNum, 24, ex.Message)
            End Try
            Try
                bText = ctlToolbar.GetString("ClearMenuItem5.Text")
                ThisWorkbook.m_tbMan.AddItemToMenu(popMenu, bText, 35, 0, sheetId, False)
            Catch ex As Exception
                WelsaNix.General.GerrorMessenger(ModNum, 25, ex.Message)
            End Try
        Catch ex As Exception
            WelsaNix.General.GerrorMessenger(ModNum, 45, ex.Message)
        End Try

        Try
            ' The second standalone button gets its caption and tooltip from GetJumpNameTip, the
            ' same way the first button uses GetConnectNameTip.
            ThisWorkbook.m_tbMan.GetJumpNameTip(bText, tText)
            ThisWorkbook.m_tbMan.AddButtonToBar(popMenuBar, bText, 1, tText, 983, sheetId)
        Catch ex As Exception
            WelsaNix.General.GerrorMessenger(ModNum, 26, ex.Message)
        End Try

        ' Lets pending window messages be processed before returning, so the rebuilt bar can
        ' repaint.
        System.Windows.Forms.Application.DoEvents()

    End Sub


End Class
End Namespace
