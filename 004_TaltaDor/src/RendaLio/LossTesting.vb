' Runs the "Loss Testing" worksheet as a fibre loss test report: meter readings go into the fibre
' data rows, and generated Excel formulas turn reference and power readings into link loss,
' pass/fail and margin results. New binds the sheet and the logo, and the first Activate calls
' InitialiseMe, which loads the DATAMAPLib map, resolves m_TestMap and both data blocks and builds
' the formulas. Sheet events go to Dispatch(Range), and Dispatch(String) matches control names
' built from the keys CreateSollemexBar uses. The setup forms write oSettings and the Formula Data
' cells and then rebuild the formulas, with the ones digit of TestDirections choosing the
' direction and its tens digit the return loss columns.
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Core

Namespace RendaLio
Public Class LossTesting
    ''' <summary>
    ''' Event source for the class: its Activate, Deactivate, Change, SelectionChange and
    ''' BeforeDoubleClick handlers are wired here, and New assigns it the workbook sheet named "Loss
    ''' Testing".
    ''' </summary>
    Dim WithEvents mysheet As Excel.Worksheet
    ''' <summary>
    ''' Assigned in New from the OLE object named imgLogo; InitialiseMe loads its picture and its
    ''' Click handler opens m_WebUrl.
    ''' </summary>
    Dim WithEvents imgLogo As Interop.MSForms.Image
    ''' <summary>
    ''' Set after the first Activate has run InitialiseMe, so the map loading and formula building
    ''' happen once per instance while the toolbar is rebuilt on each activation.
    ''' </summary>
    Dim m_Initialised As Boolean
    ''' <summary>
    ''' Report map created by InitialiseMe from the stdxml31.map file and linked to mysheet; named
    ''' cells such as "Formula Data!Number Of Fibres" are reached through it, and it supplies
    ''' m_TestMap.
    ''' </summary>
    Dim m_RepMap As Interop.DATAMAPLib.SheetMap
    ''' <summary>
    ''' Per-fibre view of the data rows taken from m_RepMap.GetTestMap; Range and Cell take a
    ''' quantity name, a wavelength slot (1 or 2), a direction and a fibre number, where fibre 1 is
    ''' row m_MeasRow and -1 is passed for quantities with no slot or direction.
    ''' </summary>
    Dim m_TestMap As Interop.DATAMAPLib.TestMap
    ''' <summary>
    ''' Current test configuration, public so other code can read it; TestDirections,
    ''' TestWavelengths (0 both, 1 first only, 2 second only), RefLoc and ConnectedMeter decide
    ''' which columns receive readings and which formulas are written.
    ''' </summary>
    Public oSettings As WelsaNix2000.LossTestingSettings

    ''' <summary>
    ''' Handler for the project information cells; InitialiseMe gives it the "Sheet Control!Project
    ''' Info Cells" range, and Dispatch forwards the overlapping part of each edit to it.
    ''' </summary>
    Dim m_ProjectRange As ProjectInfo
    ''' <summary>
    ''' Data blocks for the first and second wavelength; only indexes 1 and 2 are filled, and the
    ''' ranges of the second block are those of the first block shifted right by the first block's
    ''' column count.
    ''' </summary>
    Dim m_DataRange(2) As LossTestingNm.ILossTestingNmData
    Private m_ChangeEventProcessing As Boolean
    ''' <summary>
    ''' Sheet row of fibre 1, read from "Test Data!Test Data 1st Row"; data rows run from here to
    ''' m_MeasRow + fibre count - 1, and this row is the template copied when rows are inserted.
    ''' </summary>
    Private m_MeasRow As Integer
    ''' <summary>
    ''' Wavelength of the slot chosen by TestPowerReadTarget or TestReturnLossReadTarget;
    ''' DoMeterReading and DoReturnLossReading set the meter to it, so a target test has to run
    ''' before each reading.
    ''' </summary>
    Private m_CurrentWavelength As Double
    Private m_ConnectButton As Boolean
    ''' <summary>
    ''' Any error from FollowHyperlink is swallowed, so a failed link does not disturb the sheet.
    ''' </summary>
    Private Sub imgLogo_Click() Handles imgLogo.Click
        Try
            workbook.FollowHyperlink(m_WebUrl)
        Catch ex As Exception
            'Presumably Workbook couldn't open the hyperlink !
        End Try
    End Sub
    ''' <summary>
    ''' Initialisation runs only once, guarded by m_Initialised, but the toolbar, the section
    ''' visibility, the header shading and the connect state are refreshed on every activation,
    ''' because Deactivate removes the toolbar controls.
    ''' </summary>
    Private Sub mysheet_Activate() Handles mysheet.Activate
        Dim b As String
        If Not m_Initialised Then
            Try
                ' Passing True as the last argument protects the sheet for the user interface
                ' only, so this code can keep writing into locked cells; a password already on the
                ' sheet makes the call fail, and that failure is tolerated.
                mysheet.Protect(, True, True, True, True)
            Catch ex As Exception
                ' workbook creator probably has a password
            End Try
            ' m_Initialised is set after InitialiseMe returns, and InitialiseMe catches its own
            ' errors, so a failed initialisation is not run again on the next activation.
            Me.InitialiseMe()
            m_Initialised = True
        End If
        Try 'set up toolbar
            Me.CreateSollemexBar()
            Me.ShowFormulaSection(False, False, False)
            ' Shades A1:U3 with colour index 40. The call above passes False for every force flag,
            ' so the oSettings flags alone decide which sections are visible.
            mysheet.Range("A1", "U3").Interior.ColorIndex = 40
            b = m_tester.LegacyError(1002242, 2)
            m_tester.OnConnectButton(b)
            m_tbMan.UpdateLossTestingConnect(b)
        Catch ex As Exception
            Debug.Assert(False, ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Column numbers of the reading cells, shared between the read-target tests and the reading
    ''' routines. The L1/L2 fields hold the fixed sheet columns for each wavelength, direction and
    ''' quantity, while the m_L* fields hold the columns chosen for the current configuration, with
    ''' -1 meaning no column.
    ''' </summary>
    Private Class LegacyState
        ''' <summary>
        ''' Filled from m_TestMap for fibre 1: R fields are Ref columns, P fields Power columns and
        ''' Rl fields Return columns. The Power fields are crossed, so L1AP holds the BA power
        ''' column and L1BP the AB one.
        ''' </summary>
        Public L1AP, L1AR, L1BP, L1BR, L2AP, L2AR, L2BP, L2BR, L1BRl, L1ARl, L2BRl, L2ARl As Integer
        ''' <summary>
        ''' Local and remote power and reference columns chosen by TestPowerReadTarget for each
        ''' wavelength; any that the configuration does not use stay -1.
        ''' </summary>
        Public m_L1LocPCol, m_L1RemPCol, m_L1LocRCol, m_L1RemRCol As Integer
        ''' <summary>
        ''' Return loss column chosen by TestReturnLossReadTarget for the first wavelength, or -1
        ''' when there is none; m_L2LCol is the same for the second wavelength.
        ''' </summary>
        Public m_L1LCol As Integer
        Public m_L2LocPCol, m_L2RemPCol, m_L2LocRCol, m_L2RemRCol As Integer
        Public m_L2LCol As Integer
    End Class
    ''' <summary>
    ''' Created in New before any sheet event can use it.
    ''' </summary>
    Dim oState As LegacyState
    ''' <summary>
    ''' Both handlers send the target range to Dispatch, so a double-click is processed like an edit
    ''' of that range; setting Cancel stops Excel from entering in-cell edit mode.
    ''' </summary>
    Private Sub mysheet_BeforeDoubleClick(ByVal Target As Excel.Range, ByRef Cancel As Boolean) Handles mysheet.BeforeDoubleClick
        Dispatch(Target)
        Cancel = True
    End Sub
    Private Sub mysheet_Change(ByVal Target As Excel.Range) Handles mysheet.Change
        Dispatch(Target)
    End Sub
    ''' <summary>
    ''' Removes the controls added by CreateSollemexBar, using the same keys. Each removal is
    ''' guarded so a missing control does not stop the rest.
    ''' </summary>
    Private Sub mysheet_Deactivate() Handles mysheet.Deactivate
        Dim ctrl As CommandBarControl
        Dim strButtonID, strButtonLabel As String
        Try
            Dim newCommandBar As CommandBar = CType(General.Application.CommandBars(TOOLBAR_NAME), CommandBar)
            If newCommandBar Is Nothing Then
                Exit Sub
            End If
            Try
                strButtonID = m_tester.LegacyError(1002243, 1)
                strButtonLabel = m_tester.LegacyError(1002243, 2)
                Try
                    ctrl = newCommandBar.Controls(strButtonID)
                Catch ex As ArgumentException
                    ' When the first button's ID is not found, a second ID from another
                    ' LegacyError key is tried before giving up on that button.
                    strButtonID = m_tester.LegacyError(1004142, 2)
                    ctrl = newCommandBar.Controls(strButtonID)
                End Try
                ' Debug.Assert flags a control whose tooltip differs from the expected label in
                ' debug builds, but the delete goes ahead either way.
                Debug.Assert(ctrl.TooltipText = strButtonLabel)
                ctrl.Delete()
            Catch ex As Exception
            End Try
            ' The nesting mirrors CreateSollemexBar: when a menu's own lookup or delete throws,
            ' its Catch also skips the deletes of that menu's items.
            Try
                strButtonID = m_tester.LegacyError(1002243, 3)
                strButtonLabel = m_tester.LegacyError(1002243, 4)
                ctrl = newCommandBar.Controls(strButtonID)
                Debug.Assert(ctrl.TooltipText = strButtonLabel)
                ctrl.Delete()
                Try
                    strButtonID = m_tester.LegacyError(1002243, 5)
                    ctrl = newCommandBar.Controls(strButtonID)
                    ctrl.Delete()
                Catch ex As Exception
                End Try
                Try
                    strButtonID = m_tester.LegacyError(1002243, 6)
                    ctrl = newCommandBar.Controls(strButtonID)
                    ctrl.Delete()
                Catch ex As Exception
                End Try
                Try
                    strButtonID = m_tester.LegacyError(1002243, 7)
                    ctrl = newCommandBar.Controls(strButtonID)
                    ctrl.Delete()
                Catch ex As Exception
                End Try
                Try
                    strButtonID = m_tester.LegacyError(1002243, 8)
                    ctrl = newCommandBar.Controls(strButtonID)
                    ctrl.Delete()
                Catch ex As Exception
                End Try
                Try
                    strButtonID = m_tester.LegacyError(1002243, 9)
                    ctrl = newCommandBar.Controls(strButtonID)
                    ctrl.Delete()
                Catch ex As Exception
                End Try
            Catch ex As Exception
            End Try
            Try
                strButtonID = m_tester.LegacyError(1002243, 26)
                strButtonLabel = m_tester.LegacyError(1002243, 27)
                ctrl = newCommandBar.Controls(strButtonID)
                Debug.Assert(ctrl.TooltipText = strButtonLabel)
                ctrl.Delete()
                Try
                    strButtonID = m_tester.LegacyError(1002243, 28)
                    ctrl = newCommandBar.Controls(strButtonID)
                    ctrl.Delete()
                Catch ex As Exception
                End Try
                Try
                    strButtonID = m_tester.LegacyError(1002243, 29)
                    ctrl = newCommandBar.Controls(strButtonID)
                    ctrl.Delete()
                Catch ex As Exception
                End Try
                Try
                    strButtonID = m_tester.LegacyError(1002243, 30)
                    ctrl = newCommandBar.Controls(strButtonID)
                    ctrl.Delete()
                Catch ex As Exception
                End Try
                Try
                    strButtonID = m_tester.LegacyError(1002243, 31)
                    ctrl = newCommandBar.Controls(strButtonID)
                    ctrl.Delete()
                Catch ex As Exception
                End Try
                Try
                    strButtonID = m_tester.LegacyError(1002243, 32)
                    ctrl = newCommandBar.Controls(strButtonID)
                    ctrl.Delete()
                Catch ex As Exception
                End Try
            Catch ex As Exception
            End Try
            Try
                strButtonID = m_tester.LegacyError(1002243, 33)
                strButtonLabel = m_tester.LegacyError(1002243, 34)
                ctrl = newCommandBar.Controls(strButtonID)
                Debug.Assert(ctrl.TooltipText = strButtonLabel)
                ctrl.Delete()
                Try
                    strButtonID = m_tester.LegacyError(1002243, 35)
                    ctrl = newCommandBar.Controls(strButtonID)
                    ctrl.Delete()
                Catch ex As Exception
                End Try
                Try
                    strButtonID = m_tester.LegacyError(1002243, 36)
                    ctrl = newCommandBar.Controls(strButtonID)
                    ctrl.Delete()
                Catch ex As Exception
                End Try
            Catch ex As Exception
            End Try
            Try
                strButtonID = ""
                strButtonLabel = m_tester.LegacyError(1002243, 37)
                ctrl = newCommandBar.Controls(strButtonID)
                Debug.Assert(ctrl.TooltipText = strButtonLabel)
                ctrl.Delete()
            Catch ex As Exception
            End Try
            Try
                ' Application.DoEvents is reached late-bound through CObj, and any failure there
                ' is ignored.
                CObj(General.Application).DoEvents()
            Catch ex As Exception
            End Try
        Catch ex As Exception
            ' Only the toolbar lookup itself can reach this outer handler, because every delete
            ' above has its own Catch.
            Debug.Assert(False, ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Selection changes go to the same Dispatch as edits and double-clicks.
    ''' </summary>
    Private Sub mysheet_SelectionChange(ByVal Target As Excel.Range) Handles mysheet.SelectionChange
        Dispatch(Target)
    End Sub
    ''' <summary>
    ''' Decides what a selected cell does. With the meter linked and a single cell selected, it
    ''' takes a two-way autotest reading, a power/reference reading or a return loss reading;
    ''' otherwise a cell listed under "Dialog Control" opens the matching setup form.
    ''' </summary>
    Private Sub Worksheet_SelectionChange(ByVal Target As Excel.Range)
        Dim intLambdaLoc As Integer
        Dim strCaption As String
        Dim meter As KiDrv2Lib.KIMeter
        Try
            ' All twelve fibre-1 column numbers in oState are refreshed on each call, because the
            ' read-target tests and the reading routines compare columns and build cell addresses
            ' from them.
            oState.L1AR = CInt(m_TestMap.Range("Ref", 1, "AB", 1).Column)
            oState.L1BR = CInt(m_TestMap.Range("Ref", 1, "BA", 1).Column)
            oState.L1AP = CInt(m_TestMap.Range("Power", 1, "BA", 1).Column)
            oState.L1BP = CInt(m_TestMap.Range("Power", 1, "AB", 1).Column)
            oState.L1BRl = CInt(m_TestMap.Range("Return", 1, "BA", 1).Column)
            oState.L1ARl = CInt(m_TestMap.Range("Return", 1, "AB", 1).Column)
            oState.L2AR = CInt(m_TestMap.Range("Ref", 2, "AB", 1).Column)
            oState.L2BR = CInt(m_TestMap.Range("Ref", 2, "BA", 1).Column)
            oState.L2AP = CInt(m_TestMap.Range("Power", 2, "BA", 1).Column)
            oState.L2BP = CInt(m_TestMap.Range("Power", 2, "AB", 1).Column)
            oState.L2BRl = CInt(m_TestMap.Range("Return", 2, "BA", 1).Column)
            oState.L2ARl = CInt(m_TestMap.Range("Return", 2, "AB", 1).Column)
            meter = m_tester.Meter
            ' Target.Count <= 1 skips meter readings for multi-cell selections; those selections
            ' still fall through to the dialog lookup.
            If meter.LinkState And Target.Count <= 1 Then
                ' In two-way autotest mode only Test2WayReadTarget is consulted, and the method
                ' exits whether or not the cell qualified, so no dialog opens from this branch.
                If meter.AutoTestTwoWayMode Then
                    If Test2WayReadTarget(Target.Row, Target.Column) Then
                        Me.Do2WayAutotestReading(Target.Row)
                    End If
                    Exit Sub
                ElseIf TestPowerReadTarget(Target.Row, Target.Column, intLambdaLoc) Then
                    Me.DoMeterReading(Target.Row, intLambdaLoc)
                    Exit Sub
                ElseIf TestReturnLossReadTarget(Target.Row, Target.Column, intLambdaLoc) Then
                    Me.DoReturnLossReading(Target.Row, intLambdaLoc)
                    Exit Sub
                End If
            End If
            ' strCaption receives the Name attribute of the matching Dialog Control element:
            ' Location opens location setup, Methods or Wavelengths open test setup, and any other
            ' name opens pass/fail setup at the page of that name.
            If FindAssociatedDialog(Target.Row, Target.Column, strCaption) Then
                If strCaption = "Location" Then
                    Me.SetLocationSetup()
                ElseIf strCaption = "Methods" Or strCaption = "Wavelengths" Then
                    Me.SetTestSetup()
                Else
                    Me.SetPassFailSetup(strCaption)
                End If
            End If
        Catch ex As Exception
            Debug.WriteLine(ex.Message)
        Finally
            meter = Nothing
        End Try

    End Sub
    ''' <summary>
    ''' Regenerates every loss, pass/fail and margin formula from oSettings. It clears the loss
    ''' cells, writes reference-minus-power loss formulas for the enabled directions and
    ''' wavelengths, adds the enabled return loss cells to the conditions, builds the Fibre Pass
    ''' Fail formula with its format condition and the Fibre Pass Margin formula on fibre 1, and
    ''' then copies them down to every fibre row.
    ''' </summary>
    Private Sub BuildPassFailFormulas()
        Dim strRef1AB, strRef2AB, strRef1BA, strRef2BA As String
        Dim strPow1AB, strPow2AB, strPow1BA, strPow2BA As String
        Dim strLLoss1AB, strLLoss2AB, strLLoss1BA, strLLoss2BA As String
        Dim strLLoss1ALL, strLLoss2ALL As String
        Dim strLoss1, strLoss2 As String
        Dim strRLoss1A, strRLoss2A, strRLoss1B, strRLoss2B As String
        Dim strRLoss1AB, strRLoss2AB, strRLoss1BA, strRLoss2BA As String
        Dim strLimit1, strLimit2, strORL1, strORL2, strPF1, strPF2 As String
        Dim strTemp1, strTemp2, strTemp3, strTemp4 As String
        Dim strPF As String
        Dim iRowMax As Integer
        Dim iTestDirs As Integer
        Dim strPass, strFail As String
        Dim iCell, iActiveCol, iFPHeading As Integer
        Dim iCol As Integer
        Dim strRange, strValue As String

        ' reference reading cell addresses
        strRef1AB = m_TestMap.Cell("Ref", 1, "AB", 1)
        strRef1BA = m_TestMap.Cell("Ref", 1, "BA", 1)
        strPow1BA = m_TestMap.Cell("Power", 1, "BA", 1)
        strPow1AB = m_TestMap.Cell("Power", 1, "AB", 1)
        ' calculated cell addresses
        strLLoss1AB = m_TestMap.Cell("Loss", 1, "AB", 1)
        strLLoss1BA = m_TestMap.Cell("Loss", 1, "BA", 1)
        strLLoss1ALL = m_TestMap.Cell("Loss", 1, "ALL", 1)
        strRLoss1AB = m_TestMap.Cell("Return", 1, "AB", 1)
        strRLoss1BA = m_TestMap.Cell("Return", 1, "BA", 1)
        ' reference reading cell addresses
        strRef2AB = m_TestMap.Cell("Ref", 2, "AB", 1)
        strRef2BA = m_TestMap.Cell("Ref", 2, "BA", 1)
        strPow2BA = m_TestMap.Cell("Power", 2, "BA", 1)
        strPow2AB = m_TestMap.Cell("Power", 2, "AB", 1)
        ' calculated cell addresses
        strLLoss2AB = m_TestMap.Cell("Loss", 2, "AB", 1)
        strLLoss2BA = m_TestMap.Cell("Loss", 2, "BA", 1)
        strLLoss2ALL = m_TestMap.Cell("Loss", 2, "ALL", 1)
        strRLoss2AB = m_TestMap.Cell("Return", 2, "AB", 1)
        strRLoss2BA = m_TestMap.Cell("Return", 2, "BA", 1)
        ' get pass/fail formula
        strLimit1 = m_RepMap.notation("Formula Data!1st Limit Formula")
        strLimit2 = m_RepMap.notation("Formula Data!2nd Limit Formula")
        ' strPF is the fibre-1 pass/fail cell, which the margin formula compares with the pass
        ' text.
        strPF = m_TestMap.Cell("Fibre Pass Fail", -1, -1, 1)
        Try
            ' The pass and fail texts come from LegacyError and are embedded in the formulas as
            ' quoted literals; the format condition also matches on the fail text.
            strPass = m_tester.LegacyError(1002081, 1)
            strFail = m_tester.LegacyError(1002081, 2)
            strLoss1 = ""
            strLoss2 = ""
            strRLoss1A = ""
            strRLoss2A = ""
            strRLoss2A = ""
            strRLoss1B = ""
            ' All six loss cells are emptied first, so a direction or wavelength that has been
            ' switched off keeps no old formula.
            mysheet.Range(strLLoss2ALL).Formula = ""
            mysheet.Range(strLLoss2AB).Formula = ""
            mysheet.Range(strLLoss2BA).Formula = ""
            mysheet.Range(strLLoss1ALL).Formula = ""
            mysheet.Range(strLLoss1AB).Formula = ""
            mysheet.Range(strLLoss1BA).Formula = ""
            'get number of fibres
            iRowMax = GetFibreCount()
            ' get test directions
            iTestDirs = oSettings.TestDirections Mod 10
            ' get the return loss flag
            iActiveCol = oSettings.TestDirections \ 10

            ' Writes a label for the chosen direction into "Formula Data!Type Of Test"; a ones
            ' digit other than 0, 1 or 2 leaves the label unchanged.
            Select Case iTestDirs
                Case 0 ' both directions
                    m_RepMap.Range("Formula Data!Type Of Test").Value = m_tester.LegacyError(1002081, 5)
                Case 1 ' A-B direction
                    m_RepMap.Range("Formula Data!Type Of Test").Value = m_tester.LegacyError(1002081, 3)
                Case 2 ' B-A direction
                    m_RepMap.Range("Formula Data!Type Of Test").Value = m_tester.LegacyError(1002081, 4)
            End Select
            ' TestWavelengths 1 and 2 each get their own label; 0 and any other value take the
            ' both-wavelengths label.
            Select Case oSettings.TestWavelengths
                Case 1
                    m_RepMap.Range("Formula Data!Number Of Wavelengths").Value = m_tester.LegacyError(1002081, 6)
                Case 2
                    m_RepMap.Range("Formula Data!Number Of Wavelengths").Value = m_tester.LegacyError(1002081, 7)
                Case Else 'both wavelengths
                    m_RepMap.Range("Formula Data!Number Of Wavelengths").Value = m_tester.LegacyError(1002081, 8)
            End Select
            ' clear the cell colours
            SetCellColor(mysheet.Range(strRef1AB, strPow1AB), Excel.XlColorIndex.xlColorIndexNone, iRowMax)
            ' Clears the fill over the reference-to-power and return loss spans of both
            ' wavelengths, passing the fibre count, before only the columns in use are coloured
            ' again below.
            SetCellColor(mysheet.Range(strRef2AB, strPow2AB), Excel.XlColorIndex.xlColorIndexNone, iRowMax)
            SetCellColor(mysheet.Range(strRLoss1AB, strRLoss1BA), Excel.XlColorIndex.xlColorIndexNone, iRowMax)
            SetCellColor(mysheet.Range(strRLoss2AB, strRLoss2BA), Excel.XlColorIndex.xlColorIndexNone, iRowMax)
            ' Single A-B direction: loss is reference minus power in the AB columns. For example,
            ' reference -10 and power -13.5 give 3.5, and if either cell is blank the formula
            ' yields 0.
            If iTestDirs = 1 Then   ' A-B direction
                If oSettings.TestWavelengths = 1 Or oSettings.TestWavelengths = 0 Then
                    strLoss1 = strLLoss1AB
                    ' strTemp3 and strTemp4 collect the not-blank tests for wavelengths 1 and 2;
                    ' they are reused later as the condition that all inputs are present.
                    strTemp3 = strRef1AB & "<>""""," & strPow1AB & "<>"""""
                    mysheet.Range(strLLoss1AB).Formula = "=IF(AND(" & strTemp3 & ")," & strRef1AB & "-" & strPow1AB & ",0)"
                    SetCellColor(mysheet.Range(strRef1AB), CType(19, Excel.XlColorIndex), iRowMax)
                    SetCellColor(mysheet.Range(strPow1AB), CType(35, Excel.XlColorIndex), iRowMax)
                End If
                If oSettings.TestWavelengths = 2 Or oSettings.TestWavelengths = 0 Then
                    strLoss2 = strLLoss2AB
                    strTemp4 = strRef2AB & "<>""""," & strPow2AB & "<>"""""
                    mysheet.Range(strLLoss2AB).Formula = "=IF(AND(" & strTemp4 & ")," & strRef2AB & "-" & strPow2AB & ",0)"
                    SetCellColor(mysheet.Range(strRef2AB), CType(19, Excel.XlColorIndex), iRowMax)
                    SetCellColor(mysheet.Range(strPow2AB), CType(35, Excel.XlColorIndex), iRowMax)
                End If
            End If
            ' The B-A direction mirrors the A-B branch using the BA columns.
            If iTestDirs = 2 Then   '  B-A direction
                If oSettings.TestWavelengths = 1 Or oSettings.TestWavelengths = 0 Then
                    strLoss1 = strLLoss1BA
                    strTemp3 = strRef1BA & "<>""""," & strPow1BA & "<>"""""
                    mysheet.Range(strLLoss1BA).Formula = "=IF(AND(" & strTemp3 & ")," & strRef1BA & "-" & strPow1BA & ",0)"
                    SetCellColor(mysheet.Range(strRef1BA), CType(19, Excel.XlColorIndex), iRowMax)
                    SetCellColor(mysheet.Range(strPow1BA), CType(35, Excel.XlColorIndex), iRowMax)
                End If
                If oSettings.TestWavelengths = 2 Or oSettings.TestWavelengths = 0 Then
                    strLoss2 = strLLoss2BA
                    strTemp4 = strRef2BA & "<>""""," & strPow2BA & "<>"""""
                    mysheet.Range(strLLoss2BA).Formula = "=IF(AND(" & strTemp4 & ")," & strRef2BA & "-" & strPow2BA & ",0)"
                    SetCellColor(mysheet.Range(strRef2BA), CType(19, Excel.XlColorIndex), iRowMax)
                    SetCellColor(mysheet.Range(strPow2BA), CType(35, Excel.XlColorIndex), iRowMax)
                End If
            End If
            ' Both directions: each direction keeps its own loss formula, and the ALL cell
            ' averages them in linear power terms. With AB 3 and BA 1 the ALL cell holds
            ' -10*log10((10^-0.3 + 10^-0.1)/2) = -10*log10(0.648), about 1.89, rather than the
            ' arithmetic mean 2.
            If iTestDirs = 0 Then
                ' both A-B and B-A
                If oSettings.TestWavelengths = 1 Or oSettings.TestWavelengths = 0 Then
                    strLoss1 = strLLoss1ALL
                    strTemp1 = "AND(" & strRef1AB & "<>""""," & strPow1AB & "<>"""")"
                    strTemp2 = "AND(" & strRef1BA & "<>""""," & strPow1BA & "<>"""")"
                    strTemp3 = strRef1BA & "<>""""," & strPow1BA & "<>""""," & strRef1AB & "<>""""," & strPow1AB & "<>"""""
                    ' The ALL formula needs all four readings, while each per-direction formula
                    ' below needs only its own pair, so one direction can show a loss before the
                    ' average appears.
                    mysheet.Range(strLLoss1ALL).Formula = "=IF(AND(" & strTemp3 & "),-10*log10((Power(10, -0.1 *" & strLLoss1AB & ") + Power(10, -0.1 *" & strLLoss1BA & "))/2),0)"
                    mysheet.Range(strLLoss1AB).Formula = "=IF(" & strTemp1 & "," & strRef1AB & "-" & strPow1AB & ",0)"
                    mysheet.Range(strLLoss1BA).Formula = "=IF(" & strTemp2 & "," & strRef1BA & "-" & strPow1BA & ",0)"
                    ' Reference cells are coloured across the span from Ref AB to Ref BA with
                    ' index 19, and power cells across Power BA to Power AB with index 35.
                    SetCellColor(mysheet.Range(strRef1AB, strRef1BA), CType(19, Excel.XlColorIndex), iRowMax)
                    SetCellColor(mysheet.Range(strPow1BA, strPow1AB), CType(35, Excel.XlColorIndex), iRowMax)
                End If
                If oSettings.TestWavelengths = 2 Or oSettings.TestWavelengths = 0 Then
                    strLoss2 = strLLoss2ALL
                    strTemp1 = "AND(" & strRef2AB & "<>""""," & strPow2AB & "<>"""")"
                    strTemp2 = "AND(" & strRef2BA & "<>""""," & strPow2BA & "<>"""")"
                    strTemp4 = strRef2BA & "<>""""," & strPow2BA & "<>""""," & strRef2AB & "<>""""," & strPow2AB & "<>"""""
                    mysheet.Range(strLLoss2ALL).Formula = "=IF(AND(" & strTemp4 & "),-10*log10((Power(10, -0.1 *" & strLLoss2AB & ") + Power(10, -0.1 *" & strLLoss2BA & "))/2),0)"
                    mysheet.Range(strLLoss2AB).Formula = "=IF(" & strTemp1 & "," & strRef2AB & "-" & strPow2AB & ",0)"
                    mysheet.Range(strLLoss2BA).Formula = "=IF(" & strTemp2 & "," & strRef2BA & "-" & strPow2BA & ",0)"
                    SetCellColor(mysheet.Range(strRef2AB, strRef2BA), CType(19, Excel.XlColorIndex), iRowMax)
                    SetCellColor(mysheet.Range(strPow2BA, strPow2AB), CType(35, Excel.XlColorIndex), iRowMax)
                End If
            End If

            ' return loss section
            If oSettings.UseORLReading Then
                ' get return loss names
                strORL1 = m_RepMap.notation("Formula Data!1st ORL Formula")
                ' Return loss cells join the conditions only when UseORLReading is set.
                strORL2 = m_RepMap.notation("Formula Data!2nd ORL Formula")
                ' iActiveCol is the tens digit of TestDirections: 1 adds the AB return loss cells,
                ' 2 the BA cells and 3 both. For example, TestDirections 30 with both wavelengths
                ' adds all four.
                If iActiveCol = 1 Or iActiveCol = 3 Then
                    If oSettings.TestWavelengths = 1 Or oSettings.TestWavelengths = 0 Then
                        strRLoss1A = strRLoss1AB
                        ' A comma is added only when the list already has entries, so a setup with
                        ' only return loss cells starts the list cleanly.
                        If strTemp3 <> "" Then strTemp3 = strTemp3 & ","
                        strTemp3 = strTemp3 & strRLoss1AB & "<>"""""
                        SetCellColor(mysheet.Range(strRLoss1AB, strRLoss1AB), CType(35, Excel.XlColorIndex), iRowMax)
                    End If
                    If oSettings.TestWavelengths = 2 Or oSettings.TestWavelengths = 0 Then
                        strRLoss2A = strRLoss2AB
                        If strTemp4 <> "" Then strTemp4 = strTemp4 & ","
                        strTemp4 = strTemp4 & strRLoss2AB & "<>"""""
                        SetCellColor(mysheet.Range(strRLoss2AB, strRLoss2AB), CType(35, Excel.XlColorIndex), iRowMax)
                    End If
                End If
                If iActiveCol = 2 Or iActiveCol = 3 Then
                    If oSettings.TestWavelengths = 1 Or oSettings.TestWavelengths = 0 Then
                        strRLoss1B = strRLoss1BA
                        If strTemp3 <> "" Then strTemp3 = strTemp3 & ","
                        strTemp3 = strTemp3 & strRLoss1BA & "<>"""""
                        SetCellColor(mysheet.Range(strRLoss1BA, strRLoss1BA), CType(35, Excel.XlColorIndex), iRowMax)
                    End If
                    If oSettings.TestWavelengths = 2 Or oSettings.TestWavelengths = 0 Then
                        strRLoss2B = strRLoss2BA
                        If strTemp4 <> "" Then strTemp4 = strTemp4 & ","
                        strTemp4 = strTemp4 & strRLoss2BA & "<>"""""
                        SetCellColor(mysheet.Range(strRLoss2BA, strRLoss2BA), CType(35, Excel.XlColorIndex), iRowMax)
                    End If
                End If
            End If

            ' get into pass/fail formula section
            iFPHeading = 0 ' keep count of how many headings are there
            ' iFPHeading counts the enabled checks, and iCell records which of the six was enabled
            ' first; the first check is written without a leading comma and each later one with a
            ' comma.
            strPF2 = "IF(AND("

            ' work out the number of relevant headings
            If strLoss1 <> "" Then
                iFPHeading = iFPHeading + 1
                If iFPHeading = 1 Then iCell = 1
            End If
            If strLoss2 <> "" Then
                iFPHeading = iFPHeading + 1
                If iFPHeading = 1 Then iCell = 2
            End If
            If strRLoss1A <> "" Then
                iFPHeading = iFPHeading + 1
                If iFPHeading = 1 Then iCell = 3
            End If
            If strRLoss2A <> "" Then
                iFPHeading = iFPHeading + 1
                If iFPHeading = 1 Then iCell = 4
            End If
            If strRLoss1B <> "" Then
                iFPHeading = iFPHeading + 1
                If iFPHeading = 1 Then iCell = 5
            End If
            If strRLoss2B <> "" Then
                iFPHeading = iFPHeading + 1
                If iFPHeading = 1 Then iCell = 6
            End If
            ' No checks give an empty pass/fail expression, one check gives a plain IF, and two or
            ' more give IF(AND(...)).
            If iFPHeading = 0 Then
                strPF2 = ""
            ElseIf iFPHeading = 1 Then
                strPF2 = "IF("
            Else
                strPF2 = "IF(AND("
            End If
            ' build up the condition
            If strLoss1 <> "" Then strPF2 = strPF2 & strLoss1 & "<=" & strLimit1
            If strLoss2 <> "" Then
                ' An iCell below this check's position means an earlier check was already written,
                ' so a comma is needed. For example, with only strLoss2 and strRLoss1A set, iCell
                ' is 2: strLoss2 gets no comma and strRLoss1A gets one, because 2 < 3.
                If iCell < 2 Then strPF2 = strPF2 & ","
                strPF2 = strPF2 & strLoss2 & "<=" & strLimit2
            End If
            If strRLoss1A <> "" Then
                If iCell < 3 Then strPF2 = strPF2 & ","
                ' Return loss readings are compared with the ORL cells: the A and B readings of
                ' the first wavelength both use strORL1, and those of the second use strORL2.
                strPF2 = strPF2 & strRLoss1A & "<=" & strORL1
            End If
            If strRLoss2A <> "" Then
                If iCell < 4 Then strPF2 = strPF2 & ","
                strPF2 = strPF2 & strRLoss2A & "<=" & strORL2
            End If
            If strRLoss1B <> "" Then
                If iCell < 5 Then strPF2 = strPF2 & ","
                strPF2 = strPF2 & strRLoss1B & "<=" & strORL1
            End If
            If strRLoss2B <> "" Then
                If iCell < 6 Then strPF2 = strPF2 & ","
                strPF2 = strPF2 & strRLoss2B & "<=" & strORL2
            End If
            ' The single-check form closes only the IF, while the multi-check form closes the AND
            ' first; both return the pass text or the fail text.
            If iFPHeading = 1 Then
                strPF2 = strPF2 & ",""" & strPass & """,""" & strFail & """)"
            ElseIf iFPHeading > 1 Then
                strPF2 = strPF2 & "),""" & strPass & """,""" & strFail & """)"
            End If

            ' get the where formula
            If strTemp3 <> "" And strTemp4 <> "" Then
                ' The outer condition requires every enabled input cell to be non-blank, and until
                ' then the pass/fail cell shows an empty string; with no enabled inputs the
                ' condition is FALSE.
                strPF1 = "AND(" & strTemp3 & "," & strTemp4 & ")"
            ElseIf strTemp3 <> "" Or strTemp4 <> "" Then
                strPF1 = "AND(" & strTemp3 & strTemp4 & ")"
            Else
                strPF1 = "FALSE"
            End If

            ' write the pass fail formula
            With m_TestMap.Range("Fibre Pass Fail", -1, -1, 1)
                ' The resulting shape is =IF(inputs present, IF(AND(loss<=limit,...), pass, fail),
                ' "").
                .Formula = "=IF(" & strPF1 & "," & strPF2 & ","""")"
                ' get the first format condition
                If .FormatConditions.Count = 0 Then
                    ' A format condition is created only when the cell has none; condition 1 is
                    ' then modified on every run to match the current fail text, with interior
                    ' colour index 3 and font colour index 2.
                    .FormatConditions.Add(Excel.XlFormatConditionType.xlCellValue, Excel.XlFormatConditionOperator.xlEqual, strFail)
                End If
                With .FormatConditions(1)
                    .Modify(Excel.XlFormatConditionType.xlCellValue, Excel.XlFormatConditionOperator.xlEqual, strFail)
                    With .Interior
                        .colorindex = 3
                    End With
                    With .Font
                        .colorindex = 2
                    End With
                End With
            End With
            ' get the margin formula
            If strLoss1 <> "" And strLoss2 <> "" Then
                ' Margin is limit minus loss, and with both wavelengths the smaller margin is
                ' shown. For example, limits 5 and 4 with losses 3 and 3.5 give MIN(2, 0.5) = 0.5.
                strPF1 = "MIN(" & strLimit1 & "-" & strLoss1 & "," & strLimit2 & "-" & strLoss2 & ")"
            ElseIf strLoss1 <> "" And strLoss2 = "" Then
                strPF1 = "(" & strLimit1 & "-" & strLoss1 & ")"
            ElseIf strLoss1 = "" And strLoss2 <> "" Then
                strPF1 = "(" & strLimit2 & "-" & strLoss2 & ")"
            Else
                strPF1 = ""
            End If
            ' The margin appears only when the pass/fail cell equals the pass text; a failing or
            ' incomplete fibre shows an empty string.
            strPF2 = "=IF(" & strPF & "=""" & strPass & """," & strPF1 & ","""")"
            ' display it on the cell
            m_TestMap.Range("Fibre Pass Margin", -1, -1, 1).Formula = strPF2
            ' copy the formulas down the fibre rows
            If iRowMax > 1 Then
                ' This step is skipped for a single fibre, because row 1 already holds the
                ' formulas. Otherwise, for the three Loss column indexes of both wavelengths, the
                ' fibre-1 cell is copied over that column's full fibre array, and Excel's paste
                ' adjusts any relative references to each destination row.
                For iCol = 0 To 2
                    strRange = m_TestMap.VerticalCellArray("Loss", 1, iCol)
                    m_TestMap.Range("Loss", 1, iCol, 1).Select()
                    General.Application.Selection.Copy()
                    mysheet.Range(strRange).Select()
                    mysheet.Paste()
                    strRange = m_TestMap.VerticalCellArray("Loss", 2, iCol)
                    m_TestMap.Range("Loss", 2, iCol, 1).Select()
                    strValue = m_TestMap.Range("Loss", 2, iCol, 1).Value
                    General.Application.Selection.Copy()
                    mysheet.Range(strRange).Select()
                    mysheet.Paste()
                Next
                ' The pass/fail and margin formulas are spread the same way, and pasting also
                ' carries the cell's format condition to each row.
                strRange = m_TestMap.VerticalCellArray("Fibre Pass Fail", -1, -1)
                m_TestMap.Range("Fibre Pass Fail", -1, -1, 1).Select()
                General.Application.Selection.Copy()
                mysheet.Range(strRange).Select()
                mysheet.Paste()
                strRange = m_TestMap.VerticalCellArray("Fibre Pass Margin", -1, -1)
                m_TestMap.Range("Fibre Pass Margin", -1, -1, 1).Select()
                General.Application.Selection.Copy()
                mysheet.Range(strRange).Select()
                mysheet.Paste()
                ' CutCopyMode 0 clears Excel's copy marquee after the last paste.
                General.Application.CutCopyMode = 0
            End If

            ' The copy steps move the selection, so it is put back on the Job No cell.
            SetDefaultPosition()
        Catch ex As Exception
            Debug.Assert(False, ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Matches on the ones digit of TestDirections, so only 1 and 2 pick a single-direction column.
    ''' Every other value uses the AV columns.
    ''' </summary>
    Private Sub RecalcMinMaxLoss()
        Dim strRange1, strRange2 As String
        Dim strTitleLL1, strTitleLL2 As String
        ' set the range
        Select Case oSettings.TestDirections Mod 10
            Case 1 ' A-B direction
                strTitleLL1 = "1st AB Link Loss"
                strTitleLL2 = "2nd AB Link Loss"
            Case 2
                strTitleLL1 = "1st BA Link Loss"
                strTitleLL2 = "2nd BA Link Loss"
            Case Else
                strTitleLL1 = "1st AV Link Loss"
                strTitleLL2 = "2nd AV Link Loss"
        End Select
        ' VerticalCellArray gives the address of the named column over all fibre rows, so MIN and
        ' MAX cover every fibre.
        strRange1 = m_TestMap.VerticalCellArray(strTitleLL1, -1, -1)
        strRange2 = m_TestMap.VerticalCellArray(strTitleLL2, -1, -1)
        ' reset the values
        m_TestMap.RelRange("1st Link Loss Min").Formula = ""
        m_TestMap.RelRange("1st Link Loss Max").Formula = ""
        m_TestMap.RelRange("2nd Link Loss Min").Formula = ""
        m_TestMap.RelRange("2nd Link Loss Max").Formula = ""
        ' fill in the min and max calculations
        ' 1st Link Loss Min,1st Link Loss Max,2nd Link Loss Min,2nd Link Loss Max
        If oSettings.TestWavelengths = 1 Or oSettings.TestWavelengths = 0 Then
            ' Min and max are written only for wavelengths being tested; the others stay empty
            ' after the reset above.
            m_TestMap.RelRange("1st Link Loss Min").Formula = "=MIN(" & strRange1 & ")"
            m_TestMap.RelRange("1st Link Loss Max").Formula = "=MAX(" & strRange1 & ")"

        End If
        If oSettings.TestWavelengths = 2 Or oSettings.TestWavelengths = 0 Then
            m_TestMap.RelRange("2nd Link Loss Min").Formula = "=MIN(" & strRange2 & ")"
            m_TestMap.RelRange("2nd Link Loss Max").Formula = "=MAX(" & strRange2 & ")"
        End If

    End Sub
    ''' <summary>
    ''' Writes one limit definition (Pos 1 or 2) into the Formula Data sheet. LimitType 2 blanks the
    ''' component cells and stores SimpleLimit as the limit; any other type stores the components
    ''' and a formula that multiplies each one by its count cell. OL goes to the matching ORL cell
    ''' in both cases, and the result is False only when a step throws.
    ''' </summary>
    Private Function BuildLimitFormula(ByVal Pos As Integer, ByVal LimitType As Integer, _
        ByVal FA As Double, ByVal SL As Double, ByVal CL As Double, ByVal CR As Double, ByVal UA As Double, _
        ByVal SimpleLimit As Double, _
        ByVal OL As Double) As Boolean
        ' limittype: 1= automatic calculated
        ' :2 = simple limit
        Dim LF, strPos As String
        Dim objRepSheet As Interop.DATAMAPLib.SheetMap
        Try
            BuildLimitFormula = False
            ' get the formula data sheeet
            objRepSheet = m_RepMap.GetSubMap("Formula Data")
            ' check the formula type
            If Pos = 1 Then strPos = "1st " Else strPos = "2nd "
            If LimitType = 2 Then
                With objRepSheet
                    .Range(strPos & "Fibre Attenuation").Value = ""
                    .Range(strPos & "Splice Loss").Value = ""
                    .Range(strPos & "Connector Loss").Value = ""
                    .Range(strPos & "Coupler Loss").Value = ""
                    .Range(strPos & "Uncertainty").Value = ""
                    ' The simple limit is assigned through Formula as CStr text, so the cell holds
                    ' a constant number rather than a formula.
                    LF = CStr(SimpleLimit)
                End With
            Else
                ' set up the parameters
                With objRepSheet
                    .Range(strPos & "Fibre Attenuation").Value = FA
                    .Range(strPos & "Splice Loss").Value = SL
                    .Range(strPos & "Connector Loss").Value = CL
                    .Range(strPos & "Coupler Loss").Value = CR
                    .Range(strPos & "Uncertainty").Value = UA
                    ' Builds =FA*length+CL*connectors+SL*splices+CR*couplers+UA with cell
                    ' references for the length and counts. For example, FA 0.4 with a length of
                    ' 2, UA 0.3 and zero connector, splice and coupler counts evaluates to
                    ' 0.4*2+0.3 = 1.1.
                    LF = "=" & DStr(FA) & "*" & .notation("Fibre Cable Length") & "+"
                    LF = LF & DStr(CL) & "*" & .notation("Number Of Connectors") & "+"
                    LF = LF & DStr(SL) & "*" & .notation("Total Splices") & "+"
                    LF = LF & DStr(CR) & "*" & .notation("Number Of Couplers") & "+"
                    LF = LF & DStr(UA)
                End With
            End If
            ' add the formula to the limit cell
            objRepSheet.Range(strPos & "Limit Formula").Formula = LF
            ' The ORL limit is stored as a constant value, not a formula.
            objRepSheet.Range(strPos & "ORL Formula").Value = OL
            ' end
            BuildLimitFormula = True
        Catch ex As Exception
            Debug.Assert(False, ex.Message)
            BuildLimitFormula = False
        End Try
    End Function
    ''' <summary>
    ''' Regenerates both limit formulas from the component values already stored in the Formula Data
    ''' cells, skipping any position whose Formula Type cell is 2 so that a simple limit constant is
    ''' kept; the ORL cells are left untouched.
    ''' </summary>
    Private Sub RebuildLimitFormula()
        ' rebuild the limit formula based in the numbers
        Dim FA, SL, CL, CR, UA As Double
        Dim i, j As Integer
        Dim objRepSheet As Interop.DATAMAPLib.SheetMap
        Dim OL As Double
        Dim LF As String
        Dim strPos As String
        Try
            objRepSheet = m_RepMap.GetSubMap("Formula Data")
            For i = 1 To 2
                If i = 1 Then strPos = "1st " Else strPos = "2nd "
                ' get the formula type
                j = objRepSheet.Range(strPos & "Formula Type").Value
                If j <> 2 Then
                    FA = objRepSheet.Range(strPos & "Fibre Attenuation").Value
                    SL = objRepSheet.Range(strPos & "Splice Loss").Value
                    CL = objRepSheet.Range(strPos & "Connector Loss").Value
                    CR = objRepSheet.Range(strPos & "Coupler Loss").Value
                    UA = objRepSheet.Range(strPos & "Uncertainty").Value
                    ' set up the parameters
                    LF = "=" & DStr(FA) & "*" & objRepSheet.notation("Fibre Cable Length") & "+"
                    LF = LF & DStr(CL) & "*" & objRepSheet.notation("Number Of Connectors") & "+"
                    LF = LF & DStr(SL) & "*" & objRepSheet.notation("Total Splices") & "+"
                    LF = LF & DStr(CR) & "*" & objRepSheet.notation("Number Of Couplers") & "+"
                    LF = LF & DStr(UA)
                    ' add the formula to the limit cell
                    objRepSheet.Range(strPos & "Limit Formula").Formula = LF
                End If
            Next
        Catch ex As Exception
            Debug.Assert(False, ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Counts the data rows in the sheet by walking the Fibre Index column down from the first data
    ''' row until a value below 1 or a blank ends the run. For example, indexes 1, 2 and 3 followed
    ''' by a blank give 3.
    ''' </summary>
    Private Function TotalFibreRows(ByVal objMap As Interop.DATAMAPLib.SheetMap) As Integer

        Dim iRowNo As Integer
        Dim rng As Excel.Range
        Try
            iRowNo = objMap.GetSubMap("Test Data").Row("Test Data 1st Row")
        Catch ex As Exception
        End Try
        Dim iReturn As Integer = 0
        Do
            Try
                rng = objMap.GetSubMap("Test Data").ColRange("Fibre Index", iRowNo)
            Catch ex As Exception
            End Try
            ' The row is counted only when its index is at least 1, and the loop condition repeats
            ' the same test to stop.
            If rng.Value >= 1 Then iReturn = iReturn + 1
            iRowNo = iRowNo + 1
        Loop While rng.Value >= 1
        TotalFibreRows = iReturn
    End Function
    ''' <summary>
    ''' Deletes ColDelCount whole rows starting at StartRow and shifts the rows below them up.
    ''' </summary>
    Private Sub DeleteDataRows(ByVal StartRow As Integer, ByVal ColDelCount As Integer)
        ' StartRow is the start row of the first row to be deleted
        ' ColDelCount is the number of rows to be deleted

        If StartRow <= m_MeasRow Then Exit Sub
        ' A StartRow at or above m_MeasRow is refused, so the first data row, which is the
        ' template for inserts, survives this method; a zero or negative count does nothing.
        If ColDelCount <= 0 Then Exit Sub
        Try
            ' For example, StartRow 25 and ColDelCount 3 select rows "25:27".
            mysheet.Rows("" & StartRow & ":" & CStr(StartRow + ColDelCount - 1)).Select()
        Catch ex As Exception
        End Try
        Try
            General.Application.Selection.Delete(Shift:=Excel.XlDeleteShiftDirection.xlShiftUp)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Inserts ColInsCount rows below StartRow and pastes the first data row (m_MeasRow) over them
    ''' as a template. It then renumbers and clears by fibre index relative to m_MeasRow. For
    ''' example, m_MeasRow 20, StartRow 22 and 2 rows give indexes 4 and 5.
    ''' </summary>
    Private Sub InsertDataRows(ByVal StartRow As Integer, ByVal ColInsCount As Integer)

        Dim i As Integer
        Try
            ' Each insert is made at StartRow + 1, which pushes the rows inserted before it down,
            ' so ColInsCount blank rows end up directly below StartRow.
            For i = 1 To ColInsCount
                mysheet.Range("A" & CStr(StartRow + 1)).EntireRow.Insert()
            Next
            'Copy the contents of the param row.
            mysheet.Rows("" & CStr(m_MeasRow) & ":" & CStr(m_MeasRow)).Select()
            ' Copying the whole m_MeasRow row brings its formulas and formats into the new rows.
            General.Application.Selection.Copy()
            mysheet.Rows("" & CStr(StartRow + 1) & ":" & CStr(StartRow + ColInsCount)).Select()
            mysheet.Paste()
            General.Application.CutCopyMode = 0
            ' reset default position
            SetDefaultPosition()
            ' i starts at 2 because row StartRow + 1 holds fibre StartRow - m_MeasRow + 2, with
            ' m_MeasRow itself being fibre 1.
            For i = 2 To ColInsCount + 1
                ' fill the array
                m_TestMap.Range("Fibre Index", -1, -1, StartRow - m_MeasRow + i).Value = StartRow - m_MeasRow + i
                ' The readings pasted from the template row are blanked, so new fibres start empty
                ' while keeping the template's formulas.
                m_TestMap.Range("Ref", 1, "AB", StartRow - m_MeasRow + i).Value = ""
                m_TestMap.Range("Ref", 1, "BA", StartRow - m_MeasRow + i).Value = ""
                m_TestMap.Range("Ref", 2, "AB", StartRow - m_MeasRow + i).Value = ""
                m_TestMap.Range("Ref", 2, "BA", StartRow - m_MeasRow + i).Value = ""
                m_TestMap.Range("Power", 1, "AB", StartRow - m_MeasRow + i).Value = ""
                m_TestMap.Range("Power", 1, "BA", StartRow - m_MeasRow + i).Value = ""
                m_TestMap.Range("Power", 2, "AB", StartRow - m_MeasRow + i).Value = ""
                m_TestMap.Range("Power", 2, "BA", StartRow - m_MeasRow + i).Value = ""
                m_TestMap.Range("Return", 1, "AB", StartRow - m_MeasRow + i).Value = ""
                m_TestMap.Range("Return", 1, "BA", StartRow - m_MeasRow + i).Value = ""
                m_TestMap.Range("Return", 2, "AB", StartRow - m_MeasRow + i).Value = ""
                m_TestMap.Range("Return", 2, "BA", StartRow - m_MeasRow + i).Value = ""
            Next

        Catch ex As Exception
            Debug.Assert(False, ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Converts a 1-based column number to an A1 address: j counts the leading letter (0 means a
    ''' single letter) and i gives the last letter. For example, column 28 gives j 1 and i 2, so
    ''' "AB" plus the row, and column 26 gives "Z"; two letters reach column 702 ("ZZ").
    ''' </summary>
    Private Function MakeCell(ByVal ColNo As Integer, ByVal RowNo As Integer) As String
        ' turns a column number and row number in to a cell name
        Dim i, j As Integer
        j = (ColNo - 1) \ 26
        i = (ColNo - 1) Mod 26 + 1
        If j > 0 Then
            Return Chr(Asc("A") + j - 1) & Chr(Asc("A") + i - 1) & RowNo
        Else
            Return Chr(Asc("A") + i - 1) & RowNo
        End If
    End Function
    ''' <summary>
    ''' Returns True when this cell's address appears in the Cell attribute of any "Dialog Control"
    ''' element, and passes that element's Name out through strSection.
    ''' </summary>
    Private Function FindAssociatedDialog(ByVal RowNo As Integer, ByVal ColNo As Integer, ByRef strSection As String) As Boolean
        ' does the current cell have an associated dialog ?
        Dim i, iElemCount As Integer
        Dim DE As Interop.DATAMAPLib.DataElem
        Dim X As Interop.DATAMAPLib.DataElem
        Dim strCell1 As String
        Dim strCell2 As String
        Try
            FindAssociatedDialog = False
            strCell1 = MakeCell(ColNo, RowNo)
            X = m_RepMap.GetMapElem("Dialog Control")
            iElemCount = X.ElemCount
            For i = 0 To iElemCount - 1
                DE = X.Elem(i)
                strSection = DE.Attribute("Name")
                strCell2 = DE.Attribute("Cell")
                ' InStr finds the address anywhere in the attribute text and ignores case, so one
                ' attribute can list several cells; the first matching element wins.
                If InStr(1, strCell2, strCell1, CompareMethod.Text) > 0 Then
                    FindAssociatedDialog = True
                    Exit For
                End If
            Next
        Catch ex As Exception
            Debug.Assert(False, ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Decides whether a cell takes a manual power or reference reading. It limits the row to the
    ''' fibre rows, resets the chosen columns to -1 and picks them by the code 1000 + direction
    ''' digit * 100 + RefLoc * 10 + ConnectedMeter. For example, direction 1, RefLoc 1 and
    ''' ConnectedMeter 2 give 1112, which selects the AB reference columns and the AB power columns
    ''' held in L1BP and L2BP.
    ''' </summary>
    Private Function TestPowerReadTarget(ByVal RowNo As Integer, ByVal ColNo As Integer, ByRef intLambdaLoc As Integer) As Boolean
        Dim i, iFC As Integer
        Dim iTestConfig As Integer
        Try
            iFC = GetFibreCount()
            TestPowerReadTarget = False
            ' Rows above the first fibre or below the last (m_MeasRow + fibre count - 1) are never
            ' targets.
            If RowNo < m_MeasRow Then Exit Function
            ' get the location of the meters and dir
            If RowNo > m_MeasRow + iFC - 1 Then Exit Function
            ' Resetting first stops columns from an earlier configuration from matching; a code
            ' with no case, or an empty case such as 1111, leaves every column at -1, and the
            ' method returns False.
            oState.m_L1LocPCol = -1
            oState.m_L1RemPCol = -1
            oState.m_L1LocRCol = -1
            oState.m_L1RemRCol = -1
            oState.m_L2LocPCol = -1
            oState.m_L2RemPCol = -1
            oState.m_L2LocRCol = -1
            oState.m_L2RemRCol = -1

            i = oSettings.TestDirections Mod 10
            iTestConfig = 1000 + i * 100 + oSettings.RefLoc * 10 + oSettings.ConnectedMeter
            Select Case iTestConfig
                    ' line 1
                Case 1121
                    oState.m_L1LocRCol = oState.L1AR
                    oState.m_L2LocRCol = oState.L2AR
                Case 1122
                    oState.m_L1LocPCol = oState.L1BP
                    oState.m_L2LocPCol = oState.L2BP
                Case 1111
                Case 1112
                    oState.m_L1LocRCol = oState.L1AR
                    oState.m_L1LocPCol = oState.L1BP
                    oState.m_L2LocRCol = oState.L2AR
                    oState.m_L2LocPCol = oState.L2BP
                Case 1101
                Case 1102
                    oState.m_L1LocPCol = oState.L1BP
                    oState.m_L2LocPCol = oState.L2BP
                    ' line 2
                Case 1221
                    oState.m_L1LocPCol = oState.L1AP
                    oState.m_L2LocPCol = oState.L2AP
                Case 1222
                    oState.m_L1LocRCol = oState.L1BR
                    oState.m_L2LocRCol = oState.L2BR
                Case 1211
                    oState.m_L1LocRCol = oState.L1BR
                    oState.m_L1LocPCol = oState.L1AP
                    oState.m_L2LocRCol = oState.L2BR
                    oState.m_L2LocPCol = oState.L2AP
                Case 1212
                Case 1201
                    oState.m_L1LocPCol = oState.L1AP
                    oState.m_L2LocPCol = oState.L2AP
                Case 1202
                    ' line 3
                Case 1021
                    oState.m_L1LocRCol = oState.L1AR
                    oState.m_L1LocPCol = oState.L1AP
                    oState.m_L2LocRCol = oState.L2AR
                    oState.m_L2LocPCol = oState.L2AP
                Case 1022
                    oState.m_L1LocRCol = oState.L1BR
                    oState.m_L1LocPCol = oState.L1BP
                    oState.m_L2LocRCol = oState.L2BR
                    oState.m_L2LocPCol = oState.L2BP
                Case 1011
                    oState.m_L1LocRCol = oState.L1BR
                    oState.m_L1LocPCol = oState.L1AP
                    oState.m_L2LocRCol = oState.L2BR
                    oState.m_L2LocPCol = oState.L2AP
                ' 1012 is the only configuration that also fills the remote columns, although the
                ' match below compares only the local ones.
                Case 1012
                    oState.m_L1LocRCol = oState.L1AR
                    oState.m_L1RemRCol = oState.L1BR
                    oState.m_L1LocPCol = oState.L1BP
                    oState.m_L1RemPCol = oState.L1AP
                    oState.m_L2LocRCol = oState.L2AR
                    oState.m_L2RemRCol = oState.L2BR
                    oState.m_L2LocPCol = oState.L2BP
                    oState.m_L2RemPCol = oState.L2AP
                Case 1001
                    oState.m_L1LocPCol = oState.L1AP
                    oState.m_L2LocPCol = oState.L2AP
                Case 1002
                    oState.m_L1LocPCol = oState.L1BP
                    oState.m_L2LocPCol = oState.L2BP
            End Select
            ' which column is the cell in ?
            If (ColNo = oState.m_L1LocRCol Or ColNo = oState.m_L1LocPCol) And (oSettings.TestWavelengths = 1 Or oSettings.TestWavelengths = 0) Then
                ' A match in a wavelength slot counts only when that wavelength is being tested,
                ' and m_CurrentWavelength is set here for the reading routine.
                intLambdaLoc = 1
                m_CurrentWavelength = GetWavelength(1)
                TestPowerReadTarget = True
            End If
            ' This check runs after the first slot, so a column that matched both slots ends with
            ' slot 2.
            If (ColNo = oState.m_L2LocRCol Or ColNo = oState.m_L2LocPCol) And (oSettings.TestWavelengths = 2 Or oSettings.TestWavelengths = 0) Then
                intLambdaLoc = 2
                m_CurrentWavelength = GetWavelength(2)
                TestPowerReadTarget = True
            End If
        Catch ex As Exception
            Debug.Assert(False, ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' In two-way autotest mode, any fibre-row cell inside the spans L1AR to L1BP or L2AR to L2BP,
    ''' or inside the two return loss spans, triggers a reading. The spans are taken between the
    ''' stored column numbers, so they depend on the sheet's column order.
    ''' </summary>
    Private Function Test2WayReadTarget(ByVal RowNo As Integer, ByVal ColNo As Integer) As Boolean
        Dim iFC As Integer
        Try
            iFC = GetFibreCount()
            Test2WayReadTarget = False
            If RowNo < m_MeasRow Then Exit Function
            If RowNo > m_MeasRow + iFC - 1 Then Exit Function
            ' The result is set True before the column checks so that each Exit Function returns
            ' True; falling through to the end resets it to False.
            Test2WayReadTarget = True
            If ColNo >= oState.L1AR And ColNo <= oState.L1BP Then Exit Function
            If ColNo >= oState.L2AR And ColNo <= oState.L2BP Then Exit Function
            If ColNo >= oState.L1ARl And ColNo <= oState.L1BRl Then Exit Function
            If ColNo >= oState.L2ARl And ColNo <= oState.L2BRl Then Exit Function
            Test2WayReadTarget = False
        Catch ex As Exception
            Debug.Assert(False, ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' One-time setup run from the first Activate. It loads the logo, loads the map file and links
    ''' it to the sheet, finds the first data row and fibre count, points both data blocks at their
    ''' columns, builds the pass/fail and min/max formulas, fills the date, report number and
    ''' version, and applies the lock state. The workbook's Saved flag is restored at the end so
    ''' these writes do not mark the workbook as changed.
    ''' </summary>
    Private Sub InitialiseMe()
        Dim strVerNo, strProdName, strProdId, strInfo As String
        Dim b As Boolean
        ' Captured before any write so the Saved flag can be put back afterwards.
        Dim bWasSaved As Boolean = workbook.Saved
        Dim i As Integer
        Dim objRepSheet As Interop.DATAMAPLib.SheetMap
        Dim iFC As Integer
        Dim XR As LossTestingNmData
        Dim strLogoFile As String
        Dim picImage As stdole.IPictureDisp
        ' Import logo
        Try
            strLogoFile = ThisWorkbook.m_AppDirectory & "Custom\" & m_LogoFile

            Try
                ' The picture is loaded by running a macro named LoadImage through
                ' Application.Run; a missing or unreadable file only leaves the logo unchanged.
                picImage = CType(General.Application.Run("LoadImage", strLogoFile), stdole.IPictureDisp)
                imgLogo.Picture = CType(picImage, stdole.StdPicture)
            Catch ex As Exception
                'ignore any errors here
            End Try
            ' The Image1 shape's hyperlink is pointed at m_WebUrl as well as the Click handler,
            ' and any failure in the logo block is ignored.
            mysheet.Shapes.Item("Image1").Select()
            CObj(mysheet).Selection.ShapeRange.Item(1).Hyperlink.Address = m_WebUrl
        Catch ex As Exception

        End Try
        Try
            m_RepMap = New Interop.DATAMAPLib.SheetMap
            ' get the test mode and load the appropriate map file
            If Not m_RepMap.InitMap(ThisWorkbook.m_AppDirectory & "\Programs\stdxml31.map") Then
                ' A map file that fails to load is reported, but setup carries on with the same
                ' map object.
                GtextMessenger(2, 14, m_tester.LegacyError(1002133, 1) & m_ProgName & ".", "")  ' Unable to Initialise Map File
            End If
            m_RepMap.LinkSheet(mysheet)
            ' The project handler receives both the project info cells and the Dialog Control
            ' element.
            m_ProjectRange.Range = m_RepMap.Range("Sheet Control!Project Info Cells")
            m_ProjectRange.DialogRange = m_RepMap.GetMapElem("Dialog Control")


            ' m_MeasRow is read before the column ranges below, all of which start at this row.
            m_MeasRow = m_RepMap.Row("Test Data!Test Data 1st Row")
            iFC = GetFibreCount()

            m_TestMap = m_RepMap.GetTestMap
            ' The fibre count is passed to the test map here, and again through SetFibreCount
            ' whenever the count changes.
            m_TestMap.SetFibreCount(iFC, 0)

            objRepSheet = m_RepMap.GetSubMap("Test Data")


            ' Each quantity of the first data block gets its column from the Test Data map,
            ' starting at m_MeasRow and spanning iFC rows.
            XR = m_DataRange(1)
            With XR.ReferenceA
                .Range = .Column(objRepSheet.Col("1st A Ref"), m_MeasRow, iFC)
            End With
            With XR.ReferenceB
                .Range = .Column(objRepSheet.Col("1st B Ref"), m_MeasRow, iFC)
            End With
            With XR.PowerA
                .Range = .Column(objRepSheet.Col("1st A Power"), m_MeasRow, iFC)
            End With
            With XR.PowerB
                .Range = .Column(objRepSheet.Col("1st B Power"), m_MeasRow, iFC)
            End With
            With XR.LinkLossAtoB
                .Range = .Column(objRepSheet.Col("1st AB Link Loss"), m_MeasRow, iFC)
            End With
            With XR.LinkLossBtoA
                .Range = .Column(objRepSheet.Col("1st BA Link Loss"), m_MeasRow, iFC)
            End With
            With XR.LinkLossAverage
                .Range = .Column(objRepSheet.Col("1st AV Link Loss"), m_MeasRow, iFC)
            End With
            With XR.ReturnLossA
                .Range = .Column(objRepSheet.Col("1st A Return Loss"), m_MeasRow, iFC)
            End With
            With XR.ReturnLossB
                .Range = .Column(objRepSheet.Col("1st B Return Loss"), m_MeasRow, iFC)
            End With
            XR.Range = Nothing
            ' i is the column count of the first block's combined Range, and the second block is
            ' placed that many columns to the right.
            i = XR.Range.Columns.Count

            ' set the second set of values to the second column
            XR = m_DataRange(2)

            With CType(m_DataRange(1), LossTestingNmData)

                ' For example, if the first block spans 12 columns and its ReferenceA sits in
                ' column 5, the second block's ReferenceA sits in column 17.
                XR.ReferenceA.Range = .ReferenceA.Range.Offset(0, i)
                XR.ReferenceB.Range = .ReferenceB.Range.Offset(0, i)
                XR.PowerA.Range = .PowerA.Range.Offset(0, i)
                XR.PowerB.Range = .PowerB.Range.Offset(0, i)
                XR.LinkLossAtoB.Range = .LinkLossAtoB.Range.Offset(0, i)
                XR.LinkLossBtoA.Range = .LinkLossBtoA.Range.Offset(0, i)
                XR.LinkLossAverage.Range = .LinkLossAverage.Range.Offset(0, i)
                XR.ReturnLossA.Range = .ReturnLossA.Range.Offset(0, i)
                XR.ReturnLossB.Range = .ReturnLossB.Range.Offset(0, i)
            End With
            XR.Range = Nothing

            ' Initialise the ranges
            Debug.WriteLine("L1 " & m_DataRange(1).Range.Address)
            Debug.WriteLine("L2 " & m_DataRange(2).Range.Address)
            ThisWorkbook.GetWavelengthSettings(GetWavelength(1), GetWavelength(2))
            ' Set the formulas
            BuildPassFailFormulas()
            ' The formulas are built only after m_TestMap, the fibre count and the data blocks are
            ' in place, because both routines address cells through them.
            RecalcMinMaxLoss()

            ' The date is filled only when blank, so a reopened report keeps its date, while the
            ' report number is overwritten with GetNextReportNo every time.
            FillIfBlank(m_RepMap.Range("Project Data!Date"), Format(Now, "d"))
            m_RepMap.Range("Project Data!Report No").Value = GetNextReportNo()

            ' Version Control is updated only when GetProductID succeeds.
            If m_tester.GetProductID(strVerNo, strProdName, strProdId, strInfo, b) Then ' Fetch version info.
                m_RepMap.Range("Version Control").Value = strVerNo
            End If

            UnlockDataArea()
            SetDefaultPosition()
            workbook.Saved = bWasSaved
            ' m_LT_Data_Changed is reset to False here and again in the Catch, so it ends False on
            ' both paths.
            m_LT_Data_Changed = False
        Catch ex As Exception
            workbook.Saved = bWasSaved
            m_LT_Data_Changed = False
            Debug.Assert(False, ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Returns whether a reading may be written over a cell. Once bPrevious is True, True is
    ''' returned without asking. A Double in the cell triggers a Yes/No prompt; an empty cell, whose
    ''' Value is Nothing, makes GetType throw NullReferenceException and counts as permission; any
    ''' other content returns False without a prompt.
    ''' </summary>
    Private Function AskOverwrite(ByVal bPrevious As Boolean, ByVal varValue As Object) As Boolean

        Dim i As Integer
        ' if the cell contains data then ask the current user if they want to overwrite
        ' only ask once per sheet (method level would be better)
        AskOverwrite = False
        If bPrevious Then
            AskOverwrite = True
            Exit Function
        End If

        Try    ' if the value is numeric then ask if the user wants to overwrite
            If varValue.GetType.Name = "Double" Then
                Try
                    ' If MsgBox throws, i stays 0 and the answer counts as No.
                    i = MsgBox(m_tester.LegacyError(1002153, 1), MsgBoxStyle.YesNo, m_tester.LegacyError(1002153, 2))
                Catch ex As ArgumentException
                Catch ex As InvalidOperationException
                    ' ignore
                End Try
                If i = MsgBoxResult.Yes Then AskOverwrite = True
            End If
        Catch ex As NullReferenceException
            AskOverwrite = True
        End Try
    End Function
    ''' <summary>
    ''' Takes one manual reading from the meter into the current fibre row, using the columns and
    ''' wavelength that TestPowerReadTarget stored. The user is asked once about overwriting,
    ''' readings below -70 are stored as -70, the meter serial is filled into a blank terminal
    ''' chosen by ConnectedMeter, and a power above the reference raises a warning. Nothing is read
    ''' in autotest mode.
    ''' </summary>
    Private Sub DoMeterReading(ByVal RowNo As Integer, ByVal LambdaLoc As Integer)
        ' connected to the meter, if there is a column for the reading, fill it in
        Dim bAskedOverwrite, bAsked As Boolean
        Dim L1, L2 As Double
        Dim strPower As String
        Dim strRef As String
        Dim vRef, vPower As Double
        Dim meter As KiDrv2Lib.KIMeter
        Try
            SetWaitCursor()
            bAskedOverwrite = False
            bAsked = False
            L1 = GetWavelength(1)
            L2 = GetWavelength(2)
            meter = m_tester.Meter
            If Not meter.AutoTestMode Then
                ' get the meter A
                If LambdaLoc = 1 Then
                    ' A column left at -1 by TestPowerReadTarget produces no address, so that
                    ' reading is skipped.
                    If oState.m_L1LocPCol > 0 Then strPower = MakeCell(oState.m_L1LocPCol, RowNo)
                    If oState.m_L1LocRCol > 0 Then
                        strRef = MakeCell(oState.m_L1LocRCol, RowNo)
                    End If
                ElseIf LambdaLoc = 2 Then
                    If oState.m_L2LocPCol > 0 Then strPower = MakeCell(oState.m_L2LocPCol, RowNo)
                    If oState.m_L2LocRCol > 0 Then strRef = MakeCell(oState.m_L2LocRCol, RowNo)
                End If
                ' With KeepSourceOn the source is switched to this wavelength slot, and the
                ' assertion checks that it reports the same wavelength as m_CurrentWavelength.
                If oSettings.KeepSourceOn Then
                    Dim dblSource As Double = m_tester.TurnSourceOn(LambdaLoc)
                    Debug.Assert(dblSource = m_CurrentWavelength)
                End If
                vPower = meter.Power
                ' The meter wavelength is set to the selected slot before the readings below are
                ' taken.
                meter.Wavelength = m_CurrentWavelength
                If oSettings.UseLossReading And strPower <> "" Then
                    vPower = meter.Power
                    ' bAsked limits the overwrite question to one per reading, and its answer
                    ' applies to both the power cell and the reference cell.
                    If Not bAsked Then
                        bAskedOverwrite = AskOverwrite(bAskedOverwrite, mysheet.Range(strPower).Value)
                        bAsked = True
                    End If
                    ' For example, a power of -82 is stored as -70, while -45 is stored unchanged.
                    If bAskedOverwrite Then mysheet.Range(strPower).Value = IIf(vPower < -70, -70, vPower)
                End If

                If strRef <> "" Then
                    vRef = meter.Reference
                    If Not bAsked Then
                        bAskedOverwrite = AskOverwrite(bAskedOverwrite, mysheet.Range(strRef).Value)
                        bAsked = True
                    End If
                    If bAskedOverwrite Then mysheet.Range(strRef).Value = IIf(vRef < -70, -70, vRef)
                End If
                ' ConnectedMeter 1 puts the local meter serial on the A terminal and any other
                ' value puts it on the B terminal; FillIfBlank keeps a serial that is already
                ' there.
                If oSettings.ConnectedMeter = 1 Then
                    FillIfBlank(m_RepMap.Range("A Terminal!Meter S/N"), meter.LocalSerialNo(0))
                Else
                    FillIfBlank(m_RepMap.Range("B Terminal!Meter S/N"), meter.LocalSerialNo(0))
                End If
                ' Loss is reference minus power, so a power above the reference would give a
                ' negative loss; this is checked only when both cells were addressed.
                If strRef <> "" And strPower <> "" And vPower > vRef Then
                    GtextMessenger(2, 17, m_tester.LegacyError(1002171, 1), "")
                End If
            Else
                ' automode
            End If


        Catch ex As Exception
            Debug.Assert(False, ex.Message)
        Finally
            RestoreCursor()
            meter = Nothing

        End Try
    End Sub
    ''' <summary>
    ''' Takes a two-way autotest result for one fibre row and writes local and remote power,
    ''' reference and return loss readings for the tested wavelengths. A meter on hold is released
    ''' first, optionally after the hold form, and the hold is set again once a result arrives.
    ''' </summary>
    Private Sub Do2WayAutotestReading(ByVal RowNo As Integer)
        Dim bAskedOverwrite, bAsked As Boolean
        Dim L1, L2 As Double
        Dim strPow, strPow2 As String
        Dim strRef, strRef2 As String
        Dim strRL, strRL2 As String
        Dim meter As KiDrv2Lib.KIMeter
        Dim i As Integer
        Dim TwoWayData As AutotestDataClass
        Dim frm As WelsaNix2000.frmOnHold
        Try
            bAskedOverwrite = False
            bAsked = False
            L1 = GetWavelength(1)
            L2 = GetWavelength(2)
            meter = m_tester.Meter
            If meter.Hold Then
                frm = New WelsaNix2000.frmOnHold
                ' With EnableRemoteHold the user sees frmOnHold and can cancel the reading;
                ' otherwise the hold is simply cleared.
                If oSettings.EnableRemoteHold Then
                    frm.Show()
                    If frm.Canceled Then
                        frm.Dispose()
                        frm = Nothing
                        Exit Sub
                    Else
                        If frm.EnableRemoteHold Then
                            ' The form can switch off EnableRemoteHold for later readings.
                            oSettings.EnableRemoteHold = False
                        End If
                        meter.Hold = False
                    End If
                Else
                    meter.Hold = False
                End If
                frm.Dispose()
            End If
            SetWaitCursor()
            ' AutotestReceive is asked for one wavelength, with 0 passed for the other, or for
            ' both when TestWavelengths is 0 or any other value.
            If oSettings.TestWavelengths = 1 Then
                TwoWayData = m_tester.AutotestReceive(1, L1, 0)
            ElseIf oSettings.TestWavelengths = 2 Then
                TwoWayData = m_tester.AutotestReceive(1, 0, L2)
            Else
                TwoWayData = m_tester.AutotestReceive(2, L1, L2)
            End If


            ' With no result, no cells, serials or hold state are changed.
            If TwoWayData Is Nothing Then
            Else
                For i = 1 To 2
                    ' And binds tighter than Or, so slot 1 is skipped only when TestWavelengths is
                    ' 2, and slot 2 only when it is 1.
                    If i = 1 And oSettings.TestWavelengths <> 2 Or i = 2 And oSettings.TestWavelengths <> 1 Then
                        If i = 1 Then
                            ' All six addresses are built from the fibre-1 column numbers in
                            ' oState, with RowNo as the row.
                            strPow = MakeCell(oState.L1AP, RowNo)
                            strPow2 = MakeCell(oState.L1BP, RowNo)
                            strRef = MakeCell(oState.L1AR, RowNo)
                            strRef2 = MakeCell(oState.L1BR, RowNo)
                            strRL = MakeCell(oState.L1ARl, RowNo)
                            strRL2 = MakeCell(oState.L1BRl, RowNo)
                        Else
                            strPow = MakeCell(oState.L2AP, RowNo)
                            strPow2 = MakeCell(oState.L2BP, RowNo)
                            strRef = MakeCell(oState.L2AR, RowNo)
                            strRef2 = MakeCell(oState.L2BR, RowNo)
                            strRL = MakeCell(oState.L2ARl, RowNo)
                            strRL2 = MakeCell(oState.L2BRl, RowNo)
                        End If
                        If strPow <> "" Then
                            If Not bAsked Then
                                bAskedOverwrite = AskOverwrite(bAskedOverwrite, mysheet.Range(strPow).Value)
                                bAsked = True
                            End If
                            If bAskedOverwrite Then
                                If oSettings.ConnectedMeter = 1 Then
                                    mysheet.Range(strPow).Value = TwoWayData.Wavelength(i).PowerReading
                                    mysheet.Range(strPow2).Value = TwoWayData.Wavelength(i).RemotePowerReading
                                Else
                                    mysheet.Range(strPow).Value = TwoWayData.Wavelength(i).RemotePowerReading
                                    mysheet.Range(strPow2).Value = TwoWayData.Wavelength(i).PowerReading
                                End If
                            End If
                        End If
                        If strRef <> "" Then
                            If Not bAsked Then
                                bAskedOverwrite = AskOverwrite(bAskedOverwrite, mysheet.Range(strRef).Value)
                                bAsked = True
                            End If
                            If bAskedOverwrite Then
                                If oSettings.ConnectedMeter = 1 Then
                                    mysheet.Range(strRef).Value = TwoWayData.Wavelength(i).LocalRef
                                    mysheet.Range(strRef2).Value = TwoWayData.Wavelength(i).RemoteRef
                                Else
                                    mysheet.Range(strRef).Value = TwoWayData.Wavelength(i).RemoteRef
                                    mysheet.Range(strRef2).Value = TwoWayData.Wavelength(i).LocalRef
                                End If
                            End If
                        End If
                        ' Return loss is written without the overwrite question and regardless of
                        ' UseORLReading.
                        If oSettings.ConnectedMeter = 1 Then
                            mysheet.Range(strRL).Value = TwoWayData.Wavelength(i).ReturnLoss
                            mysheet.Range(strRL2).Value = TwoWayData.Wavelength(i).RemoteReturnLoss
                        Else
                            mysheet.Range(strRL).Value = TwoWayData.Wavelength(i).RemoteReturnLoss
                            mysheet.Range(strRL2).Value = TwoWayData.Wavelength(i).ReturnLoss
                        End If
                    End If
                Next

            End If
            ' Terminal serials are overwritten rather than filled when blank: the local meter
            ' serial and the RemoteSerial from the result are assigned by ConnectedMeter in the
            ' same way as the readings.
            If TwoWayData Is Nothing Then
            ElseIf oSettings.ConnectedMeter = 1 Then
                m_RepMap.Range("A Terminal!Meter S/N").value = meter.LocalSerialNo(0)

                m_RepMap.Range("B Terminal!Meter S/N").value = CStr(TwoWayData.RemoteSerial)
            Else
                m_RepMap.Range("A terminal!Meter S/N").value = CStr(TwoWayData.RemoteSerial)

                m_RepMap.Range("B Terminal!Meter S/N").value = meter.LocalSerialNo(0)
            End If
            If Not TwoWayData Is Nothing Then
                meter.Hold = True
            End If
        Catch ex As Exception
            Debug.Assert(False, ex.Message)
        Finally
            RestoreCursor()
            meter = Nothing
            frm = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Shows or hides the limit formula rows, the cable detail rows and the project/terminal rows;
    ''' each section is shown when its force flag or its oSettings flag is set.
    ''' </summary>
    Private Sub ShowFormulaSection(ByVal bForceShow As Boolean, ByVal bForceCableDetails As Boolean, ByVal bForceProjectEx As Boolean)
        Dim rngForm As Excel.Range
        Dim rngCable As Excel.Range
        Dim rngProject As Excel.Range
        Dim rngTerminal As Excel.Range
        Try
            ' Beautify the Loss testing report

            ' rows and Columns
            SetDefaultPosition()
            rngForm = m_RepMap.Range("Sheet Control!Limit Formula Rows")
            rngCable = m_RepMap.Range("Sheet Control!Cable Detail Rows")
            rngProject = m_RepMap.Range("Sheet Control!Project Info Rows")
            rngTerminal = m_RepMap.Range("Sheet Control!Terminal Info Rows")
            ' The first Protect call passes False for every option and the last passes True for
            ' Contents, Scenarios and UserInterfaceOnly, bracketing the row changes.
            mysheet.Protect(, False, False, False, False)
            ' now display it in report mode depending on user interface
            If bForceShow = True Or oSettings.ShowFormulaSec Then
                rngForm.EntireRow.Hidden = False
            Else
                rngForm.EntireRow.Hidden = True
            End If
            If bForceCableDetails Or oSettings.ShowCableDetails Then
                rngCable.EntireRow.Hidden = False
            Else
                rngCable.EntireRow.Hidden = True
            End If
            ' turn off the non displayed sections
            If bForceProjectEx Or oSettings.ShowProjectEx Then
                rngProject.EntireRow.Hidden = False
                rngTerminal.EntireRow.Hidden = False
            Else
                rngProject.EntireRow.Hidden = True
                rngTerminal.EntireRow.Hidden = True
            End If
            mysheet.Protect(, , True, True, True)
        Catch ex As Exception
            Debug.Assert(False, ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Copies memory location m into fibre k. Records of Type 0, 1 or 3 are skipped. Other records
    ''' write the meter serial to a terminal chosen by D, then each stored wavelength within 5 of a
    ''' known wavelength is written to that slot's cells: Type 6 fills both directions from local
    ''' and remote data, and other types fill reference and power for direction D. Returns False
    ''' with a message when too few wavelengths matched.
    ''' </summary>
    Private Function MemFillCells(ByVal k As Integer, _
                        ByVal m As Integer, _
                        ByVal D As Integer, _
                        ByVal L1 As Double, _
                        ByVal L2 As Double) As Boolean
        Dim i, j, l, LambdaNo As Integer
        Dim iNumPow As Integer
        Dim L1Known, L2Known As Double
        Dim meter As KiDrv2Lib.KIMeter
        Dim MemD As KiDrv2Lib.KIMemData
        Dim iType As Integer
        Dim bMethodsApply As Boolean
        Try
            MemFillCells = False
            meter = m_tester.Meter

            L1Known = GetWavelength(1)
            L2Known = GetWavelength(2)
            iNumPow = 0

            ' iNumPow counts the requested wavelengths (L1 and L2 above 0) and caps how many
            ' matches the final check requires.
            If L1 > 0 Then iNumPow = iNumPow + 1
            If L2 > 0 Then iNumPow = iNumPow + 1

            ' Reference values from memory are written only when RefLoc is non-zero and
            ' UseReference is set.
            bMethodsApply = oSettings.RefLoc <> 0 And oSettings.UseReference
            i = 0
            l = 0
            iType = 0

            'Find that memory location is the one required.

            MemD = meter.MemLoc(m)
            iType = MemD.Type
            ' Types 0, 1 and 3 fill nothing and leave i and l at 0, so the final check passes and
            ' True is returned.
            If iType = 0 Or iType = 1 Or iType = 3 Then
            Else
                ' D 1 writes the local meter serial to the B terminal and any other D writes it to
                ' the A terminal; SetDownloadSetup passes D as 1 or 0.
                If D = 1 Then
                    m_RepMap.Range("B Terminal!Meter S/N").Value = meter.LocalSerialNo(0)
                Else
                    m_RepMap.Range("A Terminal!Meter S/N").Value = meter.LocalSerialNo(0)
                End If

                i = i + MemD.Count
                For j = 0 To i - 1
                    LambdaNo = 0
                    ' Each stored wavelength is matched to a known wavelength within 5. For
                    ' example, with known wavelengths 100 and 200, a stored 103 maps to slot 1 and
                    ' 196 to slot 2; the second test runs last, so a value within 5 of both ends
                    ' in slot 2.
                    If Math.Abs(MemD.Wavelength(j) - L1Known) < 5 Then
                        LambdaNo = 1
                    End If
                    If Math.Abs(MemD.Wavelength(j) - L2Known) < 5 Then
                        LambdaNo = 2
                    End If
                    If LambdaNo > 0 Then
                        ' l counts matched entries for the final check.
                        l = l + 1
                        ' Type 6 also overwrites the opposite terminal's serial with RemoteSN.
                        ' With ConnectedMeter 1, local power goes to BA and local reference to AB,
                        ' with the remote values in the other direction; other values reverse
                        ' this.
                        If iType = 6 Then
                            If oSettings.ConnectedMeter = 1 Then
                                m_RepMap.Range("B Terminal!Meter S/N").Value = MemD.RemoteSN

                                mysheet.Range(m_TestMap.Cell("Power", LambdaNo, "BA", k)).Value = MemD.MeterReading(j)

                                mysheet.Range(m_TestMap.Cell("Power", LambdaNo, "AB", k)).Value = MemD.RemoteMeterReading(j)

                                mysheet.Range(m_TestMap.Cell("Ref", LambdaNo, "AB", k)).Value = MemD.MeterRef(j)

                                mysheet.Range(m_TestMap.Cell("Ref", LambdaNo, "BA", k)).Value = MemD.RemoteMeterRef(j)
                                If oSettings.UseORLReading Then
                                    mysheet.Range(m_TestMap.Cell("Return", LambdaNo, "BA", k)).Value = MemD.RemoteReturnLoss(j)
                                    mysheet.Range(m_TestMap.Cell("Return", LambdaNo, "AB", k)).Value = MemD.ReturnLoss(j)
                                End If
                            Else

                                m_RepMap.Range("A Terminal!Meter S/N").Value = MemD.RemoteSN

                                mysheet.Range(m_TestMap.Cell("Power", LambdaNo, "AB", k)).Value = MemD.MeterReading(j)

                                mysheet.Range(m_TestMap.Cell("Power", LambdaNo, "BA", k)).Value = MemD.RemoteMeterReading(j)

                                mysheet.Range(m_TestMap.Cell("Ref", LambdaNo, "BA", k)).Value = MemD.MeterRef(j)

                                mysheet.Range(m_TestMap.Cell("Ref", LambdaNo, "AB", k)).Value = MemD.RemoteMeterRef(j)
                                If oSettings.UseORLReading Then
                                    mysheet.Range(m_TestMap.Cell("Return", LambdaNo, "AB", k)).Value = MemD.RemoteReturnLoss(j)
                                    mysheet.Range(m_TestMap.Cell("Return", LambdaNo, "BA", k)).Value = MemD.ReturnLoss(j)
                                End If
                            End If

                        Else
                            ' only fill in the referece reading if  local = 1 and D = 1 or LOCAL = 2 and D = 2
                            'D = direction
                            If bMethodsApply Then
                                ' enters the meter reference or  methods range
                                If (D = 1 And oSettings.RefLoc = 1) Or (D <> 1 And oSettings.RefLoc <> 1) Then

                                    ' The reference goes to AB when D and RefLoc both equal 1, or
                                    ' both differ from 1; otherwise it goes to BA.
                                    mysheet.Range(m_TestMap.Cell("Ref", LambdaNo, "AB", k)).Value = MemD.MeterRef(j)

                                Else
                                    mysheet.Range(m_TestMap.Cell("Ref", LambdaNo, "BA", k)).Value = MemD.MeterRef(j)

                                End If
                            End If
                            ' Power goes to AB for D 1 and to BA otherwise, and only when
                            ' UseLossReading is set.
                            If oSettings.UseLossReading Then
                                If D = 1 Then

                                    mysheet.Range(m_TestMap.Cell("Power", LambdaNo, "AB", k)).Value = MemD.MeterReading(j)

                                Else

                                    mysheet.Range(m_TestMap.Cell("Power", LambdaNo, "BA", k)).Value = MemD.MeterReading(j)

                                End If
                            End If
                        End If
                    End If
                Next
            End If
            ' Check to ensure that the number of valid values have been read
            If l < IIf(i < iNumPow, i, iNumPow) Then
                ' The check compares the match count l with the smaller of the record count i and
                ' iNumPow. For example, 2 stored values and 2 requested wavelengths with one match
                ' give 1 < 2, so fibre k is reported and False is returned.
                GtextMessenger(2, 21, m_tester.LegacyError(1002211, 1) & k, "")  ' Invalid memory reading
                Exit Function
            End If
            ' Notify the calling procedure that collect has been is successful
            MemFillCells = True
        Catch ex As Exception
            Debug.Assert(False, ex.Message)
        Finally
            meter = Nothing
            MemD = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Only grows the fibre count: the count is raised to N when N exceeds it and is never lowered.
    ''' </summary>
    Private Sub MemSetNumFibres(ByVal N As Integer)

        ' Set the number of dtat entries
        Dim i As Integer
        ' Val of the returned Long, so this is a plain numeric comparison.
        i = Val(GetFibreCount())
        If N > i Then

            SetFibreCount(N)
        End If
    End Sub
    ''' <summary>
    ''' Temporarily shows the requested sections, sets the print area from the Sheet Control Top
    ''' Left cell to the test map's Bottom Right cell, and opens the built-in print dialog through
    ''' m_tbMan. Afterwards the print area is cleared and the sections return to their oSettings
    ''' state.
    ''' </summary>
    Public Sub PrintAsReport(ByVal bPrintFormulaSec As Boolean, ByVal bPrintCableDetails As Boolean, ByVal bPrintProjectEx As Boolean)
        Dim strStart, strEnd As String
        Try
            ' print as a report
            ShowFormulaSection(bPrintFormulaSec, bPrintCableDetails, bPrintProjectEx)
            strStart = m_RepMap.notation("Sheet Control!Top Left")
            strEnd = m_TestMap.RelCell("Bottom Right")
            mysheet.PageSetup.PrintArea = strStart & ":" & strEnd

            m_tbMan.ExecuteBulitInCommand("File", "Print...")

            mysheet.PageSetup.PrintArea = ""
            ShowFormulaSection(False, False, False)

        Catch ex As Exception
            Debug.Assert(False, ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Collects label data for fibre i: test date, pass/fail text, fibre index and, for each tested
    ''' wavelength, its value and a loss taken from the Return or Loss cells. strLossType "Return
    ''' Loss" selects return loss and any other text selects link loss; untested wavelengths get
    ''' Lambda 0.
    ''' </summary>
    Public Function GetLabelData(ByVal i As Integer, ByVal strLossType As String) As LossTestingPrintData
        Dim data As LossTestingPrintData
        Dim bORL As Boolean 'True for return loss, False for link loss
        Try
            data = New LossTestingPrintData
            bORL = IIf(strLossType = "Return Loss", True, False)
            With data
                .strTestDate = Format(Today, "G")
                .strPassFail = m_TestMap.Range("Fibre Pass fail", -1, -1, i).Value
                If oSettings.TestWavelengths = 0 Or oSettings.TestWavelengths = 1 Then
                    .Lambda1 = GetWavelength(1)
                    If bORL Then
                        ' IsDirection is tried with 3 before 4 for return loss, or with 1 before 2
                        ' for link loss; the first that returns True chooses AB or BA, and if
                        ' neither does, Loss1 keeps its initial value.
                        If IsDirection(3, oSettings.TestDirections) Then
                            .Loss1 = m_TestMap.Range("Return", 1, "AB", i).Value
                        ElseIf IsDirection(4, oSettings.TestDirections) Then
                            .Loss1 = m_TestMap.Range("Return", 1, "BA", i).Value
                        End If
                    Else
                        If IsDirection(1, oSettings.TestDirections) Then
                            .Loss1 = m_TestMap.Range("Loss", 1, "AB", i).Value
                        ElseIf IsDirection(2, oSettings.TestDirections) Then
                            .Loss1 = m_TestMap.Range("Loss", 1, "BA", i).Value
                        End If
                    End If
                Else
                    .Lambda1 = 0
                End If
                If oSettings.TestWavelengths = 0 Or oSettings.TestWavelengths = 2 Then
                    .Lambda2 = GetWavelength(2)
                    If bORL Then
                        If IsDirection(3, oSettings.TestDirections) Then
                            .Loss2 = m_TestMap.Range("Return", 2, "AB", i).Value
                        ElseIf IsDirection(4, oSettings.TestDirections) Then
                            .Loss2 = m_TestMap.Range("Return", 2, "BA", i).Value
                        End If
                    Else
                        If IsDirection(1, oSettings.TestDirections) Then
                            .Loss2 = m_TestMap.Range("Loss", 2, "AB", i).Value
                        ElseIf IsDirection(2, oSettings.TestDirections) Then
                            .Loss2 = m_TestMap.Range("Loss", 2, "BA", i).Value
                        End If
                    End If
                Else
                    .Lambda2 = 0
                End If
                .FI = m_TestMap.Range("Fibre Index", -1, -1, i).Value

            End With
            ' Assigned only on success, so an exception returns the function's default instead of
            ' partial data.
            GetLabelData = data
        Catch ex As Exception
            Debug.Assert(False, ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Adds the setup button, three menus with their items and a final button to the toolbar named
    ''' TOOLBAR_NAME, each inside its own Try so one failed add does not stop the rest. IDs and
    ''' labels come from LegacyError key 1002243; mysheet_Deactivate deletes the controls by the
    ''' same entries, and Dispatch(String) compares control names against several of them.
    ''' </summary>
    Private Sub CreateSollemexBar()
        Dim strButtonID, strButtonLabel As String
        Dim menu As CommandBarPopup
        Dim cmdbar1 As CommandBar
        Try
            'Create the transfer toolbar
            cmdbar1 = CType(General.Application.CommandBars(TOOLBAR_NAME), CommandBar)
            ' Without the toolbar, nothing is added.
            If cmdbar1 Is Nothing Then
                Exit Sub
            End If
            ' Add a normal button for setup
            Try
                strButtonID = m_tester.LegacyError(1002243, 1)
                strButtonLabel = m_tester.LegacyError(1002243, 2)
                m_tbMan.AddButtonToBar(cmdbar1, strButtonID, 12, strButtonLabel, 64)
            Catch ex As Exception

            End Try
            ' Add a menu
            Try
                strButtonID = m_tester.LegacyError(1002243, 3)
                strButtonLabel = m_tester.LegacyError(1002243, 4)
                ' When a menu cannot be added, its Catch also skips all of that menu's items.
                menu = m_tbMan.AddMenuToBar(cmdbar1, strButtonID, strButtonLabel)
                Try
                    strButtonID = m_tester.LegacyError(1002243, 5)
                    m_tbMan.AddItemToMenu(menu, strButtonID, 15, 0, True)
                Catch ex As Exception
                End Try
                Try
                    strButtonID = m_tester.LegacyError(1002243, 6)
                    m_tbMan.AddItemToMenu(menu, strButtonID, 16, 0, True)
                Catch ex As Exception
                End Try
                Try
                    strButtonID = m_tester.LegacyError(1002243, 7)
                    m_tbMan.AddItemToMenu(menu, strButtonID, 17, 222, False)
                Catch ex As Exception
                End Try
                Try
                    strButtonID = m_tester.LegacyError(1002243, 8)
                    m_tbMan.AddItemToMenu(menu, strButtonID, 18, 283, False)
                Catch ex As Exception
                End Try
                Try
                    strButtonID = m_tester.LegacyError(1002243, 9)
                    m_tbMan.AddItemToMenu(menu, strButtonID, 19, 0, False)
                Catch ex As Exception
                End Try
            Catch ex As Exception
            End Try
            ' Add a menu
            Try
                strButtonID = m_tester.LegacyError(1002243, 26)
                strButtonLabel = m_tester.LegacyError(1002243, 27)
                menu = m_tbMan.AddMenuToBar(cmdbar1, strButtonID, strButtonLabel)
                Try
                    strButtonID = m_tester.LegacyError(1002243, 28)
                    m_tbMan.AddItemToMenu(menu, strButtonID, 30, 1088, False)
                Catch ex As Exception
                End Try
                Try
                    strButtonID = m_tester.LegacyError(1002243, 29)
                    m_tbMan.AddItemToMenu(menu, strButtonID, 31, 0, False)
                Catch ex As Exception
                End Try
                Try
                    strButtonID = m_tester.LegacyError(1002243, 30)
                    m_tbMan.AddItemToMenu(menu, strButtonID, 32, 0, False)
                Catch ex As Exception
                End Try
                Try
                    strButtonID = m_tester.LegacyError(1002243, 31)
                    m_tbMan.AddItemToMenu(menu, strButtonID, 33, 0, True)
                Catch ex As Exception
                End Try
                Try
                    strButtonID = m_tester.LegacyError(1002243, 32)
                    m_tbMan.AddItemToMenu(menu, strButtonID, 34, 0, False)
                Catch ex As Exception
                End Try
            Catch ex As Exception
            End Try
            ' Add a menu
            Try
                strButtonID = m_tester.LegacyError(1002243, 33)
                strButtonLabel = m_tester.LegacyError(1002243, 34)
                menu = m_tbMan.AddMenuToBar(cmdbar1, strButtonID, strButtonLabel)
                Try
                    strButtonID = m_tester.LegacyError(1002243, 35)
                    m_tbMan.AddItemToMenu(menu, strButtonID, 35, 139, False)
                Catch ex As Exception
                End Try
                Try
                    strButtonID = m_tester.LegacyError(1002243, 36)
                    m_tbMan.AddItemToMenu(menu, strButtonID, 36, 623, False)
                Catch ex As Exception
                End Try

            Catch ex As Exception
            End Try
            Try
                strButtonID = ""
                strButtonLabel = m_tester.LegacyError(1002243, 37)
                m_tbMan.AddButtonToBar(cmdbar1, strButtonID, 1, strButtonLabel, 983)
            Catch ex As Exception
            End Try
            Try
                CObj(General.Application).DoEvents()
            Catch ex As Exception
            End Try
        Catch ex As Exception
            Debug.Assert(False, ex.Message)
        End Try
    End Sub
    Private Sub SaveReportLog(ByVal strFile As String)
    End Sub
    Private Sub LoadReportLog()
    End Sub
    Private Sub MergeReportLog()
    End Sub
    Private Sub LoadReportExcel()
    End Sub
    Private Sub MergeReportExcel()
    End Sub
    Private Function GetMeterReference(ByVal Lambda As Double, ByVal Ref As Double) As Boolean
    End Function
    Private Sub SetMeterReference(ByVal Lambda As Double, ByVal Ref As Double, Optional ByVal SetOnly As Boolean = False)

    End Sub
    ''' <summary>
    ''' Selects the Job No cell, ignoring any error; it is called after steps that move the
    ''' selection.
    ''' </summary>
    Private Sub SetDefaultPosition()
        Try
            m_RepMap.Range("Project Data!Job No").Select()
        Catch ex As Exception
        End Try
    End Sub
    Private Sub SaveReportExcel97()

    End Sub
    Private Sub SaveReportExcel40()
    End Sub
    Private Sub SaveReportText()
    End Sub
    Private Sub SaveReportCSV()
    End Sub
    Private Sub SaveReportKILog()
    End Sub
    Private Sub SaveReportTemp()
    End Sub

    Private Sub GetTestDirectionName(ByVal Sh As Excel.Worksheet, ByVal objMap As Interop.DATAMAPLib.SheetMap, ByVal strDir As String, ByVal strDirName As String)
    End Sub

    Private Sub FillOrOverwriteValue(ByVal objRange As Object, ByVal dblVal As Double, ByVal bOverwrite As Boolean)

    End Sub
    Private Sub FillOrOverwrite(ByVal objRange As Object, ByVal objSource As Object, ByVal bOverwrite As Boolean)

    End Sub
    Private Sub DoMethodsApply()
    End Sub
    Private Sub ShowLocalSerialNo()
    End Sub
    ''' <summary>
    ''' Shows the reference form with the current power at both wavelengths, switching the meter to
    ''' each wavelength before reading. When the form ends with Button 1 or 2, the meter is set to
    ''' the form's Lambda and its Reference to the form's value.
    ''' </summary>
    Private Sub SetReference()
        Dim frm As New WelsaNix2000.frmReference
        Dim meter As KiDrv2Lib.KIMeter
        frm.Lambda1 = GetWavelength(1)
        frm.Lambda2 = GetWavelength(2)

        meter = m_tester.Meter

        ' After these reads the meter is left at the second wavelength.
        meter.Wavelength = DVal(frm.Lambda1)
        frm.Reading1 = meter.Power
        meter.Wavelength = DVal(frm.Lambda2)
        frm.Reading2 = meter.Power

        frm.Show()


        If frm.Button = 1 Or frm.Button = 2 Then
            meter.Wavelength = DVal(frm.Lambda)
            meter.Reference = frm.Reference
        End If
        frm.Dispose()
    End Sub
    ''' <summary>
    ''' Reads "Formula Data!Number Of Fibres"; callers treat it as the number of data rows starting
    ''' at m_MeasRow.
    ''' </summary>
    Public Function GetFibreCount() As Long
        Return m_RepMap.Range("Formula Data!Number Of Fibres").Value
    End Function
    ''' <summary>
    ''' Updates the test map and then the cell so both counts stay in step; sheet rows are not added
    ''' or removed here, which is UpdateRows' job.
    ''' </summary>
    Private Sub SetFibreCount(ByVal N As Long)
        'Shunt the DataMaps sheetmap object
        m_TestMap.SetFibreCount(N, 0)
        m_RepMap.Range("Formula Data!Number Of Fibres").Value = CDbl(N)
    End Sub
    ''' <summary>
    ''' Returns the wavelength cell's value through Val. The "----" text that ApplyTestSetup writes
    ''' for an unused wavelength gives 0, and any which other than 1 or 2 also returns 0.
    ''' </summary>
    Public Function GetWavelength(ByVal which As Integer) As Long
        If which = 1 Then
            GetWavelength = Val(m_RepMap.Range("Formula Data!1st Wavelength").Value)
        ElseIf which = 2 Then
            GetWavelength = Val(m_RepMap.Range("Formula Data!2nd Wavelength").Value)
        End If
    End Function


    ''' <summary>
    ''' Writes val only into a blank cell. A numeric cell makes the comparison with "" throw
    ''' InvalidCastException, which is caught, so a number already in the cell is kept.
    ''' </summary>
    Private Sub FillIfBlank(ByVal objRange As Object, ByVal val As Object)
        Try
            If objRange.Value = "" Then
                objRange.Value = val
            End If
        Catch ex As InvalidCastException
        End Try
    End Sub
    ''' <summary>
    ''' Picks the return loss column from the code 100 + tens digit of TestDirections * 10 +
    ''' ConnectedMeter. For digits 1 to 3, meter 1 uses the L1ARl/L2ARl columns and meter 2 the
    ''' L1BRl/L2BRl columns; for example TestDirections 21 with ConnectedMeter 2 gives 122. A tens
    ''' digit of 0 leaves both at -1, so no cell matches.
    ''' </summary>
    Private Function TestReturnLossReadTarget(ByVal RowNo As Integer, ByVal ColNo As Integer, ByRef intLambdaLoc As Integer) As Boolean
        Dim i, iFC As Integer
        Try
            iFC = GetFibreCount()
            TestReturnLossReadTarget = False
            If RowNo < m_MeasRow Then Exit Function
            ' get the location of the meters and dir
            If RowNo > m_MeasRow + iFC - 1 Then Exit Function
            oState.m_L1LCol = -1
            oState.m_L2LCol = -1
            i = oSettings.TestDirections \ 10
            Select Case 100 + i * 10 + oSettings.ConnectedMeter
                Case 111
                    oState.m_L1LCol = oState.L1ARl
                    oState.m_L2LCol = oState.L2ARl
                Case 112
                    oState.m_L1LCol = oState.L1BRl
                    oState.m_L2LCol = oState.L2BRl
                Case 121
                    oState.m_L1LCol = oState.L1ARl
                    oState.m_L2LCol = oState.L2ARl
                Case 122
                    oState.m_L1LCol = oState.L1BRl
                    oState.m_L2LCol = oState.L2BRl
                Case 131
                    oState.m_L1LCol = oState.L1ARl
                    oState.m_L2LCol = oState.L2ARl
                Case 132
                    oState.m_L1LCol = oState.L1BRl
                    oState.m_L2LCol = oState.L2BRl
            End Select
            ' As in TestPowerReadTarget, slot 2 is checked last and wins if both match, and a slot
            ' counts only when its wavelength is being tested.
            If ColNo = oState.m_L1LCol And (oSettings.TestWavelengths = 1 Or oSettings.TestWavelengths = 0) Then
                ' meter 1
                intLambdaLoc = 1
                m_CurrentWavelength = GetWavelength(1)
                TestReturnLossReadTarget = True
            End If
            If ColNo = oState.m_L2LCol And (oSettings.TestWavelengths = 2 Or oSettings.TestWavelengths = 0) Then
                intLambdaLoc = 2
                m_CurrentWavelength = GetWavelength(2)
                TestReturnLossReadTarget = True
            End If
        Catch ex As Exception
            Debug.Assert(False, ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Reads the meter's return loss at m_CurrentWavelength into the column that
    ''' TestReturnLossReadTarget chose for this row, asking once before overwriting and storing
    ''' values below -75 as -75. Nothing is read in autotest mode or when UseORLReading is off.
    ''' </summary>
    Private Sub DoReturnLossReading(ByVal RowNo As Integer, ByVal LambdaLoc As Integer)
        Dim L1, L2 As Double
        Dim strRef As String
        Dim vRef, vRef2 As Double
        Dim bAskedOverwrite, bAsked As Boolean
        Dim meter As KiDrv2Lib.KIMeter
        Try
            SetWaitCursor()
            bAskedOverwrite = False
            bAsked = False
            L1 = GetWavelength(1)
            L2 = GetWavelength(2)
            meter = m_tester.Meter
            If Not meter.AutoTestMode Then
                ' A column of -1 gives no address, and the reading is skipped.
                If LambdaLoc = 1 And oState.m_L1LCol > 0 Then strRef = MakeCell(oState.m_L1LCol, RowNo)
                If LambdaLoc = 2 And oState.m_L2LCol > 0 Then strRef = MakeCell(oState.m_L2LCol, RowNo)

                meter.Wavelength = m_CurrentWavelength
                If oSettings.UseORLReading And strRef <> "" Then
                    vRef = meter.ReturnLoss
                    If Not bAsked Then
                        bAskedOverwrite = AskOverwrite(bAskedOverwrite, mysheet.Range(strRef).Value)
                        bAsked = True
                    End If
                    ' For example, -80 is stored as -75.
                    If bAskedOverwrite Then mysheet.Range(strRef).Value = IIf(vRef < -75, -75, vRef)
                End If
                If strRef <> "" Then
                    If vRef > vRef2 Then
                        GtextMessenger(2, 36, m_tester.LegacyError(1002171, 1), "")
                    End If
                End If
            End If

        Catch ex As Exception
            Debug.Assert(False, ex.Message)
        Finally
            meter = Nothing
            RestoreCursor()
        End Try
    End Sub
    ''' <summary>
    ''' Opens the location form filled with the current settings, terminal names and fibre count. On
    ''' OK only ConnectedMeter and UseLossReading are copied back into oSettings, and the terminal
    ''' names and fibre count go through ApplyLocationSetup; Cancel changes nothing.
    ''' </summary>
    Private Sub SetLocationSetup()
        Dim frm As WelsaNix2000.frmLocationSetup
        Try
            frm = New WelsaNix2000.frmLocationSetup(General.Application)
            frm.TestDirection = oSettings.TestDirections
            frm.TerminalAName = Trim(m_RepMap.Range("A Terminal!Terminal ID").Value)
            frm.TerminalBName = Trim(m_RepMap.Range("B Terminal!Terminal ID").Value)
            frm.MeterRefLocation = oSettings.RefLoc
            frm.ConnectedMeter = oSettings.ConnectedMeter
            frm.UseLossReading = oSettings.UseLossReading
            frm.UseReference = oSettings.UseReference
            frm.UseORLReading = oSettings.UseORLReading
            frm.FibreCount = GetFibreCount()
            frm.Show()
            If frm.Canceled Then
                frm.Dispose()
                Exit Sub
            End If
            oSettings.ConnectedMeter = frm.ConnectedMeter
            oSettings.UseLossReading = frm.UseLossReading
            Me.ApplyLocationSetup(frm.TerminalAName, frm.TerminalBName, frm.FibreCount)
            frm.Dispose()
        Catch ex As Exception
            frm.Dispose()

            Debug.Assert(False, ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' The new count is stored first so that UpdateRows compares it with the rows in the sheet and
    ''' inserts or deletes rows; the pass/fail formulas are rebuilt and copied down only after the
    ''' rows are final.
    ''' </summary>
    Private Sub ApplyLocationSetup(ByVal TermA As String, ByVal TermB As String, ByVal FibreCount As Integer)
        SetFibreCount(FibreCount)
        m_RepMap.Range("A Terminal!Terminal ID").value = TermA
        m_RepMap.Range("B Terminal!Terminal ID").value = TermB
        ShowLocalSerialNo()
        UpdateRows()
        BuildPassFailFormulas()
    End Sub
    ''' <summary>
    ''' Opens the test form with the settings, terminal names and wavelength choices. On OK the
    ''' direction, reference location, reading flags, wavelengths, remote hold and source options
    ''' are copied into oSettings, and ApplyTestSetup writes the wavelengths and rebuilds the
    ''' formulas.
    ''' </summary>
    Private Sub SetTestSetup()
        Dim frm As WelsaNix2000.frmTestSetup
        Dim LambdaSet As String
        Dim strLambdaSet As String
        Dim dataWV, LambdaNW, LDataRow As Interop.DATAMAPLib.DataElem
        Try
            LambdaSet = m_tester.DeviceWavelengths()
            strLambdaSet = m_tester.SourceWavelengths()
            frm = New WelsaNix2000.frmTestSetup(General.Application)
            frm.TestDirection = oSettings.TestDirections
            frm.TerminalAName = Trim(m_RepMap.Range("A Terminal!Terminal ID").value)
            frm.TerminalBName = Trim(m_RepMap.Range("B Terminal!Terminal ID").value)
            Dim strMappedA As String
            Dim strMappedB As String
            strMappedA = Trim(m_RepMap.Range("A Terminal!Terminal ID").value)
            strMappedB = Trim(m_RepMap.Range("B Terminal!Terminal ID").value)
            frm.MeterRefLocation = oSettings.RefLoc
            frm.ConnectedMeter = oSettings.ConnectedMeter
            frm.UseLossReading = oSettings.UseLossReading
            frm.UseORLReading = oSettings.UseORLReading
            frm.UseReference = oSettings.UseReference
            frm.EnableRemoteHold = oSettings.EnableRemoteHold
            frm.KeepSourceOn = oSettings.KeepSourceOn
            ' When the tester reports no device wavelengths, the list comes from the map's
            ' Wavelength Series and Valid Wavelengths elements through SpanWavelengths.
            If LambdaSet = "" Then
                dataWV = m_RepMap.GetMapElem("General Control!Valid Wavelengths")
                LDataRow = m_RepMap.GetMapElem("General Control!Wavelength Series")
                frm.LambdaSet = SpanWavelengths(LDataRow.Attribute("Set"), dataWV.Attribute("Set"))
            Else
                frm.LambdaSet = LambdaSet
            End If
            frm.TestWavelengths = oSettings.TestWavelengths
            frm.Lambda1 = GetWavelength(1)
            frm.Lambda2 = GetWavelength(2)
            frm.Show()
            If frm.Canceled Then
                frm.Dispose()
                Exit Sub
            End If
            oSettings.TestDirections = frm.TestDirection
            oSettings.RefLoc = frm.MeterRefLocation
            oSettings.UseLossReading = frm.UseLossReading
            oSettings.UseReference = frm.UseReference
            oSettings.UseORLReading = frm.UseORLReading
            oSettings.TestWavelengths = frm.TestWavelengths
            oSettings.EnableRemoteHold = frm.EnableRemoteHold
            oSettings.KeepSourceOn = frm.KeepSourceOn
            Me.ApplyTestSetup(frm.TestWavelengths, frm.Lambda1, frm.Lambda2)
            frm.Dispose()
        Catch ex As Exception
            frm.Dispose()
            Debug.Assert(False, ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Stores tw and writes each wavelength cell: a tested slot gets its value, or "----" when the
    ''' value is 0 or below, and an untested slot gets "----". The formulas are then rebuilt for the
    ''' new settings.
    ''' </summary>
    Private Sub ApplyTestSetup(ByVal tw As Integer, ByVal Lambda1 As Integer, ByVal Lambda2 As Integer)
        oSettings.TestWavelengths = tw
        If oSettings.TestWavelengths = 1 Or oSettings.TestWavelengths = 0 Then
            m_RepMap.Range("Formula Data!1st Wavelength").Value = IIf(Lambda1 > 0, Lambda1, "----")
        Else
            m_RepMap.Range("Formula Data!1st Wavelength").Value = "----"
        End If
        If oSettings.TestWavelengths = 2 Or oSettings.TestWavelengths = 0 Then
            m_RepMap.Range("Formula Data!2nd Wavelength").Value = IIf(Lambda2 > 0, Lambda2, "----")
        Else
            m_RepMap.Range("Formula Data!2nd Wavelength").Value = "----"
        End If
        ShowLocalSerialNo()
        BuildPassFailFormulas()
        RecalcMinMaxLoss()
    End Sub

    ''' <summary>
    ''' Opens the pass/fail form at the page named by strSection, filled with the wavelengths and
    ''' the fibre length, connector, splice and coupler counts. On OK the counts are written back,
    ''' both limit formulas are rebuilt from the form, the pass/fail and min/max formulas are
    ''' regenerated, and the sections are hidden again.
    ''' </summary>
    Private Sub SetPassFailSetup(Optional ByVal strSection As String = "")
        Dim frm As WelsaNix2000.frmPassFailSetup
        Dim dataWV, LambdaNW, LDataRow As Interop.DATAMAPLib.DataElem
        Dim FA, SL, CL, CR, UA As Double
        Dim iFormulaType As Integer
        Dim SimpleLimit, OL As Double
        Try
            '  Get the details for the formula calculation

            frm = New WelsaNix2000.frmPassFailSetup(General.Application)
            ' fill in the default values of the form
            Try

                dataWV = m_RepMap.GetMapElem("General Control!Valid Wavelengths")
                LDataRow = m_RepMap.GetMapElem("General Control!Wavelength Series")
                frm.LambdaSet = SpanWavelengths(LDataRow.Attribute("Set"), dataWV.Attribute("Set"))

                frm.TestWavelengths = oSettings.TestWavelengths
                frm.Lambda1 = GetWavelength(1)
                frm.Lambda2 = GetWavelength(2)
                frm.FibreLength = m_RepMap.Range("Formula Data!Fibre Cable Length").value
                frm.ConnectorCount = m_RepMap.Range("Formula Data!Number Of Connectors").value
                frm.SpliceCount = m_RepMap.Range("Formula Data!Total Splices").value
                frm.DeviceCount = m_RepMap.Range("Formula Data!Number Of Couplers").value
                frm.StartPage = strSection
                frm.Settings = oSettings
                frm.Show()
                If frm.Canceled Then
                    frm.Dispose()
                    Exit Sub
                End If

                ' Fill in the fibre details

                m_RepMap.Range("Formula Data!Fibre Cable Length").value = frm.FibreLength
                m_RepMap.Range("Formula Data!Number Of Connectors").value = frm.ConnectorCount
                m_RepMap.Range("Formula Data!Total Splices").value = frm.SpliceCount
                m_RepMap.Range("Formula Data!Number Of Couplers").value = frm.DeviceCount

                ' do the first limit
                ' get the limit stuff
                iFormulaType = frm.ChosenFormula1
                SimpleLimit = frm.SimpleLimit1
                FA = frm.FA1
                SL = frm.SL1
                CL = frm.CL1
                CR = frm.CR1
                UA = frm.UA1
                ' For a simple limit (type 2) the ORL value comes from SimpleLimit1r; otherwise it
                ' comes from OL1.
                If iFormulaType = 2 Then
                    OL = frm.SimpleLimit1r
                Else
                    OL = frm.OL1
                End If
                BuildLimitFormula(1, iFormulaType, FA, SL, CL, CR, UA, SimpleLimit, OL)

                ' do the second limit
                ' get the limit stuff
                iFormulaType = frm.ChosenFormula2
                SimpleLimit = frm.SimpleLimit2
                FA = frm.FA2
                SL = frm.SL2
                CL = frm.CL2
                CR = frm.CR2
                UA = frm.UA2

                If iFormulaType = 2 Then
                    OL = frm.SimpleLimit2r
                Else
                    OL = frm.OL2
                End If

                BuildLimitFormula(2, iFormulaType, FA, SL, CL, CR, UA, SimpleLimit, OL)

                ' The form is disposed before the formulas are rebuilt, and a failure inside this
                ' block also disposes it.
                frm.Dispose()

                ' set the limit formula
                BuildPassFailFormulas()
                ' Set the formulas
                RecalcMinMaxLoss()
                ShowFormulaSection(False, False, False)
            Catch ex As Exception
                frm.Dispose()
                Debug.Assert(False, ex.Message)
            End Try
        Catch ex As Exception
            Debug.Assert(False, ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Downloads meter memory into the fibre rows. The form supplies the wavelengths, the memory
    ''' start, the fibre start and count and a memory organisation type; the fibre count is grown to
    ''' fit, D is chosen from the direction and meter, and MemFillCells runs once per fibre behind a
    ''' progress bar, asking whether to continue after a failed fibre.
    ''' </summary>
    Private Sub SetDownloadSetup()
        Dim frm As New frmMemorySetup
        Dim prg As frmProgress
        Dim bDownload As Boolean
        Dim i, j, iMemOrgType As Integer
        Dim iNumberOfFibres, iFibreStartIndex As Integer
        Dim lngMemStartIndex As Long
        Dim D As Integer
        Dim meter As KiDrv2Lib.KIMeter
        Try
            meter = m_tester.Meter
            ' Without a meter link, the form is offered zero memory locations.
            If meter.LinkState Then
                frm.MemoryCount = meter.MemCount
            Else
                frm.MemoryCount = 0
            End If
            frm.DefaultFibreCount = GetFibreCount()
            frm.Wavelength1 = GetWavelength(1)
            frm.Wavelength2 = GetWavelength(2)
            frm.Show()
            If frm.Canceled Then
                frm.Dispose()
                Exit Sub
            End If
            bDownload = frm.DownloadNow
            i = frm.Wavelength1
            j = frm.Wavelength2
            lngMemStartIndex = frm.MemoryStartIndex
            iMemOrgType = frm.MemOrgType
            iNumberOfFibres = frm.FibreCount
            iFibreStartIndex = frm.FibreStartIndex
            frm.Dispose()
            If bDownload Then
                ' For example, fibre start 5 with 10 fibres needs 14 rows, so the count is raised
                ' to 14 if it is lower.
                MemSetNumFibres(iFibreStartIndex + iNumberOfFibres - 1)
                prg = New frmProgress
                ' Only IsDirection(1) with ConnectedMeter 2 (D 1) or IsDirection(2) with
                ' ConnectedMeter 1 (D 0) are downloaded; any other combination ends without
                ' reading.
                If IsDirection(1, oSettings.TestDirections) And oSettings.ConnectedMeter = 2 Then
                    D = 1
                ElseIf IsDirection(2, oSettings.TestDirections) And oSettings.ConnectedMeter = 1 Then
                    D = 0
                Else
                    prg.Dispose()
                    Exit Sub
                End If
                prg.Show()
                Try
                    Dim l As Long
                    Dim k, m, iResult, iPowers As Integer
                    iPowers = 0
                    If i <> 0 Then iPowers = iPowers + 1
                    If j <> 0 Then iPowers = iPowers + 1
                    ' One wavelength needs organisation type 1, 2, 5 or 8, and two wavelengths
                    ' need type 2 or 8; other combinations skip the download and show a message
                    ' instead.
                    If iPowers = 1 And iMemOrgType <> 1 And iMemOrgType <> 2 And iMemOrgType <> 5 And iMemOrgType <> 8 Then bDownload = False
                    If iPowers = 2 And iMemOrgType <> 2 And iMemOrgType <> 8 Then bDownload = False
                    If bDownload Then
                        prg.ProgressBar1.Maximum = iNumberOfFibres
                        For l = 1 To iNumberOfFibres
                            k = iFibreStartIndex + l - 1
                            ' Fibre k and memory location m advance together: fibre start 5 with
                            ' memory start 30 pairs fibre 5 with location 30, fibre 6 with 31, and
                            ' so on.
                            m = lngMemStartIndex + l - 1
                            ' Answering No stops the download; Yes moves on to the next fibre.
                            If Not MemFillCells(k, m, D, i, j) Then
                                iResult = MsgBox(m_tester.LegacyError(1018061, 3) & vbNewLine & m_tester.LegacyError(1018061, 4), vbYesNo)
                                If iResult <> vbYes Then
                                    prg.Dispose()
                                    Exit Sub
                                End If
                            End If
                            prg.ProgressBar1.Value += 1
                        Next
                    Else
                        ' add warning for return loss cannot cope yet
                        GtextMessenger(18, 8, m_tester.LegacyError(1018081, 1), "")  ' No Meter Memory Support for Return Loss
                    End If
                Catch ex As Exception
                    Debug.Assert(False, ex.Message)
                End Try
                prg.Dispose()
            End If
        Catch ex As Exception
            frm.Dispose()
            prg.Dispose()
        Finally
            meter = Nothing
        End Try
    End Sub
    Private Function ReportVersion(ByVal Map As Long, ByRef objMap2 As Interop.DATAMAPLib.SheetMap, ByVal objSheet2 As Excel.Worksheet) As Integer
    End Function
    Private Sub UnlockDataArea()
        Dim iFC As Integer
        Try
            ' all other cells are unlocked before they are locked
            iFC = GetFibreCount()
            Dim i As Integer
            ' Sets the Locked flag of every reference, power and return loss cell of every fibre
            ' to DataAreaLocked, so under sheet protection the reading cells can be edited only
            ' while it is False.
            For i = 1 To iFC
                m_TestMap.Range("Power", 1, "AB", i).Locked = oSettings.DataAreaLocked
                m_TestMap.Range("Power", 2, "AB", i).Locked = oSettings.DataAreaLocked
                m_TestMap.Range("Ref", 1, "AB", i).Locked = oSettings.DataAreaLocked
                m_TestMap.Range("Ref", 2, "AB", i).Locked = oSettings.DataAreaLocked
                m_TestMap.Range("Power", 1, "BA", i).Locked = oSettings.DataAreaLocked
                m_TestMap.Range("Power", 2, "BA", i).Locked = oSettings.DataAreaLocked
                m_TestMap.Range("Ref", 1, "BA", i).Locked = oSettings.DataAreaLocked
                m_TestMap.Range("Ref", 2, "BA", i).Locked = oSettings.DataAreaLocked
                m_TestMap.Range("Return", 1, "AB", i).Locked = oSettings.DataAreaLocked
                m_TestMap.Range("Return", 1, "BA", i).Locked = oSettings.DataAreaLocked
                m_TestMap.Range("Return", 2, "AB", i).Locked = oSettings.DataAreaLocked
                m_TestMap.Range("Return", 2, "BA", i).Locked = oSettings.DataAreaLocked
            Next i

        Catch ex As Exception
            Debug.Assert(False, ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Fits the report width to one page. Up to three passes set the print area and, while the
    ''' first vertical page break is automatic, rescale Zoom so the area fits before that break;
    ''' strWarning is shown when the summed column widths differ from the range width by more than
    ''' the standard column width. It stops once no vertical break remains.
    ''' </summary>
    Public Sub BeforePrint(ByVal strWarning As String)
        Dim i, j, k, L, iPW As Integer
        Dim iPageBreaks As Integer
        Dim strRange1, strRange2 As String
        strRange1 = m_RepMap.notation("Sheet Control!Top Left")
        strRange2 = m_TestMap.RelCell("Bottom Right")
        For i = 0 To 2
            mysheet.PageSetup.PrintArea = strRange1 & ":" & strRange2
            iPageBreaks = mysheet.VPageBreaks.Count
            If iPageBreaks > 0 Then
                If mysheet.VPageBreaks(1).Type = Excel.XlPageBreak.xlPageBreakAutomatic Then
                    L = 0
                    ' Sums the widths of columns 1 to N, where N is the print area's column count.
                    For j = 1 To mysheet.Range(strRange1 & ":" & strRange2).Columns.Count
                        L = L + mysheet.Columns(j).Width
                    Next
                    k = mysheet.Range(strRange1 & ":" & strRange2).Width
                    If CObj(General.Application).Abs(k - L) > mysheet.StandardWidth Then MsgBox(strWarning)
                    iPW = mysheet.VPageBreaks(1).Location.Left
                    iPW = iPW * (mysheet.PageSetup.Zoom / 100)
                    ' iPW is the break position scaled by the current zoom, and the new zoom is
                    ' iPW / L * 100; for example, a break at 500 at zoom 100 with L 600 gives a
                    ' zoom of about 83.
                    mysheet.PageSetup.Zoom = (iPW / L) * 100
                End If
            End If
            If iPageBreaks <= 0 Then
                Exit Sub
            End If
        Next
    End Sub
    ''' <summary>
    ''' Brings the sheet rows in line with the fibre count. With more rows than the count, the user
    ''' is asked before the extra rows after the last counted fibre are deleted, and Cancel adopts
    ''' the row count instead. With fewer rows, new rows are inserted below the last data row. A
    ''' count of 0 or below changes nothing, and errors are ignored.
    ''' </summary>
    Private Sub UpdateRows()
        Dim iDefaultFibres, iDataFibres, iResult As Integer
        Try
            iDefaultFibres = GetFibreCount()
            iDataFibres = TotalFibreRows(m_RepMap)
            ' Adjust the test data rows to fit the number of fibres
            If iDefaultFibres <> iDataFibres And iDefaultFibres > 0 Then
                If iDefaultFibres < iDataFibres Then
                    iResult = MsgBox(m_tester.LegacyError(1002063, 1), MsgBoxStyle.OKCancel, m_tester.LegacyError(1002063, 2))
                    If iResult = vbOK Then
                        ' For example, a count of 10 with 12 rows deletes 2 rows starting at
                        ' m_MeasRow + 10.
                        DeleteDataRows(m_MeasRow + iDefaultFibres, iDataFibres - iDefaultFibres)
                        RecalcMinMaxLoss()
                    Else
                        SetFibreCount(iDataFibres)
                    End If
                Else
                    ' For example, a count of 12 with 10 rows and m_MeasRow 20 inserts 2 rows
                    ' below row 29, giving fibre indexes 11 and 12.
                    InsertDataRows(m_MeasRow + iDataFibres - 1, iDefaultFibres - iDataFibres)
                    RecalcMinMaxLoss()
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Hides the optional sections again and reapplies the data area lock.
    ''' </summary>
    Public Sub Calculate()
        ' close up the rows
        ShowFormulaSection(False, False, False)
        UnlockDataArea()
    End Sub
    ''' <summary>
    ''' Forwards the affected cells to each handler whose range they overlap: the project cells and
    ''' the two data blocks. Intersect returns Nothing when there is no overlap, so each handler
    ''' sees only its own part of the target.
    ''' </summary>
    Private Sub Dispatch(ByVal Target As Excel.Range)
        Dim objIntersect As Excel.Range
        Try
            objIntersect = General.Application.Intersect(Target, m_ProjectRange.Range)
            If Not objIntersect Is Nothing Then m_ProjectRange.Dispatch(objIntersect)
            objIntersect = General.Application.Intersect(Target, m_DataRange(1).Range)
            If Not objIntersect Is Nothing Then m_DataRange(1).Dispatch(objIntersect)
            objIntersect = General.Application.Intersect(Target, m_DataRange(2).Range)
            If Not objIntersect Is Nothing Then m_DataRange(2).Dispatch(objIntersect)

        Catch ex As ArgumentException
            ' An ArgumentException ends the dispatch without a debug message; any other error is
            ' written to the debug output.
            objIntersect = Nothing
        Catch ex As Exception
            Debug.WriteLine("LossTesting Dispatch:" & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Maps a control name to an action by comparing it with texts from m_tester.LegacyError.
    ''' Select Case takes the first equal case, so when two keys yield the same text the earlier
    ''' case wins. Entries 21 and 22 and strReadCurrent2 match but do nothing, and a name that
    ''' matches no case is ignored.
    ''' </summary>
    Public Sub Dispatch(ByVal CtrlName As String)
        Dim strReadCurrent1, strReadCurrent2 As String
        ' Both composite names place m_ProgName between two looked-up texts.
        strReadCurrent1 = m_tester.LegacyError(1002243, 14) & m_ProgName & m_tester.LegacyError(1002243, 15)
        strReadCurrent2 = m_tester.LegacyError(1002243, 23) & m_ProgName & m_tester.LegacyError(1002243, 15)
        Select Case CtrlName
            Case m_tester.LegacyError(1002243, 5)
                Me.SetLocationSetup()
            Case m_tester.LegacyError(1002243, 6)
                Me.SetTestSetup()
            Case m_tester.LegacyError(1002243, 7)
                Me.SetPassFailSetup()
            Case m_tester.LegacyError(1002243, 8)
                Me.SetDownloadSetup()
            Case m_tester.LegacyError(1002243, 9)
                Me.SetReference()
            Case m_tester.LegacyError(1002243, 12)
                Me.SaveReportExcel97()
            Case m_tester.LegacyError(1002243, 13)
                Me.SaveReportExcel40()
            Case strReadCurrent1
                Me.SaveReportKILog()
            Case m_tester.LegacyError(1002243, 16)
                Me.SaveReportText()
            Case m_tester.LegacyError(1002243, 17)
                Me.SaveReportCSV()
            Case m_tester.LegacyError(1002243, 18)
                Me.SaveReportTemp()
            Case m_tester.LegacyError(1002243, 21)
            Case m_tester.LegacyError(1002243, 22)
            Case strReadCurrent2
            ' Entry 28 goes to all three handlers, entry 29 to the project handler only, and
            ' entries 30 to 32 to both data blocks.
            Case m_tester.LegacyError(1002243, 28)
                m_ProjectRange.Dispatch(CtrlName)
                m_DataRange(1).Dispatch(CtrlName)
                m_DataRange(2).Dispatch(CtrlName)

            Case m_tester.LegacyError(1002243, 29)
                m_ProjectRange.Dispatch(CtrlName)
            Case m_tester.LegacyError(1002243, 30)
                m_DataRange(1).Dispatch(CtrlName)
                m_DataRange(2).Dispatch(CtrlName)
            Case m_tester.LegacyError(1002243, 31)
                m_DataRange(1).Dispatch(CtrlName)
                m_DataRange(2).Dispatch(CtrlName)
            Case m_tester.LegacyError(1002243, 32)
                m_DataRange(1).Dispatch(CtrlName)
                m_DataRange(2).Dispatch(CtrlName)
            ' Entry 36 and key 1003041 entry 5 both print labels.
            Case m_tester.LegacyError(1002243, 36)
                ThisWorkbook.PrintAsLabels()
            Case m_tester.LegacyError(1003041, 5)
                ThisWorkbook.PrintAsLabels()
        End Select
    End Sub

    ''' <summary>
    ''' Binds mysheet to the workbook's "Loss Testing" sheet and creates the settings, the column
    ''' state and the range handlers, leaving the maps and formulas for the first Activate. It also
    ''' scans the sheet's OLE objects to hook imgLogo.
    ''' </summary>
    Public Sub New()
        Dim i As Integer
        Dim OLE As Excel.OLEObject
        Dim obj As Object
        Try
            mysheet = workbook.Sheets("Loss Testing")

            oSettings = New WelsaNix2000.LossTestingSettings
            oState = New LegacyState

            m_ProjectRange = New ProjectInfo
            m_DataRange(1) = New LossTestingNmData
            m_DataRange(2) = New LossTestingNmData

            For i = 1 To mysheet.OLEObjects.count
                OLE = mysheet.OLEObjects(i)
                obj = OLE.Object.Name
                ' Only the object named imgLogo is assigned; any other object is just listed on
                ' the debug output.
                If obj = "imgLogo" Then
                    imgLogo = OLE.Object
                Else
                    Debug.WriteLine("Todo:" & OLE.Object.Name)
                End If
            Next
        Catch ex As Exception
            Debug.Assert(False, ex.Message)
        End Try
    End Sub


End Class
End Namespace
