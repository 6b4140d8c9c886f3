' Lays out and fills the test-data block of the live data worksheet, which holds one row per fibre
' per wavelength. UpdateTestDataRangeNoXML binds each column object's Range to the cells below the
' test-data header, sized to FibreCount × NumOfWavelength rows, and draws the group borders.
' LDRebuildDataRows refreshes those ranges, tiles the first fibre's block of rows over a span of
' fibres, clears the measured values there and writes the fibre IDs. MemFillDataCells takes one
' meter memory location and writes its readings into one fibre's block, matching rows by
' wavelength. Cells are addressed relative to the column ranges, so those ranges must be set
' before rows are rebuilt or filled.
Option Strict Off
Option Explicit On

Imports KIDriverNET.Meter
Imports SelvaRo.General
Imports SelvaRo.modCode
Imports SelvaRo.ThisWorkbook


Imports System.Runtime.InteropServices.Marshal
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel
Imports Microsoft.Office.Core
Imports Microsoft.Vbe.Interop
Imports Microsoft.Vbe.Interop.Forms
Imports VB = Microsoft.VisualBasic
Imports System.Timers
Imports System.Math

Imports LorraTra
Namespace SelvaRo
Partial Public Class LiveDatacells

    'Data Cell Row settings

    ' A set of all of the cells in the live data worksheet
    ' Can hold values, error and alarms in each cell as well as setting info

#Region "Datacell Set Up"

    ''' <summary>
    ''' Walks right from the test-data header cell one column at a time, so the order of the
    ''' assignments below fixes the worksheet column order: FibreIndex1 first, then on through to
    ''' TestTime as the sixteenth column.
    ''' </summary>
    Private Sub UpdateTestDataRangeNoXML()

        ' One row per fibre per wavelength, e.g. 12 fibres × 2 wavelengths gives 24 rows under
        ' each header.
        Dim TotalRows As Integer = m_CableDetails.FibreCount * m_Settings.NumOfWavelength
        Dim TestDataRange As Excel.Range

        Try
            ' Stays on the header row; each range below spans Offset(1,0) to Offset(TotalRows,0),
            ' so the header itself is never part of a column range.
            TestDataRange = KitsApplication.Range(ThisWorkbook.LDSheetRegions.TestDataCell)

            'set/Change number of cells in each column ---------------------
            FibreIndex1.Range = KitsApplication.Range(TestDataRange.Offset(1, 0), TestDataRange.Offset(TotalRows, 0))
            ' Moves one column right before each next assignment; dropping a step would put two
            ' objects on the same column and shift every later one.
            TestDataRange = TestDataRange.Offset(0, 1)
            FibreIndex2.Range = KitsApplication.Range(TestDataRange.Offset(1, 0), TestDataRange.Offset(TotalRows, 0))
            TestDataRange = TestDataRange.Offset(0, 1)
            TestWavelength.Range = KitsApplication.Range(TestDataRange.Offset(1, 0), TestDataRange.Offset(TotalRows, 0))

            TestDataRange = TestDataRange.Offset(0, 1)
            ReferenceA.Range = KitsApplication.Range(TestDataRange.Offset(1, 0), TestDataRange.Offset(TotalRows, 0))
            ' Measured and calculated value columns get the same two-decimal number format; the
            ' index, wavelength, pass/fail and time columns keep theirs.
            ReferenceA.Range.NumberFormat = f.Num(0, 2)
            TestDataRange = TestDataRange.Offset(0, 1)
            PowerB.Range = KitsApplication.Range(TestDataRange.Offset(1, 0), TestDataRange.Offset(TotalRows, 0))
            PowerB.Range.NumberFormat = f.Num(0, 2)
            TestDataRange = TestDataRange.Offset(0, 1)
            LinkLossAtoB.Range = KitsApplication.Range(TestDataRange.Offset(1, 0), TestDataRange.Offset(TotalRows, 0))
            LinkLossAtoB.Range.NumberFormat = f.Num(0, 2)
            TestDataRange = TestDataRange.Offset(0, 1)
            ReferenceB.Range = KitsApplication.Range(TestDataRange.Offset(1, 0), TestDataRange.Offset(TotalRows, 0))
            ReferenceB.Range.NumberFormat = f.Num(0, 2)
            TestDataRange = TestDataRange.Offset(0, 1)
            PowerA.Range = KitsApplication.Range(TestDataRange.Offset(1, 0), TestDataRange.Offset(TotalRows, 0))
            PowerA.Range.NumberFormat = f.Num(0, 2)
            TestDataRange = TestDataRange.Offset(0, 1)
            LinkLossBtoA.Range = KitsApplication.Range(TestDataRange.Offset(1, 0), TestDataRange.Offset(TotalRows, 0))
            LinkLossBtoA.Range.NumberFormat = f.Num(0, 2)
            TestDataRange = TestDataRange.Offset(0, 1)
            LinkLossAverage.Range = KitsApplication.Range(TestDataRange.Offset(1, 0), TestDataRange.Offset(TotalRows, 0))
            LinkLossAverage.Range.NumberFormat = f.Num(0, 2)
            TestDataRange = TestDataRange.Offset(0, 1)
            ILMargin.Range = KitsApplication.Range(TestDataRange.Offset(1, 0), TestDataRange.Offset(TotalRows, 0))
            ILMargin.Range.NumberFormat = f.Num(0, 2)
            TestDataRange = TestDataRange.Offset(0, 1)
            ReturnLossA.Range = KitsApplication.Range(TestDataRange.Offset(1, 0), TestDataRange.Offset(TotalRows, 0))
            ReturnLossA.Range.NumberFormat = f.Num(0, 2)
            TestDataRange = TestDataRange.Offset(0, 1)
            ReturnLossB.Range = KitsApplication.Range(TestDataRange.Offset(1, 0), TestDataRange.Offset(TotalRows, 0))
            ReturnLossB.Range.NumberFormat = f.Num(0, 2)
            TestDataRange = TestDataRange.Offset(0, 1)
            ORLMargin.Range = KitsApplication.Range(TestDataRange.Offset(1, 0), TestDataRange.Offset(TotalRows, 0))
            ORLMargin.Range.NumberFormat = f.Num(0, 2)
            TestDataRange = TestDataRange.Offset(0, 1)
            PassFailTest.Range = KitsApplication.Range(TestDataRange.Offset(1, 0), TestDataRange.Offset(TotalRows, 0))
            TestDataRange = TestDataRange.Offset(0, 1)
            TestTime.Range = KitsApplication.Range(TestDataRange.Offset(1, 0), TestDataRange.Offset(TotalRows, 0))

            'set boarders on cells ------------------------------------------

            Try
                'Draw a line between datacells
                FibreIndex1.Range.Borders(XlBordersIndex.xlEdgeLeft).LineStyle = XlLineStyle.xlDouble
                ' Has its own Try, so a failure here is reported under code 5 and the remaining
                ' borders are still drawn.
                FibreIndex1.Range.Borders(XlBordersIndex.xlEdgeLeft).Weight = 2
            Catch e As Exception
                GerrorMessenger(ModNum, 5, e.Message)
            End Try

            ' Double right edges split the block into groups: identity (index and wavelength),
            ' insertion loss, return loss, then result and time.
            TestWavelength.Range.Borders(XlBordersIndex.xlEdgeRight).LineStyle = XlLineStyle.xlDouble
            TestWavelength.Range.Borders(XlBordersIndex.xlEdgeRight).Weight = 2
            ILMargin.Range.Borders(XlBordersIndex.xlEdgeRight).LineStyle = XlLineStyle.xlDouble
            ILMargin.Range.Borders(XlBordersIndex.xlEdgeRight).Weight = 2
            ORLMargin.Range.Borders(XlBordersIndex.xlEdgeRight).LineStyle = XlLineStyle.xlDouble
            ORLMargin.Range.Borders(XlBordersIndex.xlEdgeRight).Weight = 2
            TestTime.Range.Borders(XlBordersIndex.xlEdgeRight).LineStyle = XlLineStyle.xlDouble
            TestTime.Range.Borders(XlBordersIndex.xlEdgeRight).Weight = 2

            ' Runs last because it works on the column ranges just assigned.
            LDSetDataColumnColor()

        Catch e As Exception
            ' Any failure in the range set-up is reported under code 6, with sheet-name text added
            ' to the message.
            GerrorMessenger(ModNum, 6, e.Message & vbLf & vbLf & KITSMsg.GetString("RangeError1.Text") & KITSMsg.GetString("SheetName2.Text"))
        End Try

    End Sub

#End Region

#Region "Datacell Formating"


    ''' <summary>
    ''' StartFibre is the 1-based first fibre and NumFibre the count to rebuild. Called with 1 and 1
    ''' it only resets the first block; otherwise it copies the first NumOfWavelength rows and
    ''' pastes them over the target fibres.
    ''' </summary>
    Public Sub LDRebuildDataRows(ByVal StartFibre As Integer, ByVal NumFibre As Integer)

        Dim i As Integer
        Dim FibreStartOffset As Integer
        Dim FibreEndOffset As Integer

        Try
            'Update Rows
            UpdateTestDataRange()
            ' Formulas are rebuilt only when the rebuild starts at the first fibre.
            If StartFibre = 1 Then
                BuildFormula()
            End If

            'If the entire sheet being rebuilt (Fibre Count and Wavelengths change) skip the copy.
            If StartFibre = 1 And NumFibre = 1 Then
                ' Marks the end of the first fibre's block so the clearing step below covers rows
                ' 1 to NumOfWavelength.
                FibreEndOffset = m_Settings.NumOfWavelength
                GoTo Exit1
            End If

            'Else - copy the first block, and insert to paste using ranges
            m_LDSheet.Rows(CStr(m_DataRow) & ":" & CStr(m_DataRow + m_Settings.NumOfWavelength - 1)).EntireRow.copy()


            'Find out which fibres to set the details
            'Using zero point start skip the first wavelength group
            FibreStartOffset = StartFibre
            ' Offsets start out counted in fibres. Starting at fibre 1 skips the source block
            ' itself, so one fewer fibre is pasted.
            FibreEndOffset = NumFibre
            If StartFibre = 1 Then
                FibreStartOffset = 2
                FibreEndOffset = FibreEndOffset - 1
            End If

            ' Converts fibre counts to row offsets. With 2 wavelengths, StartFibre 1 and NumFibre
            ' 4: start 2 → 2, end 3 → 2 + 6 = 8, so sheet rows m_DataRow+2 to m_DataRow+7 hold
            ' fibres 2 to 4.
            FibreStartOffset = (FibreStartOffset - 1) * m_Settings.NumOfWavelength
            FibreEndOffset = FibreStartOffset + FibreEndOffset * m_Settings.NumOfWavelength
            ' The target height is a whole multiple of the copied block, so Excel repeats the
            ' block down the range. With StartFibre 5, NumFibre 3 and 2 wavelengths the target is
            ' m_DataRow+8 to m_DataRow+13.
            m_LDSheet.Rows(m_DataRow + FibreStartOffset & ":" & m_DataRow + FibreEndOffset - 1).EntireRow.PasteSpecial()


            '10/31/05 Added Do not scroll
            KitsWorkbook.Application.CutCopyMode = 0
            ' Turning off copy mode first ends the marching-ants selection left by the copy.
            m_LDSheet.Range("A4").Select()

        Catch e As Exception
            GerrorMessenger(ModNum, 7, e.Message)
        End Try

' Reached from the single-block shortcut, after the paste, or after an error above; FibreEndOffset
' then holds the row just past the rebuilt span.
Exit1:


        'Clear the Values in the last group pasted
        Try

            ' Offsets here are row indexes within each column range (row 1 is the first data row).
            ' Starting at fibre 1 clears from the first row, including the source block.
            If StartFibre = 1 Then FibreStartOffset = 0
            ' Only the measured inputs and TestTime are cleared; the other columns keep what was
            ' pasted. For StartFibre 5, NumFibre 3 and 2 wavelengths, rows 9 to 14 are cleared.
            m_LDSheet.Range(ReferenceA.Range(FibreStartOffset + 1, 1), ReferenceA.Range(FibreEndOffset, 1)).ClearContents()
            m_LDSheet.Range(PowerB.Range(FibreStartOffset + 1, 1), PowerB.Range(FibreEndOffset, 1)).ClearContents()
            m_LDSheet.Range(ReferenceB.Range(FibreStartOffset + 1, 1), ReferenceB.Range(FibreEndOffset, 1)).ClearContents()
            m_LDSheet.Range(PowerA.Range(FibreStartOffset + 1, 1), PowerA.Range(FibreEndOffset, 1)).ClearContents()
            m_LDSheet.Range(ReturnLossA.Range(FibreStartOffset + 1, 1), ReturnLossA.Range(FibreEndOffset, 1)).ClearContents()
            m_LDSheet.Range(ReturnLossB.Range(FibreStartOffset + 1, 1), ReturnLossB.Range(FibreEndOffset, 1)).ClearContents()


            m_LDSheet.Range(TestTime.Range(FibreStartOffset + 1, 1), TestTime.Range(FibreEndOffset, 1)).ClearContents()

            Dim ActiveCell As Excel.Range
            ' Each time cell also loses any cell comment and gets its output colour back.
            For i = FibreStartOffset + 1 To FibreEndOffset
                ActiveCell = TestTime.Range(i, 1)
                If Not (ActiveCell.Comment Is Nothing) Then
                    ActiveCell.Comment.Delete()
                End If
                ActiveCell.Interior.ColorIndex = ColorKITSOutput
            Next i
        Catch e As Exception
            GerrorMessenger(ModNum, 8, e.Message)
        End Try

        Try
            ' With consecutive IDs, only the first row of each fibre's group is given a value.
            If m_CableDetails.FibreIDConsecutive Then
                If StartFibre = 1 Then
                    'Fill in the fibre start positions
                    FibreIndex1.Range(1, 1).Value = (m_CableDetails.FibreIDStart1)
                    FibreIndex2.Range(1, 1).Value = (m_CableDetails.FibreIDStart2)
                    ' Fibre 1's IDs are the start values, so the loop then begins at the second
                    ' fibre.
                    FibreStartOffset = 1
                Else
                    FibreStartOffset = 0
                End If

                'When inserting rows they do not take the format for the row above (? toolbar options).
                For i = FibreStartOffset To NumFibre - 1
                    ' Row offset of the group's first row. With StartFibre 1, NumFibre 4 and 2
                    ' wavelengths, i = 1..3 gives offsets 2, 4 and 6 (rows 3, 5, 7), passing 1, 2
                    ' and 3 to NumberIncrement.
                    FibreEndOffset = (StartFibre - 1 + i) * m_Settings.NumOfWavelength

                    'The first value in each group of rows needs to be set
                    FibreIndex1.Range(1 + FibreEndOffset, 1).value = (NumberIncrement(StartFibre + i - 1, m_CableDetails.FibreIDStart1))
                    FibreIndex2.Range(1 + FibreEndOffset, 1).value = (NumberIncrement(StartFibre + i - 1, m_CableDetails.FibreIDStart2))
                Next i
            End If
            ' Applied to the whole TestTime range, not just the rebuilt rows.
            TestTime.Range.HorizontalAlignment = Excel.Constants.xlRight
        Catch e As Exception
            GerrorMessenger(ModNum, 9, e.Message)
        End Try

    End Sub

#End Region
    
    ''' <summary>
    ''' m selects the meter memory location, k the 1-based fibre whose block is filled, and D the
    ''' test direction. Returns True when every reading has been processed or the location is empty,
    ''' and False after an error, which is reported only when bFirstError is set.
    ''' </summary>
    Public Function MemFillDataCells(ByVal m As Integer, ByVal k As Integer, ByVal D As Integer, ByVal dl As DownloadSettings, ByVal bFirstError As Boolean) As Boolean
        Dim i As Byte
        Dim j As Integer
        Dim MemRefLocal As Boolean
        Dim MemRefActive As Boolean
        Dim Cell As Integer
        Dim DataCell As Integer
        Dim count As Byte
        Dim StartOffset As Integer
        Dim Wave As Double

        Dim m_memlocal As KIDriverNET.Meter.netMemCell

        Try
            ' The reference is written only when a reference location other than 0 is set and
            ' references are enabled.
            MemFillDataCells = False

            'Changed to define reference location
            MemRefActive = Not (m_Settings.RefLocation = 0) And m_Settings.UseReference

            ' First row of fibre k's block within the column ranges, e.g. k = 3 with 2 wavelengths
            ' gives row 5.
            StartOffset = ((k - 1) * m_Settings.NumOfWavelength) + 1                             'Offset to the first column on the live data sheet
            m_memlocal = m_tester.netMeter.MemLoc(m)
            ' Compared below with enumMemLocType values to choose which columns receive the
            ' readings.
            Dim kmemlocaltype As Integer = m_memlocal.GetType
            
            count = m_memlocal.GetCount()
            ' An empty location counts as success; this also keeps the Byte loop bound count - 1
            ' from being evaluated at zero.
            If count = 0 Then
                MemFillDataCells = True
                Exit Function
            End If

            ' Each stored reading is placed only if its wavelength is both selected for download
            ' and present in this fibre's block.
            For i = 0 To count - 1
                Wave = m_memlocal.GetWavelength(i)

                'Check if downloading this wavelength
                MemRefLocal = False
                ' Wavelengths within 5 of each other are treated as equal, so a reading at 1312
                ' matches 1310. Only the first match is tested, and a match not flagged for
                ' download leaves MemRefLocal False.
                For j = 0 To m_Settings.NumOfWavelength - 1
                    If Abs(dl.Wavelength(j) - Wave) < 5 Then
                        If Not dl.Download(j) Then
                            Exit For
                        End If
                        MemRefLocal = True
                        Exit For
                    End If
                Next

                'Check if wavelength has a cell on the worksheet.
                Cell = -1
                ' Searches just this fibre's rows of the wavelength column; Cell becomes the row
                ' offset within the block.
                For j = 0 To m_Settings.NumOfWavelength - 1
                    If Abs(CInt(TestWavelength.Range(StartOffset + j, 1).Value) - Wave) < 5 Then 'Changed from NumOfWavelength - 1
                        Cell = j
                        Exit For
                    End If
                Next
                ' Loss attenuation and loss test locations are skipped after this check and write
                ' nothing.
                If Not MemRefLocal Or Cell = -1 Then Continue For


                'Fill from mem array to cells

                If kmemlocaltype = enumMemLocType.LOSSATTEN Or kmemlocaltype = enumMemLocType.LOSSTEST Then Continue For
                '____ Fill datacells here -----------------------------------------

                'Add offset so only the correct row is updated
                DataCell = StartOffset + Cell
                ' Stays off only while cells are written and is turned back on at the end of each
                ' reading or in the Catch.
                KitsApplication.EnableEvents = False 'Stops change event from being called again



                ' Throughout, TestColumn(0..5) gates PowerA, PowerB, ReferenceA, ReferenceB,
                ' ReturnLossA and ReturnLossB in that order. When ConnectedMeter is 1, local
                ' readings go to the A-side columns and remote readings to the B side.
                If kmemlocaltype = enumMemLocType.WAVELENGTHCAL Then
                    If m_Settings.ConnectedMeter = 1 Then

                        If TestColumn(2) Then ReferenceA.Range(DataCell, 1).Value = (CDbl(m_memlocal.GetLocalReference(i)))
                        If TestColumn(1) Then PowerB.Range(DataCell, 1).Value = (CDbl(m_memlocal.GetRemotePowerReading(i)))
                        If TestColumn(3) Then ReferenceB.Range(DataCell, 1).Value = (CDbl(m_memlocal.GetRemoteReference(i)))
                        If TestColumn(0) Then PowerA.Range(DataCell, 1).Value = (CDbl(m_memlocal.GetLocalPowerReading(i)))
                        If m_Settings.UseORLReading Then
                            If TestColumn(4) Then ReturnLossA.Range(DataCell, 1).Value = (System.Math.Abs(CDbl(m_memlocal.GetLocalReturnLoss(i))))
                            If TestColumn(5) Then ReturnLossB.Range(DataCell, 1).Value = (System.Math.Abs(CDbl(m_memlocal.GetRemoteReturnLoss(i))))
                        End If
                    Else
                        ' Otherwise the sides swap: remote readings fill the A columns and local
                        ' readings fill the B columns. Return losses are stored as absolute values
                        ' in both cases.
                        If TestColumn(2) Then ReferenceA.Range(DataCell, 1).Value = (CDbl(m_memlocal.GetRemoteReference(i)))
                        If TestColumn(0) Then PowerA.Range(DataCell, 1).Value = (CDbl(m_memlocal.GetRemotePowerReading(i)))
                        If TestColumn(3) Then ReferenceB.Range(DataCell, 1).Value = (CDbl(m_memlocal.GetLocalReference(i)))
                        If TestColumn(1) Then PowerB.Range(DataCell, 1).Value = (CDbl(m_memlocal.GetLocalPowerReading(i)))

                        If m_Settings.UseORLReading Then
                            If TestColumn(4) Then ReturnLossA.Range(DataCell, 1).Value = (System.Math.Abs(CDbl(m_memlocal.GetRemoteReturnLoss(i))))

                            If TestColumn(5) Then ReturnLossB.Range(DataCell, 1).Value = (System.Math.Abs(CDbl(m_memlocal.GetLocalReturnLoss(i))))

                        End If
                    End If

                ElseIf kmemlocaltype = enumMemLocType.ORL Then
                    '_____ Filling in an ORL meaurement - Reference is zeroed in the back-scatter noise
                    If m_Settings.UseORLReading Then 'singles off of OBM's need to be scaled to Lin
                        ' Only the local return loss is used; it goes to side A when
                        ' ConnectedMeter is 1 and to side B otherwise.
                        If m_Settings.ConnectedMeter = 1 Then
                            With ReturnLossA.Range
                                If Me.TestColumn(4) Then .Item(DataCell, 1).Value = (System.Math.Abs(CDbl(m_memlocal.GetLocalReturnLoss(i))))
                            End With
                        Else
                            With ReturnLossB.Range
                                If Me.TestColumn(5) Then .Item(DataCell, 1).Value = (System.Math.Abs(CDbl(m_memlocal.GetLocalReturnLoss(i))))
                            End With

                        End If
                    End If

                Else

                    If MemRefActive Then
                        ' Writes to ReferenceA when D and RefLocation are both 1 or neither is 1.
                        ' D = 1 with RefLocation = 2 goes to ReferenceB, as does D = 2 with
                        ' RefLocation = 1.
                        If (D = 1 And m_Settings.RefLocation = 1) Or (Not (D = 1) And Not (m_Settings.RefLocation = 1)) Then
                            '_______ Fill the Reference
                            With ReferenceA.Range
                                If Me.TestColumn(2) Then .Item(DataCell, 1).Value = (CDbl(m_memlocal.GetLocalReference(i)))
                            End With
                        Else
                            With ReferenceB.Range
                                If Me.TestColumn(3) Then .Item(DataCell, 1).Value = (CDbl(m_memlocal.GetLocalReference(i)))
                            End With
                        End If
                    End If

                    '________ Fill the PowerReading
                    If m_Settings.UseLossReading Then
                        ' Direction 1 puts the local power reading in PowerB; any other direction
                        ' puts it in PowerA.
                        If D = 1 Then
                            With PowerB.Range
                                If Me.TestColumn(1) Then .Item(DataCell, 1).Value = (CDbl(m_memlocal.GetLocalPowerReading(i)))
                            End With
                        Else
                            With PowerA.Range
                                If Me.TestColumn(0) Then .Item(DataCell, 1).Value = (CDbl(m_memlocal.GetLocalPowerReading(i)))
                            End With
                        End If
                    End If
                End If

                KitsApplication.EnableEvents = True 'Start events again
                '-------------------------------------------------

            Next i
            MemFillDataCells = True
        Catch e As Exception
            ' Events must come back on here too, otherwise an error mid-write would leave Excel
            ' with events disabled.
            KitsApplication.EnableEvents = True 'Start events again
            If bFirstError Then GerrorMessenger(ModNum, 10, e.Message)
        Finally
            ' Drops the reference to the memory cell object whether the fill succeeded or not.
            m_memlocal = Nothing
        End Try
    End Function

End Class'LiveDataCells
End Namespace
