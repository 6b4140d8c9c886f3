' Binds the fixed layout of a loss-testing worksheet to Range fields and fills those cells with
' values and formulas that point into the live-data sheet, for two wavelength slots side by side.
' The constructor creates the column wrappers and restores the data row count. LTInitialise must
' then bind the job, terminal, cable and pass/fail parameter cells before the Load methods write
' into them. UpdateSummaryDataRange resizes the per-fibre block to the cable's fibre count and
' rebinds the column ranges; only after that can UpdateSummaryData, UpdateTestData and
' UpdatePassFailFormula write their per-row formulas. m_NumDataRows is the shared row count that
' every per-row loop and copy-down uses, and TestDirections decides which columns get formulas and
' which cells enter the pass/fail tests.
Option Strict Off
Option Explicit On

Imports System.Resources
Imports LorraTra

Namespace SelvaRo
''' <summary>
''' Each instance owns the one worksheet passed to its constructor. Every address below is on that
''' sheet, while the source values come from ThisWorkbook and the live-data sheet.
''' </summary>
Public Class LossTestingCells

    ''' <summary>
    ''' Passed as the first argument of every GerrorMessenger call in this class, with a second
    ''' number from 1 to 6 that tells which step failed.
    ''' </summary>
    Private Const ModNum As Integer = 61
    ''' <summary>
    ''' The job detail block starts on row 4 in columns C, J and Q. LTInitialise binds five cells
    ''' down from each anchor, covering rows 4 to 8.
    ''' </summary>
    Private Const JobDetailsRow As Integer = 4
    Private Const JobColumn1 As String = "C"
    Private Const JobColumn2 As String = "J"
    Private Const JobColumn3 As String = "Q"
    ''' <summary>
    ''' Terminal A fields sit on row 10 and terminal B fields on row 11, with one column per field.
    ''' </summary>
    Private Const TerminalRow As Integer = 10
    Private Const TermColumn1 As String = "C"
    Private Const TermColumn2 As String = "H"
    Private Const TermColumn3 As String = "M"
    Private Const TermColumn4 As String = "O"
    Private Const TermColumn5 As String = "Q"
    ''' <summary>
    ''' Cable details start at J14 and S14. S14 itself is not bound; only S15 to S17 are.
    ''' </summary>
    Private Const CableDetailsRow As Integer = 14
    Private Const CableColumn1 As String = "J"
    Private Const CableColumn2 As String = "S"
    ''' <summary>
    ''' Pass/fail parameters for slot 0 run down column J and for slot 1 down column S. Each block
    ''' has nine cells from row 18 to row 26, so the limit cell is on row 25 and the ORL cell on row
    ''' 26.
    ''' </summary>
    Private Const PassFailFormulaRow As Integer = 18
    Private Const PassFailColumn1 As String = "J"
    Private Const PassFailColumn2 As String = "S"
    ''' <summary>
    ''' The min and max cells are J27 and J28 for slot 0, and S27 and S28 for slot 1.
    ''' </summary>
    Private Const StatAnalysisRow As Integer = 27
    Private Const SheetAveColumn1 As String = "J"
    Private Const SheetAveColumn2 As String = "S"
    ''' <summary>
    ''' Header row of the per-fibre table; data starts one row below it. Columns A and B hold the
    ''' fibre indexes, C to K the nine columns of slot 0, L to T the nine of slot 1, and U and V the
    ''' pass/fail result and the margin.
    ''' </summary>
    Private Const TestDataRow As Integer = 30
    Private Const TestDataColumn1 As String = "A"
    Private Const TestDataColumn2 As String = "C"
    Private Const TestDataColumn3 As String = "L"
    Private Const TestDataColumn4 As String = "U"
    ''' <summary>
    ''' Receives a formula that links to F15 of the live-data sheet.
    ''' </summary>
    Private Const LengthUnitCell As String = "F15"

    ''' <summary>
    ''' First per-fibre data row, one below TestDataRow. It is never deleted when the row count
    ''' shrinks, and it is the template that is pasted into inserted rows.
    ''' </summary>
    Private Const m_DataRow As Integer = 31

    ''' <summary>
    ''' The sheet that owns every Range below. It is set once, in the constructor.
    ''' </summary>
    Private m_LTSheet As Microsoft.Office.Interop.Excel.Worksheet

    Private JobDetailCells As SelvaRo.General.JobDetailCellData

    Private FibreCount As Microsoft.Office.Interop.Excel.Range
    Private FibreLength As Microsoft.Office.Interop.Excel.Range
    Private TotalSplices As Microsoft.Office.Interop.Excel.Range
    Private NumConnectors As Microsoft.Office.Interop.Excel.Range
    Private NumDevices As Microsoft.Office.Interop.Excel.Range
    Private TestDirection As Microsoft.Office.Interop.Excel.Range
    Private NumWavelengths As Microsoft.Office.Interop.Excel.Range
    ''' <summary>
    ''' Elements 0 and 1 are the two wavelength slots (columns J and S). LTInitialise fills only
    ''' these two elements.
    ''' </summary>
    Private PassFailParas(2) As PassFailParaData
    ''' <summary>
    ''' Holds only the Wavelength cell of each slot. CellTypeCheck uses it to recognise an edit in a
    ''' pass/fail block.
    ''' </summary>
    Private mParaRangeArea(2) As Microsoft.Office.Interop.Excel.Range
    Private MinAveLoss1 As Microsoft.Office.Interop.Excel.Range
    Private MaxAveLoss1 As Microsoft.Office.Interop.Excel.Range
    Private MinAveLoss2 As Microsoft.Office.Interop.Excel.Range
    Private MaxAveLoss2 As Microsoft.Office.Interop.Excel.Range
    Private FibreIndex1 As LorraTra.LiveDataDataColumn
    Private FibreIndex2 As LorraTra.LiveDataDataColumn
    Private PassFailTest As LorraTra.LiveDataDataColumn
    Private PassMargin As LorraTra.LiveDataDataColumn
    ''' <summary>
    ''' Nine column ranges per slot. UpdateSummaryDataRange rebinds them whenever the fibre count
    ''' changes.
    ''' </summary>
    Private TestDataRange(2) As General.TestDataRangeData
    ''' <summary>
    ''' Current number of per-fibre rows on the sheet. It is saved to the hidden variable so the
    ''' next instance starts with the same count.
    ''' </summary>
    Private m_NumDataRows As Integer

    ''' <summary>
    ''' Copies each job and terminal field from ThisWorkbook.JobDetailInfo into the cell bound for
    ''' it. Every write goes through the JobDetailCells ranges, so LTInitialise must have bound them
    ''' first.
    ''' </summary>
    Public Sub LoadLDJobDetails()
        JobDetailCells.JobNo.Value = ThisWorkbook.JobDetailInfo.JobNo
        JobDetailCells.Project.Value = ThisWorkbook.JobDetailInfo.Project
        JobDetailCells.TestDate.Value = ThisWorkbook.JobDetailInfo.TestDate

        JobDetailCells.Subject.Value = ThisWorkbook.JobDetailInfo.Subject
        JobDetailCells.Stage.Value = ThisWorkbook.JobDetailInfo.Stage
        JobDetailCells.ReportNo.Value = ThisWorkbook.JobDetailInfo.ReportNo
        JobDetailCells.Section.Value = ThisWorkbook.JobDetailInfo.Section
        JobDetailCells.Duct.Value = ThisWorkbook.JobDetailInfo.Duct
        JobDetailCells.ChannLink.Value = ThisWorkbook.JobDetailInfo.ChannLink
        JobDetailCells.CircuitID.Value = ThisWorkbook.JobDetailInfo.CircuitID
        JobDetailCells.Cable.Value = ThisWorkbook.JobDetailInfo.Cable
        JobDetailCells.DrawingNo.Value = ThisWorkbook.JobDetailInfo.DrawingNo
        JobDetailCells.Route.Value = ThisWorkbook.JobDetailInfo.Route
        JobDetailCells.Sheath.Value = ThisWorkbook.JobDetailInfo.Sheath
        JobDetailCells.Other.Value = ThisWorkbook.JobDetailInfo.Other

        JobDetailCells.TerminalA.TerminalName.Value = ThisWorkbook.JobDetailInfo.TerminalA.TerminalName
        JobDetailCells.TerminalA.SheathID.Value = ThisWorkbook.JobDetailInfo.TerminalA.SheathID
        JobDetailCells.TerminalA.SourceSN.Value = ThisWorkbook.JobDetailInfo.TerminalA.SourceSN
        JobDetailCells.TerminalA.MeterSN.Value = ThisWorkbook.JobDetailInfo.TerminalA.MeterSN
        JobDetailCells.TerminalA.OperatorName.Value = ThisWorkbook.JobDetailInfo.TerminalA.OperatorName
        JobDetailCells.TerminalB.TerminalName.Value = ThisWorkbook.JobDetailInfo.TerminalB.TerminalName
        JobDetailCells.TerminalB.SheathID.Value = ThisWorkbook.JobDetailInfo.TerminalB.SheathID
        JobDetailCells.TerminalB.SourceSN.Value = ThisWorkbook.JobDetailInfo.TerminalB.SourceSN
        JobDetailCells.TerminalB.MeterSN.Value = ThisWorkbook.JobDetailInfo.TerminalB.MeterSN
        JobDetailCells.TerminalB.OperatorName.Value = ThisWorkbook.JobDetailInfo.TerminalB.OperatorName

    End Sub

    ''' <summary>
    ''' Writes the cable details and settings into the cells that LTInitialise bound. ctlToolbar is
    ''' not read here.
    ''' </summary>
    Public Sub LoadTestParameters(ByVal ctlToolbar As ResourceManager)

        ' UpdateSummaryDataRange reads its target row count from m_CableDetails.FibreCount
        ' directly, not from this cell.
        FibreCount.Value = ThisWorkbook.m_CableDetails.FibreCount
        ' Stored as a formula string, so the cell follows the live-data sheet. The quotes around
        ' the sheet name keep names that contain spaces valid inside the reference.
        m_LTSheet.Range(LengthUnitCell).Value = "='" & ThisWorkbook.m_sheets.SheetName(ThisWorkbook.KitsSheet.SheetId.LiveData) & "'!F15"
        FibreLength.Value = ThisWorkbook.m_CableDetails.FibreCableLength
        TotalSplices.Value = ThisWorkbook.m_CableDetails.TotalSplices
        NumConnectors.Value = ThisWorkbook.m_CableDetails.NumberOfConnectors
        NumDevices.Value = ThisWorkbook.m_CableDetails.NumberOfDevices
        ' Shows the tester's direction text, not the numeric TestDirections code that the formula
        ' builders read.
        TestDirection.Value = ThisWorkbook.m_tester.TestDirectionStr()
        NumWavelengths.Value = ThisWorkbook.m_Settings.NumOfWavelength
    End Sub


    ''' <summary>
    ''' Fills the nine pass/fail cells of one slot. iWavelen picks the slot (0 or 1) and Wavelen the
    ''' live-data wavelength, so a Wavelen at or above NumOfWavelength means the slot has no
    ''' wavelength. In that case the cells are blanked and the Wavelength cell shows dashes;
    ''' otherwise each cell links to the matching row of the live-data pass/fail block.
    ''' </summary>
    Public Sub LoadPassFailParameter(ByVal iWavelen As Integer, ByRef Wavelen As Integer)
        Dim FirstCol As Integer
        Dim FirstRow As Integer
        Dim LDSheet As String
        Dim LDColumn As String

        If Wavelen >= ThisWorkbook.m_Settings.NumOfWavelength Then
            PassFailParas(iWavelen).Wavelength.Value = "----"
            PassFailParas(iWavelen).FiberAttenuation.Value = ""
            PassFailParas(iWavelen).SpliceLoss.Value = ""
            PassFailParas(iWavelen).ConnectorLoss.Value = ""
            PassFailParas(iWavelen).ConnectorLossOther.Value = ""
            PassFailParas(iWavelen).DeviceLoss.Value = ""
            PassFailParas(iWavelen).Uncertainty.Value = ""
            PassFailParas(iWavelen).LimitFormula.Value = ""
            PassFailParas(iWavelen).ORLFormula.Value = ""
        Else
            ' Returns through FirstRow and FirstCol the cell where this wavelength's parameter
            ' block starts on the live-data sheet.
            Call ThisWorkbook.GetLiveDataPassFailLayout(Wavelen, FirstRow, FirstCol)
            ' Turns the 1-based column number into a letter: FirstCol 3 gives Asc("A") + 2, which
            ' is C. Only one letter is produced, so the block is expected in columns A to Z.
            LDColumn = ChrW(Asc("A") + FirstCol - 1)
            ' Prefix that ends in the column letter; appending a row number completes the link.
            ' Example: FirstRow 40 in column C gives ='<sheet>'!C40 for Wavelength and C41 for
            ' FiberAttenuation.
            LDSheet = "='" & ThisWorkbook.m_sheets.SheetName(ThisWorkbook.KitsSheet.SheetId.LiveData) & "'!" & LDColumn

            PassFailParas(iWavelen).Wavelength.Value = LDSheet & FirstRow
            PassFailParas(iWavelen).FiberAttenuation.Value = LDSheet & (FirstRow + 1)
            PassFailParas(iWavelen).SpliceLoss.Value = LDSheet & (FirstRow + 2)
            PassFailParas(iWavelen).ConnectorLoss.Value = LDSheet & (FirstRow + 3)
            PassFailParas(iWavelen).ConnectorLossOther.Value = LDSheet & (FirstRow + 4)
            PassFailParas(iWavelen).DeviceLoss.Value = LDSheet & (FirstRow + 5)
            PassFailParas(iWavelen).Uncertainty.Value = LDSheet & (FirstRow + 6)

            ' Rows FirstRow+7 and +8 are the limit inputs and row +9 is the ORL value, so the ORL
            ' link skips two rows.
            PassFailParas(iWavelen).ORLFormula.Value = LDSheet & (FirstRow + 9)

            ' Mode 2 combines two limit rows into one call. The prefix is rebuilt without the
            ' leading = because the reference goes inside a formula. For FirstRow 40 this gives
            ' =f(5)('<sheet>'!C47<delim>'<sheet>'!C48), with the delimiter taken from
            ' f.xlArgDelim. Any other mode links straight to row +7.
            If ThisWorkbook.m_Settings.PassFail.ChanLinkTest = 2 Then
                LDSheet = "'" & ThisWorkbook.m_sheets.SheetName(ThisWorkbook.KitsSheet.SheetId.LiveData) & "'!" & LDColumn
                PassFailParas(iWavelen).LimitFormula.Value = "=" & ThisWorkbook.f(5) & "(" & LDSheet & (FirstRow + 7) & _
                    ThisWorkbook.f.xlArgDelim & LDSheet & (FirstRow + 8) & ")"
            Else
                PassFailParas(iWavelen).LimitFormula.Value = LDSheet & (FirstRow + 7)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Binds every cell field to its fixed address on m_LTSheet and returns m_DataRow (31), whether
    ''' or not any binding failed. Each group is bound in its own Try, so a failing group does not
    ''' stop the rest. The names of failed groups collect in ClearedVals and are reported in one
    ''' message at the end.
    ''' </summary>
    Function LTInitialise() As Integer
        Dim PFParaCell As Microsoft.Office.Interop.Excel.Range = Nothing
        Dim ClearedVals As String = ""
        Dim iParaCount As Integer


        Try
            Try
                ' Each anchor column holds five fields, reached by Offset down rows 4 to 8.
                PFParaCell = m_LTSheet.Range(JobColumn1 & JobDetailsRow)
                JobDetailCells.JobNo = PFParaCell
                JobDetailCells.Subject = PFParaCell.Offset(1, 0)
                JobDetailCells.Section = PFParaCell.Offset(2, 0)
                JobDetailCells.CircuitID = PFParaCell.Offset(3, 0)
                JobDetailCells.Route = PFParaCell.Offset(4, 0)
                PFParaCell = m_LTSheet.Range(JobColumn2 & JobDetailsRow)
                JobDetailCells.Project = PFParaCell
                JobDetailCells.Stage = PFParaCell.Offset(1, 0)
                JobDetailCells.Duct = PFParaCell.Offset(2, 0)
                JobDetailCells.Cable = PFParaCell.Offset(3, 0)
                JobDetailCells.Sheath = PFParaCell.Offset(4, 0)
                PFParaCell = m_LTSheet.Range(JobColumn3 & JobDetailsRow)
                JobDetailCells.TestDate = PFParaCell
                JobDetailCells.ReportNo = PFParaCell.Offset(1, 0)
                JobDetailCells.ChannLink = PFParaCell.Offset(2, 0)
                JobDetailCells.DrawingNo = PFParaCell.Offset(3, 0)
                JobDetailCells.Other = PFParaCell.Offset(4, 0)
            Catch exErr As Exception
                ClearedVals &= "Project Data, "
            End Try

            Try
                PFParaCell = m_LTSheet.Range(TermColumn1 & TerminalRow)
                JobDetailCells.TerminalA.TerminalName = PFParaCell
                JobDetailCells.TerminalB.TerminalName = PFParaCell.Offset(1, 0)

                PFParaCell = m_LTSheet.Range(TermColumn2 & TerminalRow)
                JobDetailCells.TerminalA.SheathID = PFParaCell
                JobDetailCells.TerminalB.SheathID = PFParaCell.Offset(1, 0)

                PFParaCell = m_LTSheet.Range(TermColumn3 & TerminalRow)
                JobDetailCells.TerminalA.SourceSN = PFParaCell
                JobDetailCells.TerminalB.SourceSN = PFParaCell.Offset(1, 0)

                PFParaCell = m_LTSheet.Range(TermColumn4 & TerminalRow)
                JobDetailCells.TerminalA.MeterSN = PFParaCell
                JobDetailCells.TerminalB.MeterSN = PFParaCell.Offset(1, 0)

                PFParaCell = m_LTSheet.Range(TermColumn5 & TerminalRow)
                JobDetailCells.TerminalA.OperatorName = PFParaCell
                JobDetailCells.TerminalB.OperatorName = PFParaCell.Offset(1, 0)
            Catch exErr As Exception
                ClearedVals &= "A and B Terminal, "
            End Try

            Try
                PFParaCell = m_LTSheet.Range(CableColumn1 & CableDetailsRow)
                ' Column J holds the fibre count on row 14, the length on 15, the connectors on 16
                ' and the direction on 17.
                FibreCount = PFParaCell
                FibreLength = PFParaCell.Offset(1, 0)
                NumConnectors = PFParaCell.Offset(2, 0)
                TestDirection = PFParaCell.Offset(3, 0)
                ' Column S is bound from row 15 downward, one row below its anchor.
                PFParaCell = m_LTSheet.Range(CableColumn2 & CableDetailsRow)
                TotalSplices = PFParaCell.Offset(1, 0)
                NumDevices = PFParaCell.Offset(2, 0)
                NumWavelengths = PFParaCell.Offset(3, 0)
            Catch exErr As Exception
                ClearedVals &= "Cable Details, "
            End Try

            ' Slot 0 starts at J18. After it is bound, the cursor moves to S18 so the second pass
            ' binds slot 1. An exception on this statement is outside the inner Try blocks and
            ' reaches the outer Catch.
            PFParaCell = m_LTSheet.Range(PassFailColumn1 & PassFailFormulaRow)
            For iParaCount = 0 To 1
                Try
                    With PassFailParas(iParaCount)
                        .Wavelength = PFParaCell
                        .FiberAttenuation = PFParaCell.Offset(1, 0)
                        .SpliceLoss = PFParaCell.Offset(2, 0)
                        .ConnectorLoss = PFParaCell.Offset(3, 0)
                        .ConnectorLossOther = PFParaCell.Offset(4, 0)
                        .DeviceLoss = PFParaCell.Offset(5, 0)
                        .Uncertainty = PFParaCell.Offset(6, 0)
                        .LimitFormula = PFParaCell.Offset(7, 0)
                        .ORLFormula = PFParaCell.Offset(8, 0)

                        ' Keeps only the Wavelength cell, not the whole nine-cell block.
                        mParaRangeArea(iParaCount) = .Wavelength
                        PFParaCell = m_LTSheet.Range(PassFailColumn2 & PassFailFormulaRow)
                    End With
                Catch exErr As Exception
                    ' iParaCount is 0 or 1, so the report names the slot that failed.
                    ClearedVals = ClearedVals & "Fass Fail Formila" & iParaCount & ", "
                End Try
            Next

        Catch exErr As Exception
            ' Reports the unexpected error together with any groups already collected. ClearedVals
            ' is then emptied, so the summary message below is not shown as well.
            LorraTra.General.GerrorMessenger(ModNum, 1, exErr.Message & vbLf & vbLf & ClearedVals)
            ClearedVals = ""
        End Try

        ' ClearedVals is non-empty here only when an inner group failed. The localized range-error
        ' and sheet-name texts are placed in front of the list.
        If ClearedVals <> "" Then
            ClearedVals = LorraTra.General.KITSMsg.GetString("RangeError1.Text") & LorraTra.General.KITSMsg.GetString("SheetName1.Text") & " - " & ClearedVals

            LorraTra.General.GerrorMessenger(ModNum, 2, ClearedVals)
        End If

        LTInitialise = m_DataRow
    End Function

    ''' <summary>
    ''' Makes the number of per-fibre rows match the cable's fibre count by deleting or inserting
    ''' whole rows below m_DataRow. It then rebinds every per-fibre column range to exactly
    ''' NumFibres rows. It must run before the methods that write per-row formulas, because they
    ''' size their loops by m_NumDataRows.
    ''' </summary>
    Public Sub UpdateSummaryDataRange()
        Dim bNumRows As Boolean = False
        Dim iRow As Integer

        Dim NumFibres As Integer

        ' The count comes from m_CableDetails, not from the FibreCount cell on the sheet.
        NumFibres = ThisWorkbook.m_CableDetails.FibreCount

        Try

            ' Events stay off while rows move, so sheet change handlers do not fire. The Finally
            ' block turns them back on even after an error.
            KitsApplication.EnableEvents = False

            If m_NumDataRows > NumFibres Then
                ' Deletes the surplus rows after the first NumFibres. Example: 12 rows and 8
                ' fibres give iRow 39 and the range 39:42, which is four rows. The iRow >
                ' m_DataRow test fails only when NumFibres is 0 or less, so template row 31 always
                ' stays and the stored count is left unchanged.
                iRow = m_DataRow + NumFibres
                If iRow > m_DataRow Then
                    m_LTSheet.Rows("" & iRow & ":" & iRow + m_NumDataRows - NumFibres - 1).EntireRow.Delete(Shift:=Microsoft.Office.Interop.Excel.XlDeleteShiftDirection.xlShiftUp)
                    bNumRows = True
                End If
            ElseIf m_NumDataRows < NumFibres Then
                'Insert new rows before the Column Totals header row.
                iRow = m_DataRow + m_NumDataRows
                ' Inserts the missing rows right after the existing ones. Example: 8 rows and 12
                ' fibres give iRow 39 and the range 39:42.
                m_LTSheet.Rows(iRow & ":" & iRow + NumFibres - m_NumDataRows - 1).EntireRow.Insert()
                bNumRows = True
                ' Row 31 is copied and pasted in full over every new row, so the new rows get the
                ' template's formulas and formats.
                m_LTSheet.Rows(m_DataRow).EntireRow.Copy()

                m_LTSheet.Range("A" & iRow, "A" & iRow + NumFibres - m_NumDataRows - 1).EntireRow.PasteSpecial(Microsoft.Office.Interop.Excel.XlPasteType.xlPasteAll, Microsoft.Office.Interop.Excel.XlPasteSpecialOperation.xlPasteSpecialOperationNone)

                ' Ends the copy mode left behind by the Copy call.
                KitsWorkbook.Application.CutCopyMode = 0
            End If

        Catch exErr As Exception

            LorraTra.General.GerrorMessenger(ModNum, 3, exErr.Message)

        Finally
            ' bNumRows is set right after the delete or insert succeeds. If a later step throws,
            ' the saved count still matches the rows now on the sheet.
            If bNumRows Then
                m_NumDataRows = NumFibres

                ' Saved so the constructor can read the same count the next time the class is
                ' built.
                ThisWorkbook.m_hidden.SetVariable("Loss Testing Data Rows", CStr(m_NumDataRows))
            End If

            KitsApplication.EnableEvents = True


        End Try

        ' Each range spans NumFibres rows, starting one row below its header cell. Example: 12
        ' fibres give rows 31 to 42 in every column.
        Try
            Dim iCell As Microsoft.Office.Interop.Excel.Range

            iCell = m_LTSheet.Range(SheetAveColumn1 & StatAnalysisRow)
            MinAveLoss1 = iCell
            MaxAveLoss1 = iCell.Offset(1, 0)
            iCell = m_LTSheet.Range(SheetAveColumn2 & StatAnalysisRow)
            MinAveLoss2 = iCell
            MaxAveLoss2 = iCell.Offset(1, 0)

            ' Columns A and B receive the two fibre index ranges.
            iCell = m_LTSheet.Range(TestDataColumn1 & TestDataRow)
            FibreIndex1.Range = KitsApplication.Range(iCell.Offset(1, 0), iCell.Offset(NumFibres, 0))
            iCell = iCell.Offset(0, 1)
            FibreIndex2.Range = KitsApplication.Range(iCell.Offset(1, 0), iCell.Offset(NumFibres, 0))

            ' Slot 0 runs from C to K, one column per field in the order the fields are assigned
            ' here. Slot 1 below does the same from L to T.
            iCell = m_LTSheet.Range(TestDataColumn2 & TestDataRow)
            TestDataRange(0).ReferenceA.Range = KitsApplication.Range(iCell.Offset(1, 0), iCell.Offset(NumFibres, 0))
            iCell = iCell.Offset(0, 1)
            TestDataRange(0).ReferenceB.Range = KitsApplication.Range(iCell.Offset(1, 0), iCell.Offset(NumFibres, 0))
            iCell = iCell.Offset(0, 1)
            TestDataRange(0).PowerA.Range = KitsApplication.Range(iCell.Offset(1, 0), iCell.Offset(NumFibres, 0))
            iCell = iCell.Offset(0, 1)
            TestDataRange(0).PowerB.Range = KitsApplication.Range(iCell.Offset(1, 0), iCell.Offset(NumFibres, 0))
            iCell = iCell.Offset(0, 1)
            TestDataRange(0).LinkLossAtoB.Range = KitsApplication.Range(iCell.Offset(1, 0), iCell.Offset(NumFibres, 0))
            iCell = iCell.Offset(0, 1)
            TestDataRange(0).LinkLossBtoA.Range = KitsApplication.Range(iCell.Offset(1, 0), iCell.Offset(NumFibres, 0))
            iCell = iCell.Offset(0, 1)
            TestDataRange(0).LinkLossAverage.Range = KitsApplication.Range(iCell.Offset(1, 0), iCell.Offset(NumFibres, 0))
            iCell = iCell.Offset(0, 1)
            TestDataRange(0).ReturnLossA.Range = KitsApplication.Range(iCell.Offset(1, 0), iCell.Offset(NumFibres, 0))
            iCell = iCell.Offset(0, 1)
            TestDataRange(0).ReturnLossB.Range = KitsApplication.Range(iCell.Offset(1, 0), iCell.Offset(NumFibres, 0))

            iCell = m_LTSheet.Range(TestDataColumn3 & TestDataRow)
            TestDataRange(1).ReferenceA.Range = KitsApplication.Range(iCell.Offset(1, 0), iCell.Offset(NumFibres, 0))
            iCell = iCell.Offset(0, 1)
            TestDataRange(1).ReferenceB.Range = KitsApplication.Range(iCell.Offset(1, 0), iCell.Offset(NumFibres, 0))
            iCell = iCell.Offset(0, 1)
            TestDataRange(1).PowerA.Range = KitsApplication.Range(iCell.Offset(1, 0), iCell.Offset(NumFibres, 0))
            iCell = iCell.Offset(0, 1)
            TestDataRange(1).PowerB.Range = KitsApplication.Range(iCell.Offset(1, 0), iCell.Offset(NumFibres, 0))
            iCell = iCell.Offset(0, 1)
            TestDataRange(1).LinkLossAtoB.Range = KitsApplication.Range(iCell.Offset(1, 0), iCell.Offset(NumFibres, 0))
            iCell = iCell.Offset(0, 1)
            TestDataRange(1).LinkLossBtoA.Range = KitsApplication.Range(iCell.Offset(1, 0), iCell.Offset(NumFibres, 0))
            iCell = iCell.Offset(0, 1)
            TestDataRange(1).LinkLossAverage.Range = KitsApplication.Range(iCell.Offset(1, 0), iCell.Offset(NumFibres, 0))
            iCell = iCell.Offset(0, 1)
            TestDataRange(1).ReturnLossA.Range = KitsApplication.Range(iCell.Offset(1, 0), iCell.Offset(NumFibres, 0))
            iCell = iCell.Offset(0, 1)
            TestDataRange(1).ReturnLossB.Range = KitsApplication.Range(iCell.Offset(1, 0), iCell.Offset(NumFibres, 0))

            ' Columns U and V hold the pass/fail result and the margin.
            iCell = m_LTSheet.Range(TestDataColumn4 & TestDataRow)

            PassFailTest.Range = KitsApplication.Range(iCell.Offset(1, 0), iCell.Offset(NumFibres, 0))
            iCell = iCell.Offset(0, 1)
            PassMargin.Range = KitsApplication.Range(iCell.Offset(1, 0), iCell.Offset(NumFibres, 0))

        Catch exErr As Exception
            LorraTra.General.GerrorMessenger(ModNum, 4, exErr.Message & vbLf & vbLf & LorraTra.General.KITSMsg.GetString("RangeError1.Text") & vbLf & LorraTra.General.KITSMsg.GetString("SheetName1.Text") & " - Test Data.")
        End Try

    End Sub

    ''' <summary>
    ''' Returns the absolute address range, from the first to the last data row, of the loss column
    ''' that the current test direction uses for slot i. The direction is the units digit of
    ''' TestDirections, with 3 treated like 0. Example: TestDirections 21 gives 1, so slot 0 yields
    ''' the A-to-B column G, such as $G$31:$G$42 for 12 rows. Digits 0 and 3, and any digit other
    ''' than 1 or 2, use the average column.
    ''' </summary>
    Private Function GetMinMaxString(ByVal i As Integer) As String
        Dim TestDirs As Integer = ThisWorkbook.m_Settings.TestDirections Mod 10
        Dim bandStart As String
        Dim bandEnd As String

        If TestDirs = 3 Then TestDirs = 0

        Select Case TestDirs
            Case 1
                bandStart = TestDataRange(i).LinkLossAtoB.Range.Item(1, 1).address
                bandEnd = TestDataRange(i).LinkLossAtoB.Range.Item(m_NumDataRows, 1).address
            Case 2
                bandStart = TestDataRange(i).LinkLossBtoA.Range.Item(1, 1).address
                bandEnd = TestDataRange(i).LinkLossBtoA.Range.Item(m_NumDataRows, 1).address
            Case Else
                bandStart = TestDataRange(i).LinkLossAverage.Range.Item(1, 1).address
                bandEnd = TestDataRange(i).LinkLossAverage.Range.Item(m_NumDataRows, 1).address
        End Select

        GetMinMaxString = bandStart & ":" & bandEnd
    End Function

    ''' <summary>
    ''' Writes the min and max formulas for both slots over the direction's loss column. It then
    ''' links both fibre index cells of each data row to the live-data sheet. Fibre k reads
    ''' live-data row DataRows + (k-1)*NumOfWavelength, the first row of that fibre's wavelength
    ''' group. Example: DataRows 10 with 2 wavelengths gives rows 10, 12 and 14.
    ''' </summary>
    Public Sub UpdateSummaryData()
        Dim DataCol As LorraTra.DataColumnsData
        Dim DataRows As Integer
        Dim RowIndex As Integer
        Dim iRow As Integer
        Dim SourceSheet As String

        ' DataRows receives the first live-data data row, and DataCol the column values that are
        ' passed to MakeCell.
        ThisWorkbook.GetLiveDataDataLayout(DataRows, DataCol)

        ' f(5) supplies the function name for each min cell and f(6) for each max cell. Each call
        ' wraps the range text from GetMinMaxString.
        MinAveLoss1.Value = "=" & ThisWorkbook.f(5) & "(" & GetMinMaxString(0) & ")"
        MaxAveLoss1.Value = "=" & ThisWorkbook.f(6) & "(" & GetMinMaxString(0) & ")"
        MinAveLoss2.Value = "=" & ThisWorkbook.f(5) & "(" & GetMinMaxString(1) & ")"
        MaxAveLoss2.Value = "=" & ThisWorkbook.f(6) & "(" & GetMinMaxString(1) & ")"

        SourceSheet = "='" & ThisWorkbook.m_sheets.SheetName(ThisWorkbook.KitsSheet.SheetId.LiveData) & "'!"
        Try
            ' The loop bound is m_NumDataRows, so UpdateSummaryDataRange must already have matched
            ' it to the fibre count.
            For RowIndex = 1 To m_NumDataRows
                iRow = DataRows + (RowIndex - 1) * ThisWorkbook.m_Settings.NumOfWavelength

                FibreIndex1.Range.Item(RowIndex, 1).Formula = SourceSheet & MakeCell(DataCol.FibreIndex1, iRow)
                FibreIndex2.Range.Item(RowIndex, 1).Formula = SourceSheet & MakeCell(DataCol.FibreIndex2, iRow)
            Next
        Catch exErr As Exception
            LorraTra.General.GerrorMessenger(ModNum, 5, exErr.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Refreshes the test data of both slots: Wavelen1 goes to slot 0 (columns C to K) and Wavelen2
    ''' to slot 1 (L to T).
    ''' </summary>
    Public Sub UpdateTestData(ByVal Wavelen1 As Integer, ByVal Wavelen2 As Integer)
        Dim DataCol As LorraTra.DataColumnsData
        Dim DataRows As Integer

        Call ThisWorkbook.GetLiveDataDataLayout(DataRows, DataCol)

        Call UpdateSummaryData1(0, Wavelen1, DataRows, DataCol)
        Call UpdateSummaryData1(1, Wavelen2, DataRows, DataCol)
    End Sub

    ''' <summary>
    ''' Clears the nine columns of one slot and their fill. If the slot has a wavelength, it then
    ''' links each data row to the live-data cell for that fibre and wavelength, and colours the
    ''' filled columns with ColorKITSOutput. The units digit of TestDirections chooses the loss
    ''' columns and the tens digit chooses the return-loss columns.
    ''' </summary>
    Public Sub UpdateSummaryData1(ByVal iWave As Integer, ByVal Wavelen As Integer, _
    ByVal DataRow As Integer, ByVal DataColumns As LorraTra.DataColumnsData)
        Dim iRow As Integer
        Dim Index As Integer
        Dim iRows As Integer
        Dim DirTemp As Integer
        Dim SourceSheet As String

        ' ClearContents keeps each cell's format, so the fill is reset separately below.
        TestDataRange(iWave).ReferenceA.Range.ClearContents()
        TestDataRange(iWave).ReferenceB.Range.ClearContents()
        TestDataRange(iWave).PowerA.Range.ClearContents()
        TestDataRange(iWave).PowerB.Range.ClearContents()
        TestDataRange(iWave).LinkLossAtoB.Range.ClearContents()
        TestDataRange(iWave).LinkLossBtoA.Range.ClearContents()
        TestDataRange(iWave).LinkLossAverage.Range.ClearContents()
        TestDataRange(iWave).ReturnLossA.Range.ClearContents()
        TestDataRange(iWave).ReturnLossB.Range.ClearContents()

        TestDataRange(iWave).ReferenceA.Range.Interior.ColorIndex = Microsoft.Office.Interop.Excel.XlColorIndex.xlColorIndexNone
        TestDataRange(iWave).ReferenceB.Range.Interior.ColorIndex = Microsoft.Office.Interop.Excel.XlColorIndex.xlColorIndexNone
        TestDataRange(iWave).PowerA.Range.Interior.ColorIndex = Microsoft.Office.Interop.Excel.XlColorIndex.xlColorIndexNone
        TestDataRange(iWave).PowerB.Range.Interior.ColorIndex = Microsoft.Office.Interop.Excel.XlColorIndex.xlColorIndexNone
        TestDataRange(iWave).LinkLossAtoB.Range.Interior.ColorIndex = Microsoft.Office.Interop.Excel.XlColorIndex.xlColorIndexNone
        TestDataRange(iWave).LinkLossBtoA.Range.Interior.ColorIndex = Microsoft.Office.Interop.Excel.XlColorIndex.xlColorIndexNone
        TestDataRange(iWave).LinkLossAverage.Range.Interior.ColorIndex = Microsoft.Office.Interop.Excel.XlColorIndex.xlColorIndexNone
        TestDataRange(iWave).ReturnLossA.Range.Interior.ColorIndex = Microsoft.Office.Interop.Excel.XlColorIndex.xlColorIndexNone
        TestDataRange(iWave).ReturnLossB.Range.Interior.ColorIndex = Microsoft.Office.Interop.Excel.XlColorIndex.xlColorIndexNone

        ' Clearing comes first, so a slot whose wavelength is at or above NumOfWavelength is left
        ' blank and uncoloured.
        If Wavelen >= ThisWorkbook.m_Settings.NumOfWavelength Then Exit Sub

        ' Units digit 0 or 3 fills all seven loss-side columns. Digit 1 fills only the A-to-B set
        ' (ReferenceA, PowerB, LinkLossAtoB) and digit 2 only the B-to-A set (ReferenceB, PowerA,
        ' LinkLossBtoA). Any other digit fills none of them.
        DirTemp = ThisWorkbook.m_Settings.TestDirections Mod 10
        If DirTemp = 3 Then DirTemp = 0

        ' Tens digit 1 fills ReturnLossA, 2 fills ReturnLossB, 3 fills both, and any other value
        ' fills neither. Example: TestDirections 31 gives the A-to-B loss columns plus both
        ' return-loss columns.
        iRows = ThisWorkbook.m_Settings.TestDirections \ 10
        ThisWorkbook.GetLiveDataDataLayout(DataRow, DataColumns)
        SourceSheet = "='" & ThisWorkbook.m_sheets.SheetName(ThisWorkbook.KitsSheet.SheetId.LiveData) & "'!"

        Try
            Select Case DirTemp
                Case 0

                    For Index = 1 To m_NumDataRows
                        ' Live-data rows are grouped by fibre, one row per wavelength, so the
                        ' source row is DataRow + (Index-1)*NumOfWavelength + Wavelen. Example:
                        ' DataRow 10, 2 wavelengths, fibre 3 and Wavelen 1 give row 15.
                        iRow = DataRow + (Index - 1) * ThisWorkbook.m_Settings.NumOfWavelength

                        ' Assigning a string that starts with = to Value makes Excel store it as a
                        ' formula.
                        TestDataRange(iWave).ReferenceA.Range.Item(Index, 1).Value = SourceSheet & MakeCell(DataColumns.ReferenceA, iRow + Wavelen)
                        TestDataRange(iWave).ReferenceB.Range.Item(Index, 1).Value = SourceSheet & MakeCell(DataColumns.ReferenceB, iRow + Wavelen)
                        TestDataRange(iWave).PowerA.Range.Item(Index, 1).Value = SourceSheet & MakeCell(DataColumns.PowerA, iRow + Wavelen)
                        TestDataRange(iWave).PowerB.Range.Item(Index, 1).Value = SourceSheet & MakeCell(DataColumns.PowerB, iRow + Wavelen)
                        TestDataRange(iWave).LinkLossAtoB.Range.Item(Index, 1).Value = SourceSheet & MakeCell(DataColumns.LinkLossAtoB, iRow + Wavelen)
                        TestDataRange(iWave).LinkLossBtoA.Range.Item(Index, 1).Value = SourceSheet & MakeCell(DataColumns.LinkLossBtoA, iRow + Wavelen)
                        TestDataRange(iWave).LinkLossAverage.Range.Item(Index, 1).Value = SourceSheet & MakeCell(DataColumns.LinkLossAverage, iRow + Wavelen)
                    Next
                Case 1
                    For Index = 1 To m_NumDataRows
                        iRow = DataRow + (Index - 1) * ThisWorkbook.m_Settings.NumOfWavelength
                        TestDataRange(iWave).ReferenceA.Range.Item(Index, 1).Value = SourceSheet & MakeCell(DataColumns.ReferenceA, iRow + Wavelen)
                        TestDataRange(iWave).PowerB.Range.Item(Index, 1).Value = SourceSheet & MakeCell(DataColumns.PowerB, iRow + Wavelen)
                        TestDataRange(iWave).LinkLossAtoB.Range.Item(Index, 1).Value = SourceSheet & MakeCell(DataColumns.LinkLossAtoB, iRow + Wavelen)
                    Next
                Case 2
                    For Index = 1 To m_NumDataRows
                        iRow = DataRow + (Index - 1) * ThisWorkbook.m_Settings.NumOfWavelength
                        TestDataRange(iWave).ReferenceB.Range.Item(Index, 1).Value = SourceSheet & MakeCell(DataColumns.ReferenceB, iRow + Wavelen)
                        TestDataRange(iWave).PowerA.Range.Item(Index, 1).Value = SourceSheet & MakeCell(DataColumns.PowerA, iRow + Wavelen)
                        TestDataRange(iWave).LinkLossBtoA.Range.Item(Index, 1).Value = SourceSheet & MakeCell(DataColumns.LinkLossBtoA, iRow + Wavelen)
                    Next
            End Select

            ' The return-loss links use the same source row as the loss links.
            Select Case iRows
                Case 1
                    For Index = 1 To m_NumDataRows
                        iRow = DataRow + (Index - 1) * ThisWorkbook.m_Settings.NumOfWavelength
                        TestDataRange(iWave).ReturnLossA.Range.Item(Index, 1).Value = SourceSheet & MakeCell(DataColumns.ReturnLossA, iRow + Wavelen)
                    Next
                Case 2
                    For Index = 1 To m_NumDataRows
                        iRow = DataRow + (Index - 1) * ThisWorkbook.m_Settings.NumOfWavelength
                        TestDataRange(iWave).ReturnLossB.Range.Item(Index, 1).Value = SourceSheet & MakeCell(DataColumns.ReturnLossB, iRow + Wavelen)
                    Next
                Case 3
                    For Index = 1 To m_NumDataRows
                        iRow = DataRow + (Index - 1) * ThisWorkbook.m_Settings.NumOfWavelength
                        TestDataRange(iWave).ReturnLossA.Range.Item(Index, 1).Value = SourceSheet & MakeCell(DataColumns.ReturnLossA, iRow + Wavelen)
                        TestDataRange(iWave).ReturnLossB.Range.Item(Index, 1).Value = SourceSheet & MakeCell(DataColumns.ReturnLossB, iRow + Wavelen)
                    Next
            End Select

            ' The colours match exactly the columns filled above, so the fill marks which cells
            ' carry live-data links.
            Select Case DirTemp
                Case 0
                    TestDataRange(iWave).ReferenceA.Range.Interior.ColorIndex = DataColumns.ColorKITSOutput
                    TestDataRange(iWave).ReferenceB.Range.Interior.ColorIndex = DataColumns.ColorKITSOutput
                    TestDataRange(iWave).LinkLossAtoB.Range.Interior.ColorIndex = DataColumns.ColorKITSOutput
                    TestDataRange(iWave).PowerA.Range.Interior.ColorIndex = DataColumns.ColorKITSOutput
                    TestDataRange(iWave).PowerB.Range.Interior.ColorIndex = DataColumns.ColorKITSOutput
                    TestDataRange(iWave).LinkLossBtoA.Range.Interior.ColorIndex = DataColumns.ColorKITSOutput
                    TestDataRange(iWave).LinkLossAverage.Range.Interior.ColorIndex = DataColumns.ColorKITSOutput
                Case 1
                    TestDataRange(iWave).ReferenceA.Range.Interior.ColorIndex = DataColumns.ColorKITSOutput
                    TestDataRange(iWave).PowerB.Range.Interior.ColorIndex = DataColumns.ColorKITSOutput
                    TestDataRange(iWave).LinkLossAtoB.Range.Interior.ColorIndex = DataColumns.ColorKITSOutput
                Case 2
                    TestDataRange(iWave).ReferenceB.Range.Interior.ColorIndex = DataColumns.ColorKITSOutput
                    TestDataRange(iWave).PowerA.Range.Interior.ColorIndex = DataColumns.ColorKITSOutput
                    TestDataRange(iWave).LinkLossBtoA.Range.Interior.ColorIndex = DataColumns.ColorKITSOutput
            End Select

            Select Case iRows
                Case 1
                    TestDataRange(iWave).ReturnLossA.Range.Interior.ColorIndex = DataColumns.ColorKITSOutput
                Case 2
                    TestDataRange(iWave).ReturnLossB.Range.Interior.ColorIndex = DataColumns.ColorKITSOutput
                Case 3
                    TestDataRange(iWave).ReturnLossA.Range.Interior.ColorIndex = DataColumns.ColorKITSOutput
                    TestDataRange(iWave).ReturnLossB.Range.Interior.ColorIndex = DataColumns.ColorKITSOutput
            End Select
        Catch exErr As Exception
            LorraTra.General.GerrorMessenger(ModNum, 6, exErr.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the pass/fail formula and the margin formula in the first data row of columns U and
    ''' V, then copies each down to the other data rows. Each pasted copy relies on Excel's usual
    ''' reference adjustment to point at its own row. When the units digit of TestDirections is
    ''' above 3, both columns are left untouched.
    ''' </summary>
    Public Sub UpdatePassFailFormula(ByVal Wavelen1 As Integer, ByVal Wavelen2 As Integer)
        Dim TestDirsTemp As Integer
        Dim iRows As Integer
        Dim ALBCell As String
        Dim LimitCell As String
        Dim BtoACell As String
        Dim FirstLimitFormulaCell As String
        Dim FirstCons As String
        Dim TempStr As String = ""
        Dim PassFailResult As String

        LimitCell = ""
        TestDirsTemp = ThisWorkbook.m_Settings.TestDirections Mod 10
        If TestDirsTemp > 3 Then
            Exit Sub
        ElseIf TestDirsTemp = 3 Then
            TestDirsTemp = 0
        End If
        iRows = ThisWorkbook.m_Settings.TestDirections \ 10

        ' Tail shared by all three direction branches. It closes the inner call with the pass and
        ' fail texts, then adds the empty-text argument and closes the outer call. The result has
        ' the shape f(1)(<non-empty tests>, f(1)(<limit tests>, pass text, fail text), empty
        ' text).
        PassFailResult = ThisWorkbook.f.xlArgDelim & ThisWorkbook.f.xlQuot & LorraTra.General.KITSMsg.GetString("xlPASS.Text") & ThisWorkbook.f.xlQuot & _
                         ThisWorkbook.f.xlArgDelim & ThisWorkbook.f.xlQuot & LorraTra.General.KITSMsg.GetString("xlFAIL.Text") & ThisWorkbook.f.xlQuot & ")" & _
                         ThisWorkbook.f.xlArgDelim & ThisWorkbook.f.xlEmpty & ")"
        ' TempStr collects the non-empty tests and FirstCons the limit tests, each inside an f(2)
        ' call. Slot 0's terms are followed by a delimiter when slot 1 is also present, and by a
        ' closing bracket otherwise. At least one of Wavelen1 and Wavelen2 must be below
        ' NumOfWavelength for both lists to be closed.
        TempStr = ThisWorkbook.f(2) & "("
        FirstCons = ThisWorkbook.f(2) & "("

        ' For both directions, the A-to-B, B-to-A and average losses must each be at or below the
        ' slot's limit cell. Any return-loss terms from ORLCon and ORLChk are added to the same
        ' lists.
        If TestDirsTemp = 0 Then
            If Wavelen1 < ThisWorkbook.m_Settings.NumOfWavelength Then
                ALBCell = FilterRow(TestDataRange(0).LinkLossAtoB.Range.Item(1, 1).address)
                BtoACell = FilterRow(TestDataRange(0).LinkLossBtoA.Range.Item(1, 1).address)
                LimitCell = FilterRow(TestDataRange(0).LinkLossAverage.Range.Item(1, 1).address)
                ' The limit is the first cell of the slot's LimitFormula range, the same for every
                ' data row.
                FirstLimitFormulaCell = General.FirstCellAddress(PassFailParas(0).LimitFormula.Address())
                TempStr = TempStr & ALBCell & "<>" & ThisWorkbook.f.xlEmpty & ThisWorkbook.f.xlArgDelim & BtoACell & "<>" & ThisWorkbook.f.xlEmpty & ThisWorkbook.f.xlArgDelim & LimitCell & "<>" & ThisWorkbook.f.xlEmpty & ORLCon(iRows, ThisWorkbook.f.xlEmpty, 0)
                FirstCons = FirstCons & ALBCell & "<=" & FirstLimitFormulaCell & ThisWorkbook.f.xlArgDelim & _
                                        BtoACell & "<=" & FirstLimitFormulaCell & ThisWorkbook.f.xlArgDelim & _
                                        LimitCell & "<=" & FirstLimitFormulaCell & ORLChk(iRows, 0)
                If Wavelen2 < ThisWorkbook.m_Settings.NumOfWavelength Then
                    TempStr = TempStr & ThisWorkbook.f.xlArgDelim
                    FirstCons = FirstCons & ThisWorkbook.f.xlArgDelim
                Else
                    TempStr = TempStr & ")"
                    FirstCons = FirstCons & ")"
                End If
            End If
            If Wavelen2 < ThisWorkbook.m_Settings.NumOfWavelength Then
                ALBCell = FilterRow(TestDataRange(1).LinkLossAtoB.Range.Item(1, 1).address)
                BtoACell = FilterRow(TestDataRange(1).LinkLossBtoA.Range.Item(1, 1).address)
                LimitCell = FilterRow(TestDataRange(1).LinkLossAverage.Range.Item(1, 1).address)
                FirstLimitFormulaCell = General.FirstCellAddress(PassFailParas(1).LimitFormula.Address())
                TempStr = TempStr & ALBCell & "<>" & ThisWorkbook.f.xlEmpty & ThisWorkbook.f.xlArgDelim & BtoACell & "<>" & ThisWorkbook.f.xlEmpty & ThisWorkbook.f.xlArgDelim & LimitCell & "<>" & ThisWorkbook.f.xlEmpty & ORLCon(iRows, ThisWorkbook.f.xlEmpty, 1)
                FirstCons = FirstCons & ALBCell & "<=" & FirstLimitFormulaCell & ThisWorkbook.f.xlArgDelim & _
                                        BtoACell & "<=" & FirstLimitFormulaCell & ThisWorkbook.f.xlArgDelim & _
                                        LimitCell & "<=" & FirstLimitFormulaCell & ORLChk(iRows, 1)
                TempStr = TempStr & ")"
                FirstCons = FirstCons & ")"
            End If

            ' Written into the first data row only; the copy-down below fills the rest.
            PassFailTest.Range.Item(1, 1).Formula = "=" & ThisWorkbook.f(1) & "(" & TempStr & ThisWorkbook.f.xlArgDelim & ThisWorkbook.f(1) & "(" & _
                        FirstCons & PassFailResult

        ElseIf TestDirsTemp = 1 Then
            ' Direction 1 tests only the A-to-B column; direction 2 below tests only the B-to-A
            ' column. The bracket and delimiter rules are the same as for both directions.
            If Wavelen1 < ThisWorkbook.m_Settings.NumOfWavelength Then
                ALBCell = FilterRow(TestDataRange(0).LinkLossAtoB.Range.Item(1, 1).address)
                FirstLimitFormulaCell = General.FirstCellAddress(PassFailParas(0).LimitFormula.Address())
                TempStr = TempStr & ALBCell & "<>" & ThisWorkbook.f.xlEmpty & ORLCon(iRows, ThisWorkbook.f.xlEmpty, 0)
                FirstCons = FirstCons & ALBCell & "<=" & FirstLimitFormulaCell & ORLChk(iRows, 0)

                If Wavelen2 < ThisWorkbook.m_Settings.NumOfWavelength Then
                    TempStr = TempStr & ThisWorkbook.f.xlArgDelim
                    FirstCons = FirstCons & ThisWorkbook.f.xlArgDelim
                Else
                    TempStr = TempStr & ")"
                    FirstCons = FirstCons & ")"
                End If
            End If
            If Wavelen2 < ThisWorkbook.m_Settings.NumOfWavelength Then
                ALBCell = FilterRow(TestDataRange(1).LinkLossAtoB.Range.Item(1, 1).address)
                FirstLimitFormulaCell = General.FirstCellAddress(PassFailParas(1).LimitFormula.Address())
                TempStr = TempStr & ALBCell & "<>" & ThisWorkbook.f.xlEmpty & ORLCon(iRows, ThisWorkbook.f.xlEmpty, 1)
                FirstCons = FirstCons & ALBCell & "<=" & FirstLimitFormulaCell & ORLChk(iRows, 1)
                TempStr = TempStr & ")"
                FirstCons = FirstCons & ")"
            End If
            PassFailTest.Range.Item(1, 1).Formula = "=" & ThisWorkbook.f(1) & "(" & TempStr & ThisWorkbook.f.xlArgDelim & ThisWorkbook.f(1) & "(" & _
                        FirstCons & PassFailResult
        ElseIf TestDirsTemp = 2 Then
            If Wavelen1 < ThisWorkbook.m_Settings.NumOfWavelength Then
                BtoACell = FilterRow(TestDataRange(0).LinkLossBtoA.Range.Item(1, 1).address)
                FirstLimitFormulaCell = General.FirstCellAddress(PassFailParas(0).LimitFormula.Address())
                TempStr = TempStr & BtoACell & "<>" & ThisWorkbook.f.xlEmpty & ORLCon(iRows, ThisWorkbook.f.xlEmpty, 0)
                FirstCons = FirstCons & BtoACell & "<=" & FirstLimitFormulaCell & ORLChk(iRows, 0)
                If Wavelen2 < ThisWorkbook.m_Settings.NumOfWavelength Then
                    TempStr = TempStr & ThisWorkbook.f.xlArgDelim
                    FirstCons = FirstCons & ThisWorkbook.f.xlArgDelim
                Else
                    TempStr = TempStr & ")"
                    FirstCons = FirstCons & ")"
                End If
            End If
            If Wavelen2 < ThisWorkbook.m_Settings.NumOfWavelength Then
                BtoACell = FilterRow(TestDataRange(1).LinkLossBtoA.Range.Item(1, 1).address)
                FirstLimitFormulaCell = General.FirstCellAddress(PassFailParas(1).LimitFormula.Address())
                TempStr = TempStr & BtoACell & "<>" & ThisWorkbook.f.xlEmpty & ORLCon(iRows, ThisWorkbook.f.xlEmpty, 1)
                FirstCons = FirstCons & BtoACell & "<=" & FirstLimitFormulaCell & ORLChk(iRows, 1)
                TempStr = TempStr & ")"
                FirstCons = FirstCons & ")"
            End If
            PassFailTest.Range.Item(1, 1).Formula = "=" & ThisWorkbook.f(1) & "(" & TempStr & ThisWorkbook.f.xlArgDelim & ThisWorkbook.f(1) & "(" & _
                        FirstCons & PassFailResult
        End If

        ' With a single data row, the first-row formula already covers the whole column.
        If m_NumDataRows > 1 Then
            m_LTSheet.Range(PassFailTest.Range(1, 1), PassFailTest.Range(1, 1)).Copy()
            m_LTSheet.Range(PassFailTest.Range(2, 1), PassFailTest.Range(m_NumDataRows, 1)) _
                    .PasteSpecial()
        End If

        '*** PassFail Margin
        FirstCons = ThisWorkbook.f(5) & "("
        ' The margin list holds, for each present slot, the limit minus each tested loss, plus
        ' each return loss minus the ORL limit, all inside one f(5) call. Each difference is
        ' non-negative when the matching pass/fail check holds. Example: limit 3.0 and loss 2.2
        ' give 0.8, and a return loss of 45 against an ORL of 40 gives 5.
        If Wavelen1 < ThisWorkbook.m_Settings.NumOfWavelength Then
            FirstLimitFormulaCell = General.FirstCellAddress(PassFailParas(0).LimitFormula.Address())
            If TestDirsTemp = 0 Then
                ALBCell = FilterRow(TestDataRange(0).LinkLossAtoB.Range.Item(1, 1).address)
                BtoACell = FilterRow(TestDataRange(0).LinkLossBtoA.Range.Item(1, 1).address)
                LimitCell = FilterRow(TestDataRange(0).LinkLossAverage.Range.Item(1, 1).address)
                FirstCons = FirstCons & FirstLimitFormulaCell & "-" & ALBCell & ThisWorkbook.f.xlArgDelim & _
                                    FirstLimitFormulaCell & "-" & BtoACell & ThisWorkbook.f.xlArgDelim & _
                                    FirstLimitFormulaCell & "-" & LimitCell
            ElseIf TestDirsTemp = 1 Then
                ALBCell = FilterRow(TestDataRange(0).LinkLossAtoB.Range.Item(1, 1).address)
                FirstCons = FirstCons & FirstLimitFormulaCell & "-" & ALBCell
            ElseIf TestDirsTemp = 2 Then
                BtoACell = FilterRow(TestDataRange(0).LinkLossBtoA.Range.Item(1, 1).address)
                FirstCons = FirstCons & FirstLimitFormulaCell & "-" & BtoACell
            End If
            FirstCons = FirstCons & ORLLimit(iRows, 0)
            If Wavelen2 < ThisWorkbook.m_Settings.NumOfWavelength Then
                FirstCons = FirstCons & ThisWorkbook.f.xlArgDelim
            Else
                FirstCons = FirstCons & ")"
            End If
        End If
        If Wavelen2 < ThisWorkbook.m_Settings.NumOfWavelength Then
            FirstLimitFormulaCell = General.FirstCellAddress(PassFailParas(1).LimitFormula.Address())
            If TestDirsTemp = 0 Then
                ALBCell = FilterRow(TestDataRange(1).LinkLossAtoB.Range.Item(1, 1).address)
                BtoACell = FilterRow(TestDataRange(1).LinkLossBtoA.Range.Item(1, 1).address)
                LimitCell = FilterRow(TestDataRange(1).LinkLossAverage.Range.Item(1, 1).address)
                FirstCons = FirstCons & FirstLimitFormulaCell & "-" & ALBCell & ThisWorkbook.f.xlArgDelim & _
                                    FirstLimitFormulaCell & "-" & BtoACell & ThisWorkbook.f.xlArgDelim & _
                                    FirstLimitFormulaCell & "-" & LimitCell
            ElseIf TestDirsTemp = 1 Then
                ALBCell = FilterRow(TestDataRange(1).LinkLossAtoB.Range.Item(1, 1).address)
                FirstCons = FirstCons & FirstLimitFormulaCell & "-" & ALBCell
            ElseIf TestDirsTemp = 2 Then
                BtoACell = FilterRow(TestDataRange(1).LinkLossBtoA.Range.Item(1, 1).address)
                FirstCons = FirstCons & FirstLimitFormulaCell & "-" & BtoACell
            End If
            FirstCons = FirstCons & ORLLimit(iRows, 1)
            FirstCons = FirstCons & ")"
        End If
        ' The margin list is the second argument of an f(1) call. Its first argument compares this
        ' row's pass/fail cell with the pass text, and its third is the empty text.
        PassMargin.Range.Item(1, 1).Formula = "=" & ThisWorkbook.f(1) & "(" & General.FilterRow(PassFailTest.Range.Item(1, 1).address) & "=" & _
                                            ThisWorkbook.f.xlQuot & LorraTra.General.KITSMsg.GetString("xlPASS.Text") & ThisWorkbook.f.xlQuot & ThisWorkbook.f.xlArgDelim & _
                                            FirstCons & ThisWorkbook.f.xlArgDelim & ThisWorkbook.f.xlEmpty & ")"

        If m_NumDataRows > 1 Then
            m_LTSheet.Range(PassMargin.Range(1, 1), PassMargin.Range(1, 1)).Copy()
            m_LTSheet.Range(PassMargin.Range(2, 1), PassMargin.Range(m_NumDataRows, 1)).PasteSpecial()
            PassMargin.Range.Item(1, 1).Select()
        End If

    End Sub


    ''' <summary>
    ''' Builds the return-loss non-empty terms for ORLDir 1 (A), 2 (B) or 3 (both). Each term starts
    ''' with a delimiter, so it can follow the loss terms directly. Example: ORLDir 3 gives
    ''' &lt;delim&gt;RLA&lt;&gt;str0&lt;delim&gt;RLB&lt;&gt;str0, while ORLDir 0 or anything above 3
    ''' gives an empty string.
    ''' </summary>
    Private Function ORLCon(ByVal ORLDir As Integer, ByVal str0 As String, ByVal iWave As Integer) As String
        Dim TempStr1 As String

        ORLCon = ""
        If ORLDir < 1 Or ORLDir > 3 Then
            Exit Function
        End If
        TempStr1 = ""
        If (ORLDir = 1) Or (ORLDir = 3) Then
            TempStr1 = TempStr1 & ThisWorkbook.f.xlArgDelim & FilterRow(TestDataRange(iWave).ReturnLossA.Range.Item(1, 1).address) & "<>" & str0
        End If
        If (ORLDir = 2) Or (ORLDir = 3) Then
            TempStr1 = TempStr1 & ThisWorkbook.f.xlArgDelim & FilterRow(TestDataRange(iWave).ReturnLossB.Range.Item(1, 1).address) & "<>" & str0
        End If
        ORLCon = TempStr1
    End Function

    ''' <summary>
    ''' Same shape as ORLCon, but each return-loss cell must be at or above the slot's ORL cell on
    ''' row 26 of its pass/fail block.
    ''' </summary>
    Private Function ORLChk(ByVal ORLDir As Integer, ByVal iWave As Integer) As String
        Dim TempStr1 As String
        Dim LimitCell As String

        ORLChk = ""
        If ORLDir < 1 Or ORLDir > 3 Then
            Exit Function
        End If
        TempStr1 = ""
        LimitCell = General.FirstCellAddress(PassFailParas(iWave).ORLFormula.Address())
        If (ORLDir = 1) Or (ORLDir = 3) Then
            TempStr1 = TempStr1 & ThisWorkbook.f.xlArgDelim & FilterRow(TestDataRange(iWave).ReturnLossA.Range.Item(1, 1).address) & ">=" & LimitCell
        End If
        If (ORLDir = 2) Or (ORLDir = 3) Then
            TempStr1 = TempStr1 & ThisWorkbook.f.xlArgDelim & FilterRow(TestDataRange(iWave).ReturnLossB.Range.Item(1, 1).address) & ">=" & LimitCell
        End If
        ORLChk = TempStr1
    End Function

    ''' <summary>
    ''' Margin terms are the return loss minus the ORL cell. A return loss that passes ORLChk
    ''' therefore gives a non-negative value, like the loss margins.
    ''' </summary>
    Private Function ORLLimit(ByVal ORLDir As Integer, ByVal iWave As Integer) As String
        Dim TempStr1 As String
        Dim LimitCell As String

        ORLLimit = ""
        If ORLDir < 1 Or ORLDir > 3 Then
            Exit Function
        End If
        TempStr1 = ""
        LimitCell = General.FirstCellAddress(PassFailParas(iWave).ORLFormula.Address())
        If (ORLDir = 1) Or (ORLDir = 3) Then
            TempStr1 = TempStr1 & ThisWorkbook.f.xlArgDelim & FilterRow(TestDataRange(iWave).ReturnLossA.Range.Item(1, 1).address) & "-" & LimitCell
        End If
        If (ORLDir = 2) Or (ORLDir = 3) Then
            TempStr1 = TempStr1 & ThisWorkbook.f.xlArgDelim & FilterRow(TestDataRange(iWave).ReturnLossB.Range.Item(1, 1).address) & "-" & LimitCell
        End If
        ORLLimit = TempStr1
    End Function

    ''' <summary>
    ''' Classifies an edited range as a slot 0 or slot 1 pass/fail Wavelength cell, as any bound job
    ''' or terminal cell, or as 0 when none match. The checks run in order and the first overlap
    ''' wins, so a range that touches both a slot cell and a job cell reports the slot. An exception
    ''' leaves the value set so far, which is 0 unless a branch already matched.
    ''' </summary>
    Function CellTypeCheck(ByVal Target As Microsoft.Office.Interop.Excel.Range) As SelvaRo.LTCell
        CellTypeCheck = 0
        Try
            ' Intersect returns Nothing when the ranges do not overlap. mParaRangeArea holds only
            ' the Wavelength cells, so the other cells of the pass/fail blocks give no match.
            If Not KitsApplication.Intersect(Target, mParaRangeArea(0)) Is Nothing Then
                CellTypeCheck = LTCell.PassFailPara1
            ElseIf Not KitsApplication.Intersect(Target, mParaRangeArea(1)) Is Nothing Then
                CellTypeCheck = LTCell.PassFailPara2
            ElseIf Not KitsApplication.Intersect(Target, JobDetailCells.JobNo) Is Nothing Then
                CellTypeCheck = LTCell.JobDetailCell
            ElseIf Not KitsApplication.Intersect(Target, JobDetailCells.Project) Is Nothing Then
                CellTypeCheck = LTCell.JobDetailCell
            ElseIf Not KitsApplication.Intersect(Target, JobDetailCells.TestDate) Is Nothing Then
                CellTypeCheck = LTCell.JobDetailCell
            ElseIf Not KitsApplication.Intersect(Target, JobDetailCells.Subject) Is Nothing Then
                CellTypeCheck = LTCell.JobDetailCell
            ElseIf Not KitsApplication.Intersect(Target, JobDetailCells.Stage) Is Nothing Then
                CellTypeCheck = LTCell.JobDetailCell
            ElseIf Not KitsApplication.Intersect(Target, JobDetailCells.ReportNo) Is Nothing Then
                CellTypeCheck = LTCell.JobDetailCell
            ElseIf Not KitsApplication.Intersect(Target, JobDetailCells.Section) Is Nothing Then
                CellTypeCheck = LTCell.JobDetailCell
            ElseIf Not KitsApplication.Intersect(Target, JobDetailCells.Duct) Is Nothing Then
                CellTypeCheck = LTCell.JobDetailCell
            ElseIf Not KitsApplication.Intersect(Target, JobDetailCells.ChannLink) Is Nothing Then
                CellTypeCheck = LTCell.JobDetailCell
            ElseIf Not KitsApplication.Intersect(Target, JobDetailCells.CircuitID) Is Nothing Then
                CellTypeCheck = LTCell.JobDetailCell
            ElseIf Not KitsApplication.Intersect(Target, JobDetailCells.Cable) Is Nothing Then
                CellTypeCheck = LTCell.JobDetailCell
            ElseIf Not KitsApplication.Intersect(Target, JobDetailCells.DrawingNo) Is Nothing Then
                CellTypeCheck = LTCell.JobDetailCell
            ElseIf Not KitsApplication.Intersect(Target, JobDetailCells.Route) Is Nothing Then
                CellTypeCheck = LTCell.JobDetailCell
            ElseIf Not KitsApplication.Intersect(Target, JobDetailCells.Sheath) Is Nothing Then
                CellTypeCheck = LTCell.JobDetailCell
            ElseIf Not KitsApplication.Intersect(Target, JobDetailCells.Other) Is Nothing Then
                CellTypeCheck = LTCell.JobDetailCell
            ElseIf Not KitsApplication.Intersect(Target, JobDetailCells.TerminalA.TerminalName) Is Nothing Then
                CellTypeCheck = LTCell.JobDetailCell
            ElseIf Not KitsApplication.Intersect(Target, JobDetailCells.TerminalA.SheathID) Is Nothing Then
                CellTypeCheck = LTCell.JobDetailCell
            ElseIf Not KitsApplication.Intersect(Target, JobDetailCells.TerminalA.SourceSN) Is Nothing Then
                CellTypeCheck = LTCell.JobDetailCell
            ElseIf Not KitsApplication.Intersect(Target, JobDetailCells.TerminalA.MeterSN) Is Nothing Then
                CellTypeCheck = LTCell.JobDetailCell
            ElseIf Not KitsApplication.Intersect(Target, JobDetailCells.TerminalA.OperatorName) Is Nothing Then
                CellTypeCheck = LTCell.JobDetailCell
            ElseIf Not KitsApplication.Intersect(Target, JobDetailCells.TerminalB.TerminalName) Is Nothing Then
                CellTypeCheck = LTCell.JobDetailCell
            ElseIf Not KitsApplication.Intersect(Target, JobDetailCells.TerminalB.SheathID) Is Nothing Then
                CellTypeCheck = LTCell.JobDetailCell
            ElseIf Not KitsApplication.Intersect(Target, JobDetailCells.TerminalB.SourceSN) Is Nothing Then
                CellTypeCheck = LTCell.JobDetailCell
            ElseIf Not KitsApplication.Intersect(Target, JobDetailCells.TerminalB.MeterSN) Is Nothing Then
                CellTypeCheck = LTCell.JobDetailCell
            ElseIf Not KitsApplication.Intersect(Target, JobDetailCells.TerminalB.OperatorName) Is Nothing Then
                CellTypeCheck = LTCell.JobDetailCell
            End If
        Catch exErr As System.Exception
        End Try
    End Function

    ''' <summary>
    ''' Creates the column wrappers that UpdateSummaryDataRange later binds to ranges, and restores
    ''' the data row count. The job, cable and pass/fail ranges stay unset until LTInitialise runs.
    ''' </summary>
    Public Sub New(ByVal ws As Microsoft.Office.Interop.Excel.Worksheet)
        m_LTSheet = ws

        FibreIndex1 = New LorraTra.LiveDataDataColumn
        FibreIndex2 = New LorraTra.LiveDataDataColumn
        PassFailTest = New LorraTra.LiveDataDataColumn
        PassMargin = New LorraTra.LiveDataDataColumn
        Dim Index As Integer

        ' Fills the nine column wrappers of both slots.
        For Index = 0 To 1
            TestDataRange(Index).ReferenceA = New LorraTra.LiveDataDataColumn
            TestDataRange(Index).ReferenceB = New LorraTra.LiveDataDataColumn
            TestDataRange(Index).PowerA = New LorraTra.LiveDataDataColumn
            TestDataRange(Index).PowerB = New LorraTra.LiveDataDataColumn
            TestDataRange(Index).LinkLossAtoB = New LorraTra.LiveDataDataColumn
            TestDataRange(Index).LinkLossBtoA = New LorraTra.LiveDataDataColumn
            TestDataRange(Index).LinkLossAverage = New LorraTra.LiveDataDataColumn
            TestDataRange(Index).ReturnLossA = New LorraTra.LiveDataDataColumn
            TestDataRange(Index).ReturnLossB = New LorraTra.LiveDataDataColumn
        Next

        ' A new workbook has only the template row. Otherwise the count comes from the hidden
        ' variable that UpdateSummaryDataRange writes, with 1 passed as the second argument.
        If ThisWorkbook.bIsNewKITS Then
            m_NumDataRows = 1
        Else
            m_NumDataRows = CInt(ThisWorkbook.m_hidden.GetVariable0("Loss Testing Data Rows", 1))
        End If

    End Sub
End Class
End Namespace
