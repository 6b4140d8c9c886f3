' Binds fixed cells and column blocks of one loss-testing worksheet to Range fields, and fills
' them with values or with formulas that point at the Live Data sheet. The constructor creates the
' column holders and restores the data-row count. LTInitialise binds the header and parameter
' cells. UpdateSummaryDataRange resizes the data rows to the fibre count and rebinds every column
' range to the rows now on the sheet. UpdateSummaryData, UpdateTestData and UpdatePassFailFormula
' then write formulas row by row, and CellTypeCheck classifies an edited cell against the bound
' ranges. All of these share m_NumDataRows, TestDataRange and PassFailParas, so the binding
' methods must run before the methods that write formulas.
Imports WelsaNix
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel

Namespace TaltaDor
''' <summary>
''' One instance wraps one worksheet passed to the constructor; every Range field below refers to
''' cells on that sheet, except the Live Data cells that the written formulas reference by sheet
''' name.
''' </summary>
Public Class LossTestingCells


#Region "Class Data and worksheet location constants"
    ''' <summary>
    ''' Passed as the first argument to every GerrorMessenger call in this class, each call adding
    ''' its own number from 1 to 6 for the failing step.
    ''' </summary>
    Private Const ModNum As Integer = 61

    ''' <summary>
    ''' Job details start on row 4 in columns D, L and AC; LTInitialise binds the cells below them
    ''' with Offset, so D5, L5, AC5 and AC6 are part of this block.
    ''' </summary>
    Private Const JobDetailsRow As Integer = 4

    Private Const JobColumn1 As String = "D"
    Private Const JobColumn2 As String = "L"
    Private Const JobColumn3 As String = "AC"

    ''' <summary>
    ''' Terminal A fields sit on row 9 and terminal B fields on row 10 (Offset(1)), in the six
    ''' columns below.
    ''' </summary>
    Private Const TerminalRow As Integer = 9

    Private Const TermColumn1 As String = "W"
    Private Const TermColumn2 As String = "Y"
    Private Const TermColumn3 As String = "AA"
    Private Const TermColumn4 As String = "AB"
    Private Const TermColumn5 As String = "AD"
    Private Const TermColumn6 As String = "AE"

    ''' <summary>
    ''' FibreCount, length, connectors and direction are R13 to R16; splices, devices and wavelength
    ''' count are AB14 to AB16, since AB13 itself is not bound.
    ''' </summary>
    Private Const CableDetailsRow As Integer = 13

    Private Const CableColumn1 As String = "R"
    Private Const CableColumn2 As String = "AB"

    ''' <summary>
    ''' Each wavelength block has nine cells, from offset 0 to 8 down from row 17, so it covers rows
    ''' 17 to 25 in column R for block 0 and in column AB for block 1.
    ''' </summary>
    Private Const PassFailFormulaRow As Integer = 17

    Private Const PassFailColumn1 As String = "R"
    Private Const PassFailColumn2 As String = "AB"

    ''' <summary>
    ''' UpdateSummaryDataRange binds the minimum and maximum cells at R26/R27 and AB26/AB27 from
    ''' this row, using the column letters directly.
    ''' </summary>
    Private Const StatAnalysisRow As Integer = 26

    Private Const SheetAveColumn1 As String = "R"
    Private Const SheetAveColumn2 As String = "AB"

    ''' <summary>
    ''' Header row of the data table; every column range starts one row below it, at row 30, which
    ''' matches m_DataRow.
    ''' </summary>
    Private Const TestDataRow As Integer = 29

    Private Const TestDataColumn1 As String = "A"
    Private Const TestDataColumn2 As String = "J"
    Private Const TestDataColumn3 As String = "T"
    Private Const TestDataColumn4 As String = "AD"

    ''' <summary>
    ''' LoadTestParameters writes a formula into M14 that shows the value of G12 on the Live Data
    ''' sheet.
    ''' </summary>
    Private Const LengthUnitCell As String = "M14"
    Private Const LengthUnitCellLD As String = "G12"
#End Region
    ' Object at the start of the Data table
    Const m_DataRow As Integer = 30

    ''' <summary>
    ''' The sheet every Range lookup in this class runs against; it is set once by the constructor.
    ''' </summary>
    Private m_LTSheet As Excel.Worksheet

    ''' <summary>
    ''' Job and terminal cells bound by LTInitialise, written by LoadLDJobDetails and tested by
    ''' CellTypeCheck.
    ''' </summary>
    Private JobDetailCells As JobDetailCellData
    Private FibreCount As Excel.Range
    Private FibreLengthPara As Excel.Range
    Private TotalSplices As Excel.Range
    Private NumConnectors As Excel.Range
    Private NumDevices As Excel.Range
    Private TestDirection As Excel.Range
    Private NumWavelengths As Excel.Range

    ''' <summary>
    ''' Index 0 is the block at column R and index 1 the block at AB; the declaration gives slots 0
    ''' to 2, and the shown code binds and reads only 0 and 1.
    ''' </summary>
    Private PassFailParas(2) As PassFailParaData
    ''' <summary>
    ''' Holds only the top Wavelength cell of each parameter block, so CellTypeCheck reports a
    ''' parameter block only when that single cell is touched.
    ''' </summary>
    Private mParaRangeArea(2) As Excel.Range

    ''' <summary>
    ''' Minimum and maximum cells for block 0 (R26, R27) and block 1 (AB26, AB27), filled with
    ''' formulas by UpdateSummaryData.
    ''' </summary>
    Private MinAveLoss1 As Excel.Range
    Private MaxAveLoss1 As Excel.Range
    Private MinAveLoss2 As Excel.Range
    Private MaxAveLoss2 As Excel.Range

    ' Live Data sheet rows in range
    Private FibreID1 As LiveDataDataColumn
    Private FibreID2 As LiveDataDataColumn
    Private FibreLength As LiveDataDataColumn
    Private NumberSplices As LiveDataDataColumn
    Private NumberConnectors As LiveDataDataColumn
    Private MemLocationA As LiveDataDataColumn
    Private MemLocationB As LiveDataDataColumn
    Private ID_TagA As LiveDataDataColumn
    Private ID_TagB As LiveDataDataColumn
    ''' <summary>
    ''' PassFailTest is column AD and PassMargin column AE, both on the same rows as the fibre
    ''' columns.
    ''' </summary>
    Private PassFailTest As LiveDataDataColumn
    Private PassMargin As LiveDataDataColumn

    ''' <summary>
    ''' Block 0 covers columns J to S and block 1 covers T to AC, ten columns each, in the order
    ''' FibreMaxLoss, ReferenceA, ReferenceB, PowerA, PowerB, LinkLossAtoB, LinkLossBtoA,
    ''' LinkLossAverage, ReturnLossA, ReturnLossB.
    ''' </summary>
    Private TestDataRange(2) As TestDataRangeData
    ''' <summary>
    ''' Number of data rows now on the sheet, starting at m_DataRow; every per-row loop runs from 1
    ''' to this value, and it is saved to the hidden variable "Loss Testing Data Rows" whenever it
    ''' changes.
    ''' </summary>
    Private m_NumDataRows As Integer

#Region "Initialisation routines"
    ' Load Live data Job Details
    Public Sub LoadLDJobDetails()
        ' Copies job information from ThisWorkbook.JobDetailInfo into the bound cells, so
        ' LTInitialise must already have bound JobDetailCells.
        JobDetailCells.JobNo.Value = ThisWorkbook.JobDetailInfo.JobNo
        JobDetailCells.Project.Value = ThisWorkbook.JobDetailInfo.Project
        JobDetailCells.Operator1.Value = ThisWorkbook.JobDetailInfo.Operator1
        JobDetailCells.Operator2.Value = ThisWorkbook.JobDetailInfo.Operator2
        JobDetailCells.TestDate.Value = ThisWorkbook.JobDetailInfo.TestDate
        JobDetailCells.ReportNo.Value = ThisWorkbook.JobDetailInfo.ReportNo
        JobDetailCells.ChannLink.Value = ThisWorkbook.JobDetailInfo.ChannLink

        ' Terminal names are also copied into m_Settings, so the settings match what this sheet
        ' shows.
        ThisWorkbook.m_Settings.TerminalA.TerminalName = ThisWorkbook.JobDetailInfo.TerminalA.TerminalName
        JobDetailCells.TerminalA1.TerminalName.Value = ThisWorkbook.JobDetailInfo.TerminalA.TerminalName
        JobDetailCells.TerminalA1.SourceType.Value = ThisWorkbook.JobDetailInfo.TerminalA.SourceType
        JobDetailCells.TerminalA1.SourceSN.Value = ThisWorkbook.JobDetailInfo.TerminalA.SourceSN
        JobDetailCells.TerminalA1.MeterType.Value = ThisWorkbook.JobDetailInfo.TerminalA.MeterType
        JobDetailCells.TerminalA1.MeterSN.Value = ThisWorkbook.JobDetailInfo.TerminalA.MeterSN
        JobDetailCells.TerminalA1.CalYN.Value = ThisWorkbook.JobDetailInfo.TerminalA.CalYN

        ThisWorkbook.m_Settings.TerminalB.TerminalName = ThisWorkbook.JobDetailInfo.TerminalB.TerminalName
        JobDetailCells.TerminalB1.TerminalName.Value = ThisWorkbook.JobDetailInfo.TerminalB.TerminalName
        JobDetailCells.TerminalB1.SourceType.Value = ThisWorkbook.JobDetailInfo.TerminalB.SourceType
        JobDetailCells.TerminalB1.SourceSN.Value = ThisWorkbook.JobDetailInfo.TerminalB.SourceSN
        JobDetailCells.TerminalB1.MeterType.Value = ThisWorkbook.JobDetailInfo.TerminalB.MeterType
        JobDetailCells.TerminalB1.MeterSN.Value = ThisWorkbook.JobDetailInfo.TerminalB.MeterSN
        JobDetailCells.TerminalB1.CalYN.Value = ThisWorkbook.JobDetailInfo.TerminalB.CalYN

    End Sub

    ' Live Data link parameters
    Public Sub LoadTestParameters(ByVal ctlToolbar As System.Resources.ResourceManager)
        ' Writes cable details and settings into the cable cells bound by LTInitialise; the
        ' ctlToolbar argument is not read here.
        FibreCount.Value = ThisWorkbook.m_CableDetails.FibreCount

        ' The sheet name is wrapped in single quotes so a name with spaces still forms a valid
        ' reference; for example, a sheet named Live Data gives ='Live Data'!G12.
        m_LTSheet.Range(LengthUnitCell).Value = "='" & ThisWorkbook.m_sheets.SheetName(ThisWorkbook.KitsSheet.SheetId.LiveData, -1) & "'!" & LengthUnitCellLD

        FibreLengthPara.Value = ThisWorkbook.m_CableDetails.FibreCableLength
        TotalSplices.Value = ThisWorkbook.m_CableDetails.TotalSplices
        NumConnectors.Value = ThisWorkbook.m_CableDetails.NumberOfConnectors
        NumDevices.Value = ThisWorkbook.m_CableDetails.NumberOfDevices
        TestDirection.Value = ThisWorkbook.m_tester.TestDirectionStr()
        NumWavelengths.Value = ThisWorkbook.m_Settings.NumOfWavelength
    End Sub


    ''' <summary>
    ''' iWavelen selects the block (0 for column R, 1 for AB), and Wavelen is the wavelength index
    ''' on the Live Data sheet. Wavelen is declared ByRef but is only read here.
    ''' </summary>
    Public Sub LoadPassFailParameter(ByVal iWavelen As Integer, ByRef Wavelen As Integer)
        Dim ColIndex As Integer, DataRow As Integer
        ' A wavelength index beyond the configured count means this block is not in use: it shows
        ' "----", blanks the other cells and drops the limit shading by copying the ORL cell's
        ' colour.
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
            PassFailParas(iWavelen).LimitFormula.Interior.Color = PassFailParas(iWavelen).ORLFormula.Interior.Color
        Else
            ' GetLiveDataPassFailLayout returns, through its ByRef arguments, the first row and
            ' the 1-based column of this wavelength's parameters on the Live Data sheet.
            ThisWorkbook.GetLiveDataPassFailLayout(Wavelen, DataRow, ColIndex)
            ' Turns the column index into a single letter by offsetting from "A", so it holds for
            ' indexes 1 to 26; for example, 3 gives C.
            Dim ColName As String = ChrW(AscW("A") + ColIndex - 1)
            Dim CellPrefix As String = "='" & ThisWorkbook.m_sheets.SheetName(ThisWorkbook.KitsSheet.SheetId.LiveData, -1) & "'!" & ColName
            ' Live Data rows DataRow to DataRow+6 feed the seven parameter cells in order, and the
            ' ORL cell takes DataRow+9; for example, DataRow 10 in column C gives Wavelength
            ' =...!C10 and ORL =...!C19.
            PassFailParas(iWavelen).Wavelength.Value = CellPrefix & DataRow
            PassFailParas(iWavelen).FiberAttenuation.Value = CellPrefix & (DataRow + 1)
            PassFailParas(iWavelen).SpliceLoss.Value = CellPrefix & (DataRow + 2)
            PassFailParas(iWavelen).ConnectorLoss.Value = CellPrefix & (DataRow + 3)
            PassFailParas(iWavelen).ConnectorLossOther.Value = CellPrefix & (DataRow + 4)
            PassFailParas(iWavelen).DeviceLoss.Value = CellPrefix & (DataRow + 5)
            PassFailParas(iWavelen).Uncertainty.Value = CellPrefix & (DataRow + 6)
            PassFailParas(iWavelen).ORLFormula.Value = CellPrefix & (DataRow + 9)
            ' In the AddXtalk case the limit cell holds one formula that applies the function
            ' named by ThisWorkbook.f(5) to Live Data rows DataRow+7 and DataRow+8, separated by
            ' the locale argument delimiter.
            If ThisWorkbook.m_Settings.PassFail.ChanLinkTest = LossTestType.AddXtalk Then
                ' The prefix is rebuilt without the leading "=", because the references sit inside
                ' one formula that already starts with "=".
                CellPrefix = "'" & ThisWorkbook.m_sheets.SheetName(ThisWorkbook.KitsSheet.SheetId.LiveData, -1) & "'!" & ColName
                PassFailParas(iWavelen).LimitFormula.Value = "=" & ThisWorkbook.f(5) & "(" & CellPrefix & (DataRow + 7) & ThisWorkbook.f.xlArgDelim & CellPrefix & (DataRow + 8) & ")"
            Else
                PassFailParas(iWavelen).LimitFormula.Value = CellPrefix & (DataRow + 7)
            End If
            ' When the fibre length varies, the limit cell gets an RGB(210, 210, 210) fill;
            ' otherwise it takes the ORL cell's fill, which clears any earlier shading.
            If ThisWorkbook.m_CableDetails.bVaryFibreLength Then
                PassFailParas(iWavelen).LimitFormula.Interior.Color = RGB(210, 210, 210)
            Else
                PassFailParas(iWavelen).LimitFormula.Interior.Color = PassFailParas(iWavelen).ORLFormula.Interior.Color
            End If
        End If
    End Sub


    ''' <summary>
    ''' Binds every fixed cell on the sheet and returns m_DataRow (30) in all cases, including when
    ''' binding fails.
    ''' </summary>
    Public Function LTInitialise() As Integer
        Dim iWave As Integer
        Dim CellI As Excel.Range
        Dim ErrorString As String = ""
        Try
            ' Each group is bound in its own Try, so a failing group only adds its name to
            ' ErrorString and the later groups still get bound.
            Try
                CellI = m_LTSheet.Range(JobColumn1 & JobDetailsRow)
                JobDetailCells.JobNo = CellI
                JobDetailCells.Operator1 = CellI.Offset(1)
                CellI = m_LTSheet.Range(JobColumn2 & JobDetailsRow)
                JobDetailCells.Project = CellI
                JobDetailCells.Operator2 = CellI.Offset(1)
                CellI = m_LTSheet.Range(JobColumn3 & JobDetailsRow)
                JobDetailCells.TestDate = CellI
                JobDetailCells.ReportNo = CellI.Offset(1)
                JobDetailCells.ChannLink = CellI.Offset(2)
            Catch ex As Exception
                ' The collected group names are reported together as error 2 after all groups have
                ' been tried.
                ErrorString &= "Project Data, "
            End Try
            Try
                CellI = m_LTSheet.Range(TermColumn1 & TerminalRow)
                JobDetailCells.TerminalA1.TerminalName = CellI
                JobDetailCells.TerminalB1.TerminalName = CellI.Offset(1)
                CellI = m_LTSheet.Range(TermColumn2 & TerminalRow)
                JobDetailCells.TerminalA1.SourceType = CellI
                JobDetailCells.TerminalB1.SourceType = CellI.Offset(1)
                CellI = m_LTSheet.Range(TermColumn3 & TerminalRow)
                JobDetailCells.TerminalA1.SourceSN = CellI
                JobDetailCells.TerminalB1.SourceSN = CellI.Offset(1)
                CellI = m_LTSheet.Range(TermColumn4 & TerminalRow)
                JobDetailCells.TerminalA1.MeterType = CellI
                JobDetailCells.TerminalB1.MeterType = CellI.Offset(1)
                CellI = m_LTSheet.Range(TermColumn5 & TerminalRow)
                JobDetailCells.TerminalA1.MeterSN = CellI
                JobDetailCells.TerminalB1.MeterSN = CellI.Offset(1)
                CellI = m_LTSheet.Range(TermColumn6 & TerminalRow)
                JobDetailCells.TerminalA1.CalYN = CellI
                JobDetailCells.TerminalB1.CalYN = CellI.Offset(1)
            Catch ex As Exception
                ErrorString &= "A and B Terminal, "
            End Try

            Try
                ' The cable cells are bound down from R13 and AB13; see the CableDetailsRow
                ' constant for the cells each field lands on.
                CellI = m_LTSheet.Range(CableColumn1 & CableDetailsRow)
                FibreCount = CellI
                FibreLengthPara = CellI.Offset(1)
                NumConnectors = CellI.Offset(2)
                TestDirection = CellI.Offset(3)
                CellI = m_LTSheet.Range(CableColumn2 & CableDetailsRow)
                TotalSplices = CellI.Offset(1)
                NumDevices = CellI.Offset(2)
                NumWavelengths = CellI.Offset(3)
            Catch ex As Exception
                ErrorString &= "Cable Details, "
            End Try
            ' CellI starts at R17 for block 0; at the end of each pass it is set to AB17, so pass
            ' 1 binds AB17 to AB25.
            CellI = m_LTSheet.Range(PassFailColumn1 & PassFailFormulaRow)
            For iWave = 0 To 1
                Try
                    With PassFailParas(iWave)
                        .Wavelength = CellI
                        .FiberAttenuation = CellI.Offset(1)
                        .SpliceLoss = CellI.Offset(2)
                        .ConnectorLoss = CellI.Offset(3)
                        .ConnectorLossOther = CellI.Offset(4)
                        .DeviceLoss = CellI.Offset(5)
                        .Uncertainty = CellI.Offset(6)
                        .LimitFormula = CellI.Offset(7)
                        .ORLFormula = CellI.Offset(8)
                        ' Records the block's first cell so CellTypeCheck can recognise edits to
                        ' it.
                        mParaRangeArea(iWave) = .Wavelength
                        CellI = m_LTSheet.Range(PassFailColumn2 & PassFailFormulaRow)
                    End With
                Catch ex As Exception
                    ErrorString &= "Fass Fail Formila" & iWave & ", "
                End Try
            Next

        Catch ex As Exception
            ' An error outside the group Trys is reported as error 1 with any group names
            ' collected so far; ErrorString is then cleared so the same names are not reported
            ' again as error 2.
            GerrorMessenger(ModNum, 1, ex.Message & vbLf & vbLf & ErrorString)
            ErrorString = ""
        End Try
        If ErrorString <> "" Then
            ErrorString = KITSMsg.GetString("RangeError1.Text") & KITSMsg.GetString("SheetName1.Text") & " - " & ErrorString
            GerrorMessenger(ModNum, 2, ErrorString)
        End If
        ' Callers receive the first data row, which is fixed at 30.
        LTInitialise = m_DataRow
    End Function

    ''' <summary>
    ''' Makes the number of data rows on the sheet equal to the cable's fibre count, then rebinds
    ''' every data column range to those rows.
    ''' </summary>
    Public Sub UpdateSummaryDataRange()
        Dim SizeChange As Boolean = False
        Dim NumFibrePairs As Integer = ThisWorkbook.m_CableDetails.FibreCount
        Try
            ' Events are turned off so that inserting or deleting rows does not trigger sheet
            ' event handlers part-way through; the Finally block turns them back on even after an
            ' error.
            KitsApplication.EnableEvents = False
            ' Chose a size for the data area from the Kits setup
            If m_NumDataRows > NumFibrePairs Then
                ' The number of data rows is set to big so reduce the size from the bottom of the data rows
                Dim StartRow As Integer = m_DataRow + NumFibrePairs
                ' Rows are deleted only while the fibre count is at least 1, so a count of zero or
                ' less never removes the first data row. Example: 10 rows and a count of 4 delete
                ' rows 34 to 39 and keep rows 30 to 33.
                If StartRow > m_DataRow Then
                    m_LTSheet.Rows(StartRow & ":" & (StartRow + m_NumDataRows - NumFibrePairs - 1)).EntireRow.Delete(Shift:=XlDeleteShiftDirection.xlShiftUp)
                    SizeChange = True
                End If
            ElseIf m_NumDataRows < NumFibrePairs Then
                ' The number of data rows is set to small so increase the size from the bottom of the data rows
                Dim StartRow As Integer = m_DataRow + m_NumDataRows
                ' Example: 1 row and a count of 5 give StartRow 31 and insert rows 31 to 34.
                m_LTSheet.Rows(StartRow & ":" & (StartRow + NumFibrePairs - m_NumDataRows - 1)).EntireRow.Insert()
                SizeChange = True
                ' Copy the row header fromat into the data region
                m_LTSheet.Rows(m_DataRow).EntireRow.Copy()
                m_LTSheet.Range("A" & StartRow, "A" & (StartRow + NumFibrePairs - m_NumDataRows - 1)).EntireRow.PasteSpecial(Paste:=XlPasteType.xlPasteAll, Operation:=XlPasteSpecialOperation.xlPasteSpecialOperationNone)
                ' Cancels copy mode so the clipboard selection is released after the paste.
                KitsWorkbook.Application.CutCopyMode = False
            End If
        Catch ex As Exception
            GerrorMessenger(ModNum, 3, ex.Message)
        Finally
            ' Keep track of the current data row size
            If SizeChange Then
                ' The new count is recorded and saved only when rows were actually added or
                ' removed, so it persists into the next session through the hidden variable.
                m_NumDataRows = NumFibrePairs
                ThisWorkbook.m_hidden.SetVariable("Loss Testing Data Rows", m_NumDataRows)
            End If
            KitsApplication.EnableEvents = True
        End Try
        ' The ranges follow the rows now on the sheet, which stay as they were when the count is
        ' zero or less.
        NumFibrePairs = m_NumDataRows
        Dim CellI As Excel.Range
        Try
            ' The minimum and maximum cells are rebound on each call, using the column letters
            ' directly rather than the SheetAve constants.
            CellI = m_LTSheet.Range("R" & StatAnalysisRow)
            MinAveLoss1 = CellI
            MaxAveLoss1 = CellI.Offset(1)
            CellI = m_LTSheet.Range("AB" & StatAnalysisRow)
            MinAveLoss2 = CellI
            MaxAveLoss2 = CellI.Offset(1)

            ' Live Data sheet rows in range
            CellI = m_LTSheet.Range("A" & TestDataRow)
            ' Offset(1) to Offset(NumFibrePairs) from row 29 covers rows 30 to 29+count; with 5
            ' rows this is A30:A34. Each step right moves one column, from A to I.
            FibreID1.Range = KitsApplication.Range(CellI.Offset(1), CellI.Offset(NumFibrePairs))
            CellI = CellI.Offset(0, 1)
            FibreID2.Range = KitsApplication.Range(CellI.Offset(1), CellI.Offset(NumFibrePairs))
            CellI = CellI.Offset(0, 1)
            FibreLength.Range = KitsApplication.Range(CellI.Offset(1), CellI.Offset(NumFibrePairs))
            CellI = CellI.Offset(0, 1)
            NumberSplices.Range = KitsApplication.Range(CellI.Offset(1), CellI.Offset(NumFibrePairs))
            CellI = CellI.Offset(0, 1)
            NumberConnectors.Range = KitsApplication.Range(CellI.Offset(1), CellI.Offset(NumFibrePairs))
            CellI = CellI.Offset(0, 1)
            MemLocationA.Range = KitsApplication.Range(CellI.Offset(1), CellI.Offset(NumFibrePairs))
            CellI = CellI.Offset(0, 1)
            MemLocationB.Range = KitsApplication.Range(CellI.Offset(1), CellI.Offset(NumFibrePairs))
            CellI = CellI.Offset(0, 1)
            ID_TagA.Range = KitsApplication.Range(CellI.Offset(1), CellI.Offset(NumFibrePairs))
            CellI = CellI.Offset(0, 1)
            ID_TagB.Range = KitsApplication.Range(CellI.Offset(1), CellI.Offset(NumFibrePairs))


            ' Parameter single
            CellI = m_LTSheet.Range("J" & TestDataRow)
            ' Block 0 starts at column J; the ten fields follow one column apart, ending at S.
            TestDataRange(0).FibreMaxLoss.Range = KitsApplication.Range(CellI.Offset(1), CellI.Offset(NumFibrePairs))
            CellI = CellI.Offset(0, 1)
            TestDataRange(0).ReferenceA.Range = KitsApplication.Range(CellI.Offset(1), CellI.Offset(NumFibrePairs))
            CellI = CellI.Offset(0, 1)
            TestDataRange(0).ReferenceB.Range = KitsApplication.Range(CellI.Offset(1), CellI.Offset(NumFibrePairs))
            CellI = CellI.Offset(0, 1)
            TestDataRange(0).PowerA.Range = KitsApplication.Range(CellI.Offset(1), CellI.Offset(NumFibrePairs))
            CellI = CellI.Offset(0, 1)
            TestDataRange(0).PowerB.Range = KitsApplication.Range(CellI.Offset(1), CellI.Offset(NumFibrePairs))
            CellI = CellI.Offset(0, 1)
            TestDataRange(0).LinkLossAtoB.Range = KitsApplication.Range(CellI.Offset(1), CellI.Offset(NumFibrePairs))
            CellI = CellI.Offset(0, 1)
            TestDataRange(0).LinkLossBtoA.Range = KitsApplication.Range(CellI.Offset(1), CellI.Offset(NumFibrePairs))
            CellI = CellI.Offset(0, 1)
            TestDataRange(0).LinkLossAverage.Range = KitsApplication.Range(CellI.Offset(1), CellI.Offset(NumFibrePairs))
            CellI = CellI.Offset(0, 1)
            TestDataRange(0).ReturnLossA.Range = KitsApplication.Range(CellI.Offset(1), CellI.Offset(NumFibrePairs))
            CellI = CellI.Offset(0, 1)
            TestDataRange(0).ReturnLossB.Range = KitsApplication.Range(CellI.Offset(1), CellI.Offset(NumFibrePairs))

            ' Parameter dual
            CellI = m_LTSheet.Range("T" & TestDataRow)
            ' Block 1 starts at column T and ends at AC, using the same field order as block 0.
            TestDataRange(1).FibreMaxLoss.Range = KitsApplication.Range(CellI.Offset(1), CellI.Offset(NumFibrePairs))
            CellI = CellI.Offset(0, 1)
            TestDataRange(1).ReferenceA.Range = KitsApplication.Range(CellI.Offset(1), CellI.Offset(NumFibrePairs))
            CellI = CellI.Offset(0, 1)
            TestDataRange(1).ReferenceB.Range = KitsApplication.Range(CellI.Offset(1), CellI.Offset(NumFibrePairs))
            CellI = CellI.Offset(0, 1)
            TestDataRange(1).PowerA.Range = KitsApplication.Range(CellI.Offset(1), CellI.Offset(NumFibrePairs))
            CellI = CellI.Offset(0, 1)
            TestDataRange(1).PowerB.Range = KitsApplication.Range(CellI.Offset(1), CellI.Offset(NumFibrePairs))
            CellI = CellI.Offset(0, 1)
            TestDataRange(1).LinkLossAtoB.Range = KitsApplication.Range(CellI.Offset(1), CellI.Offset(NumFibrePairs))
            CellI = CellI.Offset(0, 1)
            TestDataRange(1).LinkLossBtoA.Range = KitsApplication.Range(CellI.Offset(1), CellI.Offset(NumFibrePairs))
            CellI = CellI.Offset(0, 1)
            TestDataRange(1).LinkLossAverage.Range = KitsApplication.Range(CellI.Offset(1), CellI.Offset(NumFibrePairs))
            CellI = CellI.Offset(0, 1)
            TestDataRange(1).ReturnLossA.Range = KitsApplication.Range(CellI.Offset(1), CellI.Offset(NumFibrePairs))
            CellI = CellI.Offset(0, 1)
            TestDataRange(1).ReturnLossB.Range = KitsApplication.Range(CellI.Offset(1), CellI.Offset(NumFibrePairs))

            ' Pass Fail Tests
            CellI = m_LTSheet.Range("AD" & TestDataRow)
            PassFailTest.Range = KitsApplication.Range(CellI.Offset(1), CellI.Offset(NumFibrePairs))
            CellI = CellI.Offset(0, 1)
            PassMargin.Range = KitsApplication.Range(CellI.Offset(1), CellI.Offset(NumFibrePairs))
        Catch ex As Exception
            ' Reported as error 4, with a message saying the Test Data ranges could not be bound.
            GerrorMessenger(ModNum, 4, ex.Message & vbLf & vbLf & KITSMsg.GetString("RangeError1.Text") & vbLf & KITSMsg.GetString("SheetName1.Text") & " - Test Data.")
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Builds the address span used for block i's minimum and maximum formulas, choosing the column
    ''' from the test-direction setting.
    ''' </summary>
    Private Function GetMinMaxString(ByVal i As Integer) As String
        Dim sAddress1 As String
        Dim sAddress2 As String
        ' The ones digit of TestDirections picks the loss column: 1 uses A-to-B, 2 uses B-to-A,
        ' and 0 or 3 use the average column. For example, TestDirections 23 gives 3, which becomes
        ' 0, so the average column is used.
        Dim iReactangle As Integer = ThisWorkbook.m_Settings.TestDirections Mod 10
        If iReactangle = 3 Then iReactangle = 0
        Select Case iReactangle
            Case 1
                ' Item is 1-based, so Item(1, 1) to Item(m_NumDataRows, 1) spans the whole column;
                ' with 5 rows the average column of block 0 gives $Q$30:$Q$34.
                sAddress1 = TestDataRange(i).LinkLossAtoB.Range.Item(1, 1).address
                sAddress2 = TestDataRange(i).LinkLossAtoB.Range.Item(m_NumDataRows, 1).address
            Case 2
                sAddress1 = TestDataRange(i).LinkLossBtoA.Range.Item(1, 1).address
                sAddress2 = TestDataRange(i).LinkLossBtoA.Range.Item(m_NumDataRows, 1).address
            Case Else
                sAddress1 = TestDataRange(i).LinkLossAverage.Range.Item(1, 1).address
                sAddress2 = TestDataRange(i).LinkLossAverage.Range.Item(m_NumDataRows, 1).address
        End Select
        GetMinMaxString = sAddress1 & ":" & sAddress2
    End Function

    ''' <summary>
    ''' Writes the minimum and maximum formulas for both blocks, then links each fibre row's
    ''' identity columns to the matching Live Data row.
    ''' </summary>
    Public Sub UpdateSummaryData()
        Dim DataColumns As DataColumnsData
        Dim DataRow As Integer
        ' DataRow is the first data row on the Live Data sheet, and DataColumns gives its column
        ' for each field.
        ThisWorkbook.GetLiveDataDataLayout(DataRow, DataColumns)
        ' The functions named by ThisWorkbook.f(5) and f(6) are applied to the column span chosen
        ' by GetMinMaxString.
        MinAveLoss1.Value = "=" & ThisWorkbook.f(5) & "(" & GetMinMaxString(0) & ")"
        MaxAveLoss1.Value = "=" & ThisWorkbook.f(6) & "(" & GetMinMaxString(0) & ")"
        MinAveLoss2.Value = "=" & ThisWorkbook.f(5) & "(" & GetMinMaxString(1) & ")"
        MaxAveLoss2.Value = "=" & ThisWorkbook.f(6) & "(" & GetMinMaxString(1) & ")"
        Dim CellPrefix As String = "='" & ThisWorkbook.m_sheets.SheetName(ThisWorkbook.KitsSheet.SheetId.LiveData, -1) & "'!"
        Dim i As Integer, k As Integer
        Try
            ' The Live Data sheet holds NumOfWavelength rows per fibre, so row i reads from the
            ' first row of its fibre's group. Example: DataRow 20 with 2 wavelengths gives rows
            ' 20, 22 and 24 for i = 1, 2 and 3.
            For i = 1 To m_NumDataRows
                k = DataRow + ((i - 1) * ThisWorkbook.m_Settings.NumOfWavelength)
                ' Column 1 Fibre ID
                FibreID1.Range.Item(i, 1).NumberFormat = "General"
                FibreID1.Range.Item(i, 1).Formula = CellPrefix & MakeCell(DataColumns.FibreID1, k)
                ' Column 2 Fibre ID
                FibreID2.Range.Item(i, 1).NumberFormat = "General"
                FibreID2.Range.Item(i, 1).Formula = CellPrefix & MakeCell(DataColumns.FibreID2, k)
                ' Column 3 Length
                FibreLength.Range.Item(i, 1).NumberFormat = "General"
                FibreLength.Range.Item(i, 1).Formula = CellPrefix & MakeCell(DataColumns.FibreLength, k)
                ' Column 4 Splices
                NumberSplices.Range.Item(i, 1).NumberFormat = "General"
                NumberSplices.Range.Item(i, 1).Formula = CellPrefix & MakeCell(DataColumns.NumberSplices, k)
                ' Column 5 Connectors
                NumberConnectors.Range.Item(i, 1).NumberFormat = "General"
                NumberConnectors.Range.Item(i, 1).Formula = CellPrefix & MakeCell(DataColumns.NumberConnectors, k)
                ' Column 6 Memory Locations
                MemLocationA.Range.Item(i, 1).NumberFormat = "General"
                MemLocationA.Range.Item(i, 1).Formula = CellPrefix & MakeCell(DataColumns.MemLocationA, k)
                MemLocationB.Range.Item(i, 1).NumberFormat = "General"
                MemLocationB.Range.Item(i, 1).Formula = CellPrefix & MakeCell(DataColumns.MemLocationB, k)
                ' Column 7 Fibre ID tag
                ID_TagA.Range.Item(i, 1).NumberFormat = "General"
                ID_TagA.Range.Item(i, 1).Formula = CellPrefix & MakeCell(DataColumns.ID_TagA, k)
                ID_TagB.Range.Item(i, 1).NumberFormat = "General"
                ID_TagB.Range.Item(i, 1).Formula = CellPrefix & MakeCell(DataColumns.ID_TagB, k)
            Next
        Catch ex As Exception
            ' Any failure stops the loop at that row and is reported as error 5; rows already
            ' written keep their formulas.
            GerrorMessenger(ModNum, 5, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the Live Data layout once and fills block 0 for Wavelen1 and block 1 for Wavelen2.
    ''' </summary>
    Public Sub UpdateTestData(ByVal Wavelen1 As Integer, ByVal Wavelen2 As Integer)
        Dim DataColumns As DataColumnsData
        Dim DataRow As Integer
        ThisWorkbook.GetLiveDataDataLayout(DataRow, DataColumns)
        UpdateSummaryData1(0, Wavelen1, DataRow, DataColumns)
        UpdateSummaryData1(1, Wavelen2, DataRow, DataColumns)
    End Sub
    ''' <summary>
    ''' Clears block iWave and refills it with links to the Live Data rows for wavelength index
    ''' Wavelen, choosing which columns to fill from the TestDirections setting.
    ''' </summary>
    Public Sub UpdateSummaryData1(ByVal iWave As Integer, ByVal Wavelen As Integer, ByVal DataRow As Integer, ByVal DataColumns As DataColumnsData)
        ' Clear the previous iWave data range
        TestDataRange(iWave).FibreMaxLoss.Range.ClearContents()
        TestDataRange(iWave).ReferenceA.Range.ClearContents()
        TestDataRange(iWave).ReferenceB.Range.ClearContents()
        TestDataRange(iWave).PowerA.Range.ClearContents()
        TestDataRange(iWave).PowerB.Range.ClearContents()
        TestDataRange(iWave).LinkLossAtoB.Range.ClearContents()
        TestDataRange(iWave).LinkLossBtoA.Range.ClearContents()
        TestDataRange(iWave).LinkLossAverage.Range.ClearContents()
        TestDataRange(iWave).ReturnLossA.Range.ClearContents()
        TestDataRange(iWave).ReturnLossB.Range.ClearContents()

        ' Clear the previous iWave data range formatting
        TestDataRange(iWave).ReferenceA.Range.Interior.ColorIndex = XlColorIndex.xlColorIndexNone
        TestDataRange(iWave).ReferenceB.Range.Interior.ColorIndex = XlColorIndex.xlColorIndexNone
        TestDataRange(iWave).PowerA.Range.Interior.ColorIndex = XlColorIndex.xlColorIndexNone
        TestDataRange(iWave).PowerB.Range.Interior.ColorIndex = XlColorIndex.xlColorIndexNone
        TestDataRange(iWave).LinkLossAtoB.Range.Interior.ColorIndex = XlColorIndex.xlColorIndexNone
        TestDataRange(iWave).LinkLossBtoA.Range.Interior.ColorIndex = XlColorIndex.xlColorIndexNone
        TestDataRange(iWave).LinkLossAverage.Range.Interior.ColorIndex = XlColorIndex.xlColorIndexNone
        TestDataRange(iWave).ReturnLossA.Range.Interior.ColorIndex = XlColorIndex.xlColorIndexNone
        TestDataRange(iWave).ReturnLossB.Range.Interior.ColorIndex = XlColorIndex.xlColorIndexNone
        ' An unused wavelength leaves the block cleared.
        If Wavelen >= ThisWorkbook.m_Settings.NumOfWavelength Then
            Exit Sub
        End If

        Dim i As Integer, k As Integer
        Dim DataDirRects As Integer = ThisWorkbook.m_Settings.TestDirections Mod 10
        If DataDirRects = 3 Then DataDirRects = 0   ' This is the bi-directional case. The averaging is the same as loss measured from A to B
        ' The tens digit picks the return-loss columns: 1 fills A, 2 fills B and 3 fills both. For
        ' example, TestDirections 31 gives DataDirRects 1 (A-to-B only) and TestDir 3.
        Dim TestDir As Integer = ThisWorkbook.m_Settings.TestDirections \ 10

        Dim CellPrefix As String = "='" & ThisWorkbook.m_sheets.SheetName(ThisWorkbook.KitsSheet.SheetId.LiveData, -1) & "'!"
        Try
            ' Foreach Fibre ID
            For i = 1 To m_NumDataRows
                ' Adding Wavelen selects this wavelength's row within the fibre's group. Example:
                ' DataRow 20, 2 wavelengths, Wavelen 1 and i = 3 give row 25.
                k = DataRow + ((i - 1) * ThisWorkbook.m_Settings.NumOfWavelength)
                ' Update the max fibre loss measurement
                TestDataRange(iWave).FibreMaxLoss.Range.Item(i, 1).value = CellPrefix & MakeCell(DataColumns.FibreMaxLoss, k + Wavelen)
            Next
            ' Case 0 fills all the reference, power and loss columns; cases 1 and 2 fill only the
            ' three columns of one direction. Any other value leaves them blank.
            Select Case DataDirRects
                Case 0
                    ' Update the reference A-Power B-Link LossA-to-B
                    For i = 1 To m_NumDataRows
                        k = DataRow + ((i - 1) * ThisWorkbook.m_Settings.NumOfWavelength)
                        ' The string starts with "=", so assigning it to Value stores it in the
                        ' cell as a formula.
                        TestDataRange(iWave).ReferenceA.Range.Item(i, 1).value = CellPrefix & MakeCell(DataColumns.ReferenceA, k + Wavelen)
                        TestDataRange(iWave).ReferenceB.Range.Item(i, 1).value = CellPrefix & MakeCell(DataColumns.ReferenceB, k + Wavelen)
                        TestDataRange(iWave).PowerA.Range.Item(i, 1).value = CellPrefix & MakeCell(DataColumns.PowerA, k + Wavelen)
                        TestDataRange(iWave).PowerB.Range.Item(i, 1).value = CellPrefix & MakeCell(DataColumns.PowerB, k + Wavelen)
                        TestDataRange(iWave).LinkLossAtoB.Range.Item(i, 1).value = CellPrefix & MakeCell(DataColumns.LinkLossAtoB, k + Wavelen)
                        ' Update the reference B-Power A-Link LossB-to-A
                        TestDataRange(iWave).LinkLossBtoA.Range.Item(i, 1).value = CellPrefix & MakeCell(DataColumns.LinkLossBtoA, k + Wavelen)
                        ' Update the average split loss
                        TestDataRange(iWave).LinkLossAverage.Range.Item(i, 1).value = CellPrefix & MakeCell(DataColumns.LinkLossAverage, k + Wavelen)
                    Next
                Case 1
                    ' Update the reference A-Power B-Link LossA-to-B
                    For i = 1 To m_NumDataRows
                        k = DataRow + ((i - 1) * ThisWorkbook.m_Settings.NumOfWavelength)
                        TestDataRange(iWave).ReferenceA.Range.Item(i, 1).value = CellPrefix & MakeCell(DataColumns.ReferenceA, k + Wavelen)
                        TestDataRange(iWave).PowerB.Range.Item(i, 1).value = CellPrefix & MakeCell(DataColumns.PowerB, k + Wavelen)
                        TestDataRange(iWave).LinkLossAtoB.Range.Item(i, 1).value = CellPrefix & MakeCell(DataColumns.LinkLossAtoB, k + Wavelen)
                    Next
                Case 2
                    ' Update the reference B-Power A-Link LossB-to-A
                    For i = 1 To m_NumDataRows
                        k = DataRow + ((i - 1) * ThisWorkbook.m_Settings.NumOfWavelength)
                        TestDataRange(iWave).ReferenceB.Range.Item(i, 1).value = CellPrefix & MakeCell(DataColumns.ReferenceB, k + Wavelen)
                        TestDataRange(iWave).PowerA.Range.Item(i, 1).value = CellPrefix & MakeCell(DataColumns.PowerA, k + Wavelen)
                        TestDataRange(iWave).LinkLossBtoA.Range.Item(i, 1).value = CellPrefix & MakeCell(DataColumns.LinkLossBtoA, k + Wavelen)
                    Next
            End Select
            Select Case TestDir
                Case 1
                    ' Update the return loss A
                    For i = 1 To m_NumDataRows
                        k = DataRow + ((i - 1) * ThisWorkbook.m_Settings.NumOfWavelength)
                        TestDataRange(iWave).ReturnLossA.Range.Item(i, 1).value = CellPrefix & MakeCell(DataColumns.ReturnLossA, k + Wavelen)
                    Next
                Case 2
                    ' Update the return loss B
                    For i = 1 To m_NumDataRows
                        k = DataRow + ((i - 1) * ThisWorkbook.m_Settings.NumOfWavelength)
                        TestDataRange(iWave).ReturnLossB.Range.Item(i, 1).value = CellPrefix & MakeCell(DataColumns.ReturnLossB, k + Wavelen)
                    Next
                Case 3
                    ' Update the return loss A and B
                    For i = 1 To m_NumDataRows
                        k = DataRow + ((i - 1) * ThisWorkbook.m_Settings.NumOfWavelength)
                        TestDataRange(iWave).ReturnLossA.Range.Item(i, 1).value = CellPrefix & MakeCell(DataColumns.ReturnLossA, k + Wavelen)
                        TestDataRange(iWave).ReturnLossB.Range.Item(i, 1).value = CellPrefix & MakeCell(DataColumns.ReturnLossB, k + Wavelen)
                    Next
            End Select
            ' The columns just filled are shaded with the Live Data layout's output colour index,
            ' matching the direction cases above.
            Select Case DataDirRects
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
            Select Case TestDir
                Case 1
                    TestDataRange(iWave).ReturnLossA.Range.Interior.ColorIndex = DataColumns.ColorKITSOutput
                Case 2
                    TestDataRange(iWave).ReturnLossB.Range.Interior.ColorIndex = DataColumns.ColorKITSOutput
                Case 3
                    TestDataRange(iWave).ReturnLossA.Range.Interior.ColorIndex = DataColumns.ColorKITSOutput
                    TestDataRange(iWave).ReturnLossB.Range.Interior.ColorIndex = DataColumns.ColorKITSOutput
            End Select
        Catch ex As Exception
            ' Any failure is reported as error 6; cells filled before the failure keep their
            ' formulas.
            GerrorMessenger(ModNum, 6, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Links each row's pass/fail cell to the Live Data sheet and writes a margin formula into the
    ''' first PassMargin cell, then copies it down all rows.
    ''' </summary>
    Public Sub UpdatePassFailFormula(ByVal Wavelen1 As Integer, ByVal Wavelen2 As Integer)
        Dim DataColumns As DataColumnsData
        Dim DataRow As Integer
        Dim strTempW As String = "", strTemp As String = ""
        Dim strMask1 As String, strMask2 As String, i As Integer
        Dim strLimitF As String
        Dim ANDBegin As String
        Dim ANDCheck As String
        Dim strPassFail As String
        Dim iReactangle As Integer = ThisWorkbook.m_Settings.TestDirections Mod 10
        Dim iTestDir As Integer = ThisWorkbook.m_Settings.TestDirections \ 10
        ' Ones digits above 3 do not match any direction layout, so nothing is written; 3 is
        ' treated like 0, as in UpdateSummaryData1.
        If iReactangle > 3 Then Exit Sub
        If iReactangle = 3 Then iReactangle = 0
        strPassFail = ThisWorkbook.f.xlArgDelim & ThisWorkbook.f.xlQuot & KITSMsg.GetString("xlPASS.Text") & ThisWorkbook.f.xlQuot & ThisWorkbook.f.xlArgDelim & _
                      ThisWorkbook.f.xlQuot & KITSMsg.GetString("xlFAIL.Text") & ThisWorkbook.f.xlQuot & ")" & _
                      ThisWorkbook.f.xlArgDelim & ThisWorkbook.f.xlEmpty & ")"

        ' strMask1 collects "not empty" tests and ANDBegin collects "at most the limit" tests,
        ' each inside a call to the function named by ThisWorkbook.f(2).
        strMask1 = ThisWorkbook.f(2) & "("
        ANDBegin = ThisWorkbook.f(2) & "("
        ' In the two-direction layout, each active block adds three terms (A-to-B, B-to-A and
        ' average), plus the return-loss terms from ORLCon or ORLChk.
        If iReactangle = 0 Then
            If Wavelen1 < ThisWorkbook.m_Settings.NumOfWavelength Then
                strTemp = FilterRow(TestDataRange(0).LinkLossAtoB.Range(1, 1).address)
                strTempW = FilterRow(TestDataRange(0).LinkLossBtoA.Range(1, 1).address)
                strMask2 = FilterRow(TestDataRange(0).LinkLossAverage.Range(1, 1).address)
                strLimitF = FirstCellAddress(PassFailParas(0).LimitFormula.Address)
                strMask1 = strMask1 & strTemp & "<>" & ThisWorkbook.f.xlEmpty & ThisWorkbook.f.xlArgDelim & _
                            strTempW & "<>" & ThisWorkbook.f.xlEmpty & ThisWorkbook.f.xlArgDelim & _
                            strMask2 & "<>" & ThisWorkbook.f.xlEmpty & _
                            ORLCon(iTestDir, ThisWorkbook.f.xlEmpty, 0)
                ANDBegin = ANDBegin & strTemp & "<=" & strLimitF & ThisWorkbook.f.xlArgDelim & _
                                      strTempW & "<=" & strLimitF & ThisWorkbook.f.xlArgDelim & _
                                      strMask2 & "<=" & strLimitF & _
                                      ORLChk(iTestDir, 0)
                ' When block 1 is also active, the argument delimiter is appended so its terms
                ' continue the same list; otherwise the list is closed here.
                If Wavelen2 < ThisWorkbook.m_Settings.NumOfWavelength Then
                    strMask1 = strMask1 & ThisWorkbook.f.xlArgDelim
                    ANDBegin = ANDBegin & ThisWorkbook.f.xlArgDelim
                Else
                    strMask1 = strMask1 & ")"
                    ANDBegin = ANDBegin & ")"
                End If
            End If
            If Wavelen2 < ThisWorkbook.m_Settings.NumOfWavelength Then
                strTemp = FilterRow(TestDataRange(1).LinkLossAtoB.Range(1, 1).address)
                strTempW = FilterRow(TestDataRange(1).LinkLossBtoA.Range(1, 1).address)
                strMask2 = FilterRow(TestDataRange(1).LinkLossAverage.Range(1, 1).address)
                strLimitF = FirstCellAddress(PassFailParas(1).LimitFormula.Address)
                strMask1 = strMask1 & strTemp & "<>" & ThisWorkbook.f.xlEmpty & ThisWorkbook.f.xlArgDelim & _
                           strTempW & "<>" & ThisWorkbook.f.xlEmpty & ThisWorkbook.f.xlArgDelim & _
                           strMask2 & "<>" & ThisWorkbook.f.xlEmpty & _
                           ORLCon(iTestDir, ThisWorkbook.f.xlEmpty, 1)
                ANDBegin = ANDBegin & strTemp & "<=" & strLimitF & ThisWorkbook.f.xlArgDelim & _
                                      strTempW & "<=" & strLimitF & ThisWorkbook.f.xlArgDelim & _
                                      strMask2 & "<=" & strLimitF & _
                                      ORLChk(iTestDir, 1)
                strMask1 = strMask1 & ")"
                ANDBegin = ANDBegin & ")"
            End If
        ElseIf iReactangle = 1 Then
            If Wavelen1 < ThisWorkbook.m_Settings.NumOfWavelength Then
                strTemp = FilterRow(TestDataRange(0).LinkLossAtoB.Range(1, 1).address)
                strLimitF = FirstCellAddress(PassFailParas(0).LimitFormula.Address)
                strMask1 = strMask1 & strTemp & "<>" & ThisWorkbook.f.xlEmpty & _
                                       ORLCon(iTestDir, ThisWorkbook.f.xlEmpty, 0)
                ANDBegin = ANDBegin & strTemp & "<=" & strLimitF & _
                                      ORLChk(iTestDir, 0)
                If Wavelen2 < ThisWorkbook.m_Settings.NumOfWavelength Then
                    strMask1 = strMask1 & ThisWorkbook.f.xlArgDelim
                    ANDBegin = ANDBegin & ThisWorkbook.f.xlArgDelim
                Else
                    strMask1 = strMask1 & ")"
                    ANDBegin = ANDBegin & ")"
                End If
            End If
            If Wavelen2 < ThisWorkbook.m_Settings.NumOfWavelength Then
                strTemp = FilterRow(TestDataRange(1).LinkLossAtoB.Range(1, 1).address)
                strLimitF = FirstCellAddress(PassFailParas(1).LimitFormula.Address)
                strMask1 = strMask1 & strTemp & "<>" & ThisWorkbook.f.xlEmpty & _
                           ORLCon(iTestDir, ThisWorkbook.f.xlEmpty, 1)
                ANDBegin = ANDBegin & strTemp & "<=" & strLimitF & _
                                      ORLChk(iTestDir, 1)
                strMask1 = strMask1 & ")"
                ANDBegin = ANDBegin & ")"
            End If
        ElseIf iReactangle = 2 Then
            If Wavelen1 < ThisWorkbook.m_Settings.NumOfWavelength Then
                strTempW = FilterRow(TestDataRange(0).LinkLossBtoA.Range(1, 1).address)
                strLimitF = FirstCellAddress(PassFailParas(0).LimitFormula.Address)
                strMask1 = strMask1 & strTempW & "<>" & ThisWorkbook.f.xlEmpty & _
                               ORLCon(iTestDir, ThisWorkbook.f.xlEmpty, 0)
                ANDBegin = ANDBegin & strTempW & "<=" & strLimitF & _
                                      ORLChk(iTestDir, 0)
                If Wavelen2 < ThisWorkbook.m_Settings.NumOfWavelength Then
                    strMask1 = strMask1 & ThisWorkbook.f.xlArgDelim
                    ANDBegin = ANDBegin & ThisWorkbook.f.xlArgDelim
                Else
                    strMask1 = strMask1 & ")"
                    ANDBegin = ANDBegin & ")"
                End If
            End If
            If Wavelen2 < ThisWorkbook.m_Settings.NumOfWavelength Then
                strTempW = FilterRow(TestDataRange(1).LinkLossBtoA.Range(1, 1).address)
                strLimitF = FirstCellAddress(PassFailParas(1).LimitFormula.Address)
                strMask1 = strMask1 & strTempW & "<>" & ThisWorkbook.f.xlEmpty & _
                           ORLCon(iTestDir, ThisWorkbook.f.xlEmpty, 1)
                ANDBegin = ANDBegin & strTempW & "<=" & strLimitF & _
                                      ORLChk(iTestDir, 1)
                strMask1 = strMask1 & ")"
                ANDBegin = ANDBegin & ")"
            End If
        End If

        ' Update the pass/fail formula
        ThisWorkbook.GetLiveDataDataLayout(DataRow, DataColumns)
        Dim CellPrefix As String = "='" & ThisWorkbook.m_sheets.SheetName(ThisWorkbook.KitsSheet.SheetId.LiveData, -1) & "'!"
        ' Foreach Fibre ID
        For i = 1 To m_NumDataRows
            ' Each pass/fail cell links to the Live Data pass/fail column at the first row of its
            ' fibre's group, DataRow+(i-1)*NumOfWavelength.
            PassFailTest.Range.Item(i, 1).value = CellPrefix & MakeCell(DataColumns.PassFailTest, DataRow + ((i - 1) * ThisWorkbook.m_Settings.NumOfWavelength))
        Next

        ' Update the PassFail limit formula
        ANDCheck = ThisWorkbook.f(5) & "("

        If Wavelen1 < ThisWorkbook.m_Settings.NumOfWavelength Then
            strTemp = FilterRow(TestDataRange(0).FibreMaxLoss.Range(1, 1).address)
            If iReactangle = 0 Then
                ' With AvePassFailIL set, a single margin against the average loss is used;
                ' otherwise one margin is added for each direction.
                If ThisWorkbook.m_Settings.PassFail.AvePassFailIL Then
                    ' Use the link loss average for the ANDCheck
                    strMask2 = FilterRow(TestDataRange(0).LinkLossAverage.Range(1, 1).address)
                    ANDCheck = ANDCheck & strTemp & "-" & strMask2
                Else
                    ' Use the link losses for the ANDCheck
                    strMask1 = FilterRow(TestDataRange(0).LinkLossAtoB.Range(1, 1).address)
                    strMask2 = FilterRow(TestDataRange(0).LinkLossBtoA.Range(1, 1).address)
                    ANDCheck = ANDCheck & strTemp & "-" & strMask1 & ThisWorkbook.f.xlArgDelim & _
                                          strTemp & "-" & strMask2
                End If
            ElseIf iReactangle = 1 Then
                strMask1 = FilterRow(TestDataRange(0).LinkLossAtoB.Range(1, 1).address)
                ANDCheck = ANDCheck & strTemp & "-" & strMask1
            ElseIf iReactangle = 2 Then
                strMask2 = FilterRow(TestDataRange(0).LinkLossBtoA.Range(1, 1).address)
                ANDCheck = ANDCheck & strTemp & "-" & strMask2
            End If
            ANDCheck = ANDCheck & ORLLimit(iTestDir, 0)

            ' The list continues with the argument delimiter when block 1 is active; otherwise it
            ' is closed here.
            If Wavelen2 < ThisWorkbook.m_Settings.NumOfWavelength Then
                ANDCheck = ANDCheck & ThisWorkbook.f.xlArgDelim
            Else
                ANDCheck = ANDCheck & ")"
            End If
        End If

        If Wavelen2 < ThisWorkbook.m_Settings.NumOfWavelength Then
            strTemp = FilterRow(TestDataRange(1).FibreMaxLoss.Range(1, 1).address)
            If iReactangle = 0 Then
                If ThisWorkbook.m_Settings.PassFail.AvePassFailIL Then
                    ' Use the link loss average for the ANDCheck
                    strMask2 = FilterRow(TestDataRange(1).LinkLossAverage.Range(1, 1).address)
                    ANDCheck = ANDCheck & strTemp & "-" & strMask2
                Else
                    ' Use the link losses for the ANDCheck
                    strMask1 = FilterRow(TestDataRange(1).LinkLossAtoB.Range(1, 1).address)
                    strMask2 = FilterRow(TestDataRange(1).LinkLossBtoA.Range(1, 1).address)
                    ANDCheck = ANDCheck & strTemp & "-" & strMask1 & ThisWorkbook.f.xlArgDelim & _
                                          strTemp & "-" & strMask2
                End If
            ElseIf iReactangle = 1 Then
                strMask1 = FilterRow(TestDataRange(1).LinkLossAtoB.Range(1, 1).address)
                ANDCheck = ANDCheck & strTemp & "-" & strMask1
            ElseIf iReactangle = 2 Then
                strMask2 = FilterRow(TestDataRange(1).LinkLossBtoA.Range(1, 1).address)
                ANDCheck = ANDCheck & strTemp & "-" & strMask2
            End If
            ANDCheck = ANDCheck & ORLLimit(iTestDir, 1)
            ANDCheck = ANDCheck & ")"
        End If
        ' The margin formula applies the function named by f(1) to three arguments: an f(2) test
        ' that the pass/fail cell differs from both the localised PASS and MARGINAL texts, the
        ' workbook's empty literal, and ANDCheck.
        PassMargin.Range.Item(1, 1).Formula = "=" & ThisWorkbook.f(1) & "(" & ThisWorkbook.f(2) & "(" & FilterRow(PassFailTest.Range.Item(1, 1).address) & "<>" & ThisWorkbook.f.xlQuot & KITSMsg.GetString("xlPASS.Text") & ThisWorkbook.f.xlQuot & ThisWorkbook.f.xlArgDelim & _
                                                                                  FilterRow(PassFailTest.Range.Item(1, 1).address) & "<>" & ThisWorkbook.f.xlQuot & KITSMsg.GetString("xlMARGINAL.Text") & ThisWorkbook.f.xlQuot & ")" & _
                                                                                  ThisWorkbook.f.xlArgDelim & _
                                                                                  ThisWorkbook.f.xlEmpty & _
                                                                                  ThisWorkbook.f.xlArgDelim & _
                                                                                  ANDCheck & ")"
        ' Vertically expand the Pass Fail conditional test
        If m_NumDataRows > 1 Then
            ' Copy the Pass Fail annotation down
            m_LTSheet.Range(PassMargin.Range.Item(1, 1), PassMargin.Range.Item(1, 1)).Copy()
            m_LTSheet.Range(PassMargin.Range.Item(2, 1), PassMargin.Range.Item(m_NumDataRows, 1)).PasteSpecial(XlPasteType.xlPasteAll, XlPasteSpecialOperation.xlPasteSpecialOperationNone)
            ' Move the cell cursor to the First Cell on the Active form
            PassMargin.Range.Item(1, 1).Select()
        End If
    End Sub

    ''' <summary>
    ''' Returns "" unless ORLDir is 1 to 3. Otherwise it returns one term per return-loss column in
    ''' use, each starting with the argument delimiter so it can be appended to an existing list.
    ''' Example: ORLDir 3 adds two terms, one for column A and one for column B.
    ''' </summary>
    Private Function ORLCon(ByVal ORLDir As Integer, ByVal str0 As String, ByVal iWave As Integer) As String
        Dim strTemp As String = ""

        ORLCon = ""
        If ORLDir < 1 Or ORLDir > 3 Then Exit Function
        If ORLDir = 1 Or ORLDir = 3 Then
            strTemp = strTemp & ThisWorkbook.f.xlArgDelim & (FilterRow(TestDataRange(iWave).ReturnLossA.Range(1, 1).address) & "<>" & str0)
        End If
        ' ORL from the second terminal
        If ORLDir = 2 Or ORLDir = 3 Then
            strTemp = strTemp & ThisWorkbook.f.xlArgDelim & (FilterRow(TestDataRange(iWave).ReturnLossB.Range(1, 1).address) & "<>" & str0)
        End If
        ORLCon = strTemp

    End Function

    ''' <summary>
    ''' Like ORLCon, but each term tests the return loss against the block's ORL limit cell with
    ''' "&gt;=".
    ''' </summary>
    Private Function ORLChk(ByVal ORLDir As Integer, ByVal iWave As Integer) As String
        Dim strTemp As String = ""

        ORLChk = ""
        If ORLDir < 1 Or ORLDir > 3 Then Exit Function

        Dim Limit0 As String = FirstCellAddress(PassFailParas(iWave).ORLFormula.Address)
        If ORLDir = 1 Or ORLDir = 3 Then
            strTemp = strTemp & ThisWorkbook.f.xlArgDelim & (FilterRow(TestDataRange(iWave).ReturnLossA.Range(1, 1).address) & ">=" & Limit0)
        End If
        ' ORL from the second terminal
        If ORLDir = 2 Or ORLDir = 3 Then
            strTemp = strTemp & ThisWorkbook.f.xlArgDelim & (FilterRow(TestDataRange(iWave).ReturnLossB.Range(1, 1).address) & ">=" & Limit0)
        End If
        ORLChk = strTemp
    End Function


    ''' <summary>
    ''' Like ORLChk, but each term is return loss minus the ORL limit, a margin for ANDCheck.
    ''' </summary>
    Private Function ORLLimit(ByVal ORLDir As Integer, ByVal iWave As Integer) As String
        Dim strTemp As String = ""

        ORLLimit = ""
        If ORLDir < 1 Or ORLDir > 3 Then Exit Function
        Dim Limit0 As String = FirstCellAddress(PassFailParas(iWave).ORLFormula.Address)

        If ORLDir = 1 Or ORLDir = 3 Then
            strTemp = strTemp & ThisWorkbook.f.xlArgDelim & (FilterRow(TestDataRange(iWave).ReturnLossA.Range(1, 1).address) & "-" & Limit0)
        End If
        ' ORL from the second terminal
        If ORLDir = 2 Or ORLDir = 3 Then
            strTemp = strTemp & ThisWorkbook.f.xlArgDelim & (FilterRow(TestDataRange(iWave).ReturnLossB.Range(1, 1).address) & "-" & Limit0)
        End If
        ORLLimit = strTemp
    End Function

    ''' <summary>
    ''' Classifies an edited range: the block's Wavelength cells are checked first, then every job
    ''' and terminal cell. Intersect returns Nothing when there is no overlap, so the first match
    ''' found decides the result.
    ''' </summary>
    Public Function CellTypeCheck(ByVal Target As Excel.Range) As LTCell
        CellTypeCheck = LTCell.None
        Try
            If KitsApplication.Intersect(Target, mParaRangeArea(0)) Is Nothing = False Then
                CellTypeCheck = LTCell.PassFailPara1
                Exit Function
            ElseIf KitsApplication.Intersect(Target, mParaRangeArea(1)) Is Nothing = False Then
                ' Returns PassFailPara2 once the If chain ends, because no later test runs after a
                ' match.
                CellTypeCheck = LTCell.PassFailPara2
            ElseIf KitsApplication.Intersect(Target, JobDetailCells.JobNo) Is Nothing = False Then
                CellTypeCheck = LTCell.JobDetailCell
                Exit Function
            ElseIf KitsApplication.Intersect(Target, JobDetailCells.Project) Is Nothing = False Then
                CellTypeCheck = LTCell.JobDetailCell
                Exit Function
            ElseIf KitsApplication.Intersect(Target, JobDetailCells.Operator1) Is Nothing = False Then
                CellTypeCheck = LTCell.JobDetailCell
                Exit Function
            ElseIf KitsApplication.Intersect(Target, JobDetailCells.Operator2) Is Nothing = False Then
                CellTypeCheck = LTCell.JobDetailCell
                Exit Function
            ElseIf KitsApplication.Intersect(Target, JobDetailCells.TestDate) Is Nothing = False Then
                CellTypeCheck = LTCell.JobDetailCell
                Exit Function
            ElseIf KitsApplication.Intersect(Target, JobDetailCells.ReportNo) Is Nothing = False Then
                CellTypeCheck = LTCell.JobDetailCell
                Exit Function
            ElseIf KitsApplication.Intersect(Target, JobDetailCells.ChannLink) Is Nothing = False Then
                CellTypeCheck = LTCell.JobDetailCell
                Exit Function
            ElseIf KitsApplication.Intersect(Target, JobDetailCells.TerminalA1.TerminalName) Is Nothing = False Then
                CellTypeCheck = LTCell.JobDetailCell
                Exit Function
            ElseIf KitsApplication.Intersect(Target, JobDetailCells.TerminalA1.SourceType) Is Nothing = False Then
                CellTypeCheck = LTCell.JobDetailCell
                Exit Function
            ElseIf KitsApplication.Intersect(Target, JobDetailCells.TerminalA1.SourceSN) Is Nothing = False Then
                CellTypeCheck = LTCell.JobDetailCell
                Exit Function
            ElseIf KitsApplication.Intersect(Target, JobDetailCells.TerminalA1.MeterType) Is Nothing = False Then
                CellTypeCheck = LTCell.JobDetailCell
                Exit Function
            ElseIf KitsApplication.Intersect(Target, JobDetailCells.TerminalA1.MeterSN) Is Nothing = False Then
                CellTypeCheck = LTCell.JobDetailCell
                Exit Function
            ElseIf KitsApplication.Intersect(Target, JobDetailCells.TerminalA1.CalYN) Is Nothing = False Then
                CellTypeCheck = LTCell.JobDetailCell
                Exit Function
            ElseIf KitsApplication.Intersect(Target, JobDetailCells.TerminalB1.TerminalName) Is Nothing = False Then
                CellTypeCheck = LTCell.JobDetailCell
                Exit Function
            ElseIf KitsApplication.Intersect(Target, JobDetailCells.TerminalB1.SourceType) Is Nothing = False Then
                CellTypeCheck = LTCell.JobDetailCell
                Exit Function
            ElseIf KitsApplication.Intersect(Target, JobDetailCells.TerminalB1.SourceSN) Is Nothing = False Then
                CellTypeCheck = LTCell.JobDetailCell
                Exit Function
            ElseIf KitsApplication.Intersect(Target, JobDetailCells.TerminalB1.MeterType) Is Nothing = False Then
                CellTypeCheck = LTCell.JobDetailCell
                Exit Function
            ElseIf KitsApplication.Intersect(Target, JobDetailCells.TerminalB1.MeterSN) Is Nothing = False Then
                CellTypeCheck = LTCell.JobDetailCell
                Exit Function
            ElseIf KitsApplication.Intersect(Target, JobDetailCells.TerminalB1.CalYN) Is Nothing = False Then
                CellTypeCheck = LTCell.JobDetailCell
                Exit Function
            End If
        Catch ex As Exception
            ' Any exception from the tests yields None, the same result as no match.
            Return LTCell.None
        End Try
    End Function

#Region "Constructor"
    ''' <summary>
    ''' Creates a holder for every data column so UpdateSummaryDataRange can set each one's Range;
    ''' it does not bind any cells itself.
    ''' </summary>
    Public Sub New(ByVal ws As Excel.Worksheet)
        Dim i As Integer
        m_LTSheet = ws
        FibreID1 = New LiveDataDataColumn
        FibreID2 = New LiveDataDataColumn
        FibreLength = New LiveDataDataColumn
        NumberSplices = New LiveDataDataColumn
        NumberConnectors = New LiveDataDataColumn
        MemLocationA = New LiveDataDataColumn
        MemLocationB = New LiveDataDataColumn
        ID_TagA = New LiveDataDataColumn
        ID_TagB = New LiveDataDataColumn
        PassFailTest = New LiveDataDataColumn
        PassMargin = New LiveDataDataColumn
        ' Data range
        For i = 0 To 1
            TestDataRange(i).FibreMaxLoss = New LiveDataDataColumn
            TestDataRange(i).ReferenceA = New LiveDataDataColumn
            TestDataRange(i).PowerB = New LiveDataDataColumn
            TestDataRange(i).LinkLossAtoB = New LiveDataDataColumn
            TestDataRange(i).ReferenceB = New LiveDataDataColumn
            TestDataRange(i).PowerA = New LiveDataDataColumn
            TestDataRange(i).LinkLossBtoA = New LiveDataDataColumn
            TestDataRange(i).LinkLossAverage = New LiveDataDataColumn
            TestDataRange(i).ReturnLossA = New LiveDataDataColumn
            TestDataRange(i).ReturnLossB = New LiveDataDataColumn
        Next
        ' A new workbook starts with the single data row at row 30. Otherwise the saved count is
        ' read with a default of 1.0; CInt rounds it, halves going to the even number.
        If ThisWorkbook.bIsNewKITS Then
            m_NumDataRows = 1
        Else
            ' Restore the previous data area size settings
            m_NumDataRows = CInt(ThisWorkbook.m_hidden.GetVariable0("Loss Testing Data Rows", 1.0))
        End If
    End Sub
#End Region

End Class
End Namespace
