' Reads and maintains the live-data sheet's per-fibre, per-wavelength columns. Each fibre owns a
' block of NumOfWavelength rows, so wavelength j of zero-based fibre i sits on row
' i*NumOfWavelength + j + 1 of every column. CheckDataExist compares a meter memory location with
' those rows to see whether readings are already present. RecalcMinMaxLoss summarises loss and
' return loss across fibres, and LDSetDataColumnColor marks input and output columns from
' TestDirections. BuildFormula and RebuildPFnILMarginFormula lay out one block of rows and
' formulas through InsertFormula and copy it down to the other fibres.
Option Strict Off
Option Explicit On
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.Excel
Imports KITSCableCalculations
Imports KiTS
Imports System.Data.OleDb

Namespace SelvaRo
Partial Public Class LiveDatacells

    ''' <summary>
    ''' Passed to GerrorMessenger together with a per-method code (11 to 16), so a reported error
    ''' can be traced to the routine that raised it.
    ''' </summary>
    Private Const ModNum As Integer = 58

    ''' <summary>
    ''' Returns True as soon as one sheet cell is found holding data for a wavelength stored in
    ''' memory location m, for fibre k (1-based) and direction D (1 or other). The result is False
    ''' if nothing is found or an exception occurs, because the Catch swallows it.
    ''' </summary>
    Public Function CheckDataExist(ByVal m As Integer, ByVal k As Integer, ByVal D As Integer, ByVal dl As LorraTra.DownloadSettings) As Boolean

        Dim netMemoryCell As LanreLix.netMemCell
        Try
            Dim ConnectedMeter As Integer
            Dim WavelengthCount As Byte
            Dim n As Byte
            Dim RefRange As Microsoft.Office.Interop.Excel.Range
            Dim Wavelength As Double
            CheckDataExist = False
            Dim FoundWavelength, CheckReference As Boolean
            Dim WLIndex, TargetWavelength As Integer
            Dim j, ID As Integer

            ' Reference cells are checked only when a reference location is set and references are
            ' in use.
            CheckReference = ((ThisWorkbook.m_Settings.RefLocation <> 0) And ThisWorkbook.m_Settings.UseReference)

            ' First row of fibre k's block: with 3 wavelengths, fibre 2 starts at (2-1)*3+1 = 4.
            WLIndex = ((k - 1) * ThisWorkbook.m_Settings.NumOfWavelength) + 1
            netMemoryCell = ThisWorkbook.m_tester.netMeter.MemLoc(m)
            ConnectedMeter = netMemoryCell.GetType
            WavelengthCount = netMemoryCell.GetCount
            For n = 0 To WavelengthCount - 1
                Wavelength = netMemoryCell.GetWavelength(n)

                'check if wavelength is downloadable
                FoundWavelength = False
                For j = 0 To ThisWorkbook.m_Settings.NumOfWavelength - 1
                    ' Wavelengths within 5 of each other count as equal. The first matching
                    ' download entry decides, so if its Download flag is off, the wavelength is
                    ' skipped even when a later entry would match.
                    If Math.Abs(dl.Wavelength(j) - Wavelength) < 5 Then
                        If Not dl.Download(j) Then Exit For
                        FoundWavelength = True
                        Exit For
                    End If
                Next j

                TargetWavelength = -1
                For j = 0 To ThisWorkbook.m_Settings.NumOfWavelength - 1
                    ' Looks for the stored wavelength among this fibre's rows of the
                    ' TestWavelength column, giving its offset within the block.
                    If Math.Abs(CInt(TestWavelength.Range(WLIndex + j, 1).Value) - Wavelength) < 5 Then
                        TargetWavelength = j
                        Exit For
                    End If
                Next j

                ' A wavelength is checked only when it is both selected for download and present
                ' on the sheet.
                If (Not FoundWavelength) Or (TargetWavelength = -1) Then Continue For

                Select Case ConnectedMeter
                    ' Memory cell types 0 and 1 never report existing data.
                    Case 0, 1
                    Case 6
                        ' Sheet row of the matched wavelength: fibre 2 with 3 wavelengths and
                        ' offset 1 gives row 4+1 = 5.
                        ID = WLIndex + TargetWavelength
                        ' Events are turned off while cells are read. The Finally block turns them
                        ' back on, including after the early Exit Function returns.
                        General.KitsApplication.EnableEvents = False
                        If ThisWorkbook.m_Settings.ConnectedMeter = 1 Then
                            ' VB's Or evaluates every operand, so all four columns are read before
                            ' the test.
                            If ((General.AskDataExists(ReferenceA.Range(ID, 1).Value)) Or _
                                (General.AskDataExists(PowerB.Range(ID, 1).Value)) Or _
                                (General.AskDataExists(ReferenceB.Range(ID, 1).Value)) Or _
                                (General.AskDataExists(PowerA.Range(ID, 1).Value))) Then
                                CheckDataExist = True
                                Exit Function
                            End If
                            ' Return-loss columns are examined only when ORL readings are enabled.
                            If ThisWorkbook.m_Settings.UseORLReading Then
                                If ((General.AskDataExists(ReturnLossA.Range(ID, 1).Value)) Or _
                                    (General.AskDataExists(ReturnLossB.Range(ID, 1).Value))) Then
                                    CheckDataExist = True
                                    Exit Function
                                End If
                            End If
                        Else
                            If ((General.AskDataExists(ReferenceA.Range(ID, 1).Value)) Or _
                                (General.AskDataExists(PowerA.Range(ID, 1).Value)) Or _
                                (General.AskDataExists(ReferenceB.Range(ID, 1).Value)) Or _
                                (General.AskDataExists(PowerB.Range(ID, 1).Value))) Then
                                CheckDataExist = True
                                Exit Function
                            End If
                            If ThisWorkbook.m_Settings.UseORLReading Then
                                If ((General.AskDataExists(ReturnLossA.Range(ID, 1).Value)) Or _
                                    (General.AskDataExists(ReturnLossB.Range(ID, 1).Value))) Then
                                    CheckDataExist = True
                                    Exit Function
                                End If
                            End If
                        End If
                        General.KitsApplication.EnableEvents = True
                    Case Else
                        If CheckReference Then
                            ID = WLIndex + TargetWavelength
                            General.KitsApplication.EnableEvents = False
                            ' Reference A is used when D=1 and RefLocation=1, or when D is not 1
                            ' and RefLocation is not 1. Every other combination uses reference B.
                            If ((D = 1) And (ThisWorkbook.m_Settings.RefLocation = 1)) Or _
                               ((D <> 1) And (ThisWorkbook.m_Settings.RefLocation <> 1)) Then
                                RefRange = ReferenceA.Range
                            Else
                                RefRange = ReferenceB.Range
                            End If
                            If General.AskDataExists(RefRange(ID, 1).Value) Then
                                CheckDataExist = True
                                Exit Function
                            End If
                            General.KitsApplication.EnableEvents = True
                        End If

                        ' Power column follows the direction alone: D=1 reads PowerA, anything
                        ' else reads PowerB.
                        If ThisWorkbook.m_Settings.UseLossReading Then
                            ID = WLIndex + TargetWavelength
                            General.KitsApplication.EnableEvents = False
                            If (D = 1) Then
                                RefRange = PowerA.Range
                            Else
                                RefRange = PowerB.Range
                            End If
                            If General.AskDataExists(RefRange(ID, 1).Value) Then
                                CheckDataExist = True
                                Exit Function
                            End If
                            General.KitsApplication.EnableEvents = True
                        End If
                End Select
            Next

        Catch ex As System.Exception

        Finally
            General.KitsApplication.EnableEvents = True
            netMemoryCell = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Writes, for each wavelength j, the minimum, mean and maximum across all fibres into rows j+1
    ''' of the summary columns. Link loss is summarised first, then return loss. Each part has its
    ''' own Try, so a failure in the first still lets the second run.
    ''' </summary>
    Public Sub RecalcMinMaxLoss()
        Dim loss, vLoss, MinValue, MaxValue As Double
        Dim j, i As Integer
        Dim t As LiveDataDataColumn
        Dim k As Integer
        ' The units digit of TestDirections picks the loss column: 1 gives A to B and 2 gives B to
        ' A. The value 3, or any other, falls to the average column.
        k = ThisWorkbook.m_Settings.TestDirections Mod 10
        If k = 3 Then k = 0
        Select Case k
            Case 1 ' LinkLossAtoB
                t = LinkLossAtoB
            Case 2 'LinkLossBtoA
                t = LinkLossBtoA
            Case Else ' Average
                t = LinkLossAverage
        End Select
        Try
            For j = 0 To ThisWorkbook.m_Settings.NumOfWavelength - 1
                ' Start values of 10000 and -10000 are replaced by the first fibre's value. With
                ' FibreCount zero they are written unchanged, and the mean becomes 0/0, which is
                ' NaN for Double.
                MinValue = 10000
                vLoss = 0
                MaxValue = -10000
                For i = 0 To ThisWorkbook.m_CableDetails.FibreCount - 1
                    ' Row for wavelength j of fibre i: with 2 wavelengths, j=1 of fibre i=3 reads
                    ' row 1+3*2+1 = 8.
                    loss = LorraTra.General.DVal(t.Range(j + (i * ThisWorkbook.m_Settings.NumOfWavelength) + 1, 1).value)
                    If loss < MinValue Then MinValue = loss
                    If loss > MaxValue Then MaxValue = loss
                    vLoss += loss
                Next
                vLoss = vLoss / ThisWorkbook.m_CableDetails.FibreCount
                MinLoss.Range(j + 1, 1).value = MinValue
                AveLoss.Range(j + 1, 1).value = vLoss
                MaxLoss.Range(j + 1, 1).value = MaxValue
            Next
        Catch ex As Exception
            LorraTra.General.GerrorMessenger(ModNum, 11, ex.Message)
        End Try
        ' The return-loss column is picked from the tens digit of TestDirections; for both
        ' directions ReturnLossA is summarised.
        Select Case ThisWorkbook.m_Settings.TestDirections \ 10
            Case 1 ' return LossA
                t = ReturnLossA
            Case 2 'return LossB
                t = ReturnLossB
            Case Else ' Average
                t = ReturnLossA
        End Select
        Try
            For j = 0 To ThisWorkbook.m_Settings.NumOfWavelength - 1
                MinValue = 10000
                vLoss = 0
                MaxValue = -10000
                For i = 0 To ThisWorkbook.m_CableDetails.FibreCount - 1
                    ' Same row layout as the link-loss pass, applied to the return-loss column
                    ' picked above.
                    loss = LorraTra.General.DVal(t.Range(j + (i * ThisWorkbook.m_Settings.NumOfWavelength) + 1, 1).value)
                    If loss < MinValue Then MinValue = loss
                    If loss > MaxValue Then MaxValue = loss
                    vLoss += loss
                Next
                vLoss = vLoss / ThisWorkbook.m_CableDetails.FibreCount
                MinORL.Range(j + 1, 1).value = MinValue
                AveORL.Range(j + 1, 1).value = vLoss
                MaxORL.Range(j + 1, 1).value = MaxValue
            Next
        Catch ex As Exception
            LorraTra.General.GerrorMessenger(ModNum, 12, ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Clears every data column's fill and all six TestColumn flags, then re-marks them from
    ''' TestDirections. Input columns get ColorSemiAutoInput and calculated ones get
    ''' ColorKITSOutput. TestColumn indices are 0 PowerA, 1 PowerB, 2 Ref A, 3 Ref B, 4 return loss
    ''' A and 5 return loss B.
    ''' </summary>
    Public Sub LDSetDataColumnColor()
        'change the cell input color based on 
        'power A
        'power B
        'reference A
        'reference B
        'link loss PowerAToB
        'link loss PowerBToA
        'average link loss
        'IL Margin
        'reference loss A
        'reference loss B
        'ORL margin
        Try
            Me.ReferenceA.Range.Interior.ColorIndex = XlColorIndex.xlColorIndexNone
            Me.PowerB.Range.Interior.ColorIndex = XlColorIndex.xlColorIndexNone
            Me.LinkLossAtoB.Range.Interior.ColorIndex = XlColorIndex.xlColorIndexNone

            Me.ReferenceB.Range.Interior.ColorIndex = XlColorIndex.xlColorIndexNone
            Me.PowerA.Range.Interior.ColorIndex = XlColorIndex.xlColorIndexNone
            Me.LinkLossBtoA.Range.Interior.ColorIndex = XlColorIndex.xlColorIndexNone

            Me.LinkLossAverage.Range.Interior.ColorIndex = XlColorIndex.xlColorIndexNone
            Me.ILMargin.Range.Interior.ColorIndex = XlColorIndex.xlColorIndexNone

            Me.ReturnLossA.Range.Interior.ColorIndex = XlColorIndex.xlColorIndexNone
            Me.ReturnLossB.Range.Interior.ColorIndex = XlColorIndex.xlColorIndexNone
            Me.ORLMargin.Range.Interior.ColorIndex = XlColorIndex.xlColorIndexNone

            Me.TestColumn(0) = False
            Me.TestColumn(1) = False
            Me.TestColumn(2) = False
            Me.TestColumn(3) = False
            Me.TestColumn(4) = False
            Me.TestColumn(5) = False

            Dim TestDirection As Integer = ThisWorkbook.m_Settings.TestDirections Mod 10
            ' A units digit of 3 is folded into 0, so both directions are treated alike. A digit
            ' other than 0 to 3 leaves all direction columns uncoloured and unflagged.
            If TestDirection = 3 Then TestDirection = 0
            ' The tens digit drives the ORL columns: 1 is A, 2 is B and 3 is both. Any other value
            ' marks no ORL column.
            Dim TestORL As Integer = ThisWorkbook.m_Settings.TestDirections \ 10


            Select Case TestDirection
                ' Both directions: all four reference and power columns are inputs, and both
                ' directional losses, the average and the margin are outputs.
                Case 0
                    Me.ReferenceA.ColorIndex = Me.ColorSemiAutoInput
                    Me.ReferenceB.ColorIndex = Me.ColorSemiAutoInput
                    Me.LinkLossAtoB.ColorIndex = Me.ColorKITSOutput

                    Me.PowerA.ColorIndex = Me.ColorSemiAutoInput
                    Me.PowerB.ColorIndex = Me.ColorSemiAutoInput

                    Me.LinkLossBtoA.ColorIndex = Me.ColorKITSOutput
                    Me.LinkLossAverage.ColorIndex = Me.ColorKITSOutput
                    Me.ILMargin.ColorIndex = Me.ColorKITSOutput

                    Me.TestColumn(2) = True 'Ref A
                    Me.TestColumn(3) = True 'Ref B
                    Me.TestColumn(0) = True 'PowerA
                    Me.TestColumn(1) = True 'PowerB
                Case 1
                    Me.ReferenceA.ColorIndex = Me.ColorSemiAutoInput
                    Me.PowerB.ColorIndex = Me.ColorSemiAutoInput

                    Me.LinkLossAtoB.ColorIndex = Me.ColorKITSOutput
                    Me.ILMargin.ColorIndex = Me.ColorKITSOutput

                    Me.TestColumn(2) = True 'Ref A
                    Me.TestColumn(1) = True 'PowerB
                Case 2
                    Me.ReferenceB.ColorIndex = Me.ColorSemiAutoInput
                    Me.PowerA.ColorIndex = Me.ColorSemiAutoInput

                    Me.LinkLossBtoA.ColorIndex = Me.ColorKITSOutput
                    Me.ILMargin.ColorIndex = Me.ColorKITSOutput

                    Me.TestColumn(3) = True 'Ref b
                    Me.TestColumn(0) = True 'PowerA
            End Select
            Select Case TestORL
                Case 1 '= LdReturnLossA
                    Me.ReturnLossA.ColorIndex = Me.ColorSemiAutoInput
                    Me.ORLMargin.ColorIndex = Me.ColorKITSOutput
                    Me.TestColumn(4) = True 'Return loss A
                Case 2 '= LdReturnLossB
                    Me.ReturnLossB.ColorIndex = Me.ColorSemiAutoInput
                    Me.ORLMargin.ColorIndex = Me.ColorKITSOutput
                    Me.TestColumn(5) = True 'Return loss B
                Case 3 'both
                    Me.ReturnLossA.ColorIndex = Me.ColorSemiAutoInput
                    Me.ReturnLossB.ColorIndex = Me.ColorSemiAutoInput
                    Me.ORLMargin.ColorIndex = Me.ColorKITSOutput
                    Me.TestColumn(4) = True
                    Me.TestColumn(5) = True
            End Select
        Catch ex As Exception
            LorraTra.General.GerrorMessenger(ModNum, 13, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' InsertFormula(False) runs first, then the first fibre's IL margin and pass/fail rows are
    ''' copied over every other fibre's block. With 2 wavelengths and 12 fibres, rows 1-2 are pasted
    ''' into rows 3-24. A single fibre needs no copy.
    ''' </summary>
    Public Sub RebuildPFnILMarginFormula()

        Try
            Me.InsertFormula(False)
            If ThisWorkbook.m_CableDetails.FibreCount > 1 Then
                Dim t, t1 As Integer
                t = ThisWorkbook.m_Settings.NumOfWavelength
                t1 = ThisWorkbook.m_CableDetails.FibreCount * ThisWorkbook.m_Settings.NumOfWavelength

                Me.m_LDSheet.Range(Me.ILMargin.Range(1, 1), Me.ILMargin.Range(t, 1)).Copy()
                ' PasteSpecial with no arguments pastes everything, formulas included, so the
                ' formulas are copied down relative to each target row.
                Me.m_LDSheet.Range(Me.ILMargin.Range(t + 1, 1), Me.ILMargin.Range(t1, 1)).PasteSpecial()

                Me.m_LDSheet.Range(Me.PassFailTest.Range(1, 1), Me.PassFailTest.Range(t, 1)).Copy()
                Me.m_LDSheet.Range(Me.PassFailTest.Range(t + 1, 1), Me.PassFailTest.Range(t1, 1)).PasteSpecial()

                ' Clears the copy marquee left by the two Copy calls and moves the selection away
                ' from the pasted range.
                General.KitsWorkbook.Application.CutCopyMode = False
                Me.m_LDSheet.Range("A4").Select()
            End If
        Catch ex As Exception
            LorraTra.General.GerrorMessenger(ModNum, 14, ex.Message)
        End Try

    End Sub


    ''' <summary>
    ''' Dispatch(LDcmd.TestData) is called first. The data row is then replicated so every
    ''' wavelength has a row, each row gets its wavelength and borders, and InsertFormula(True)
    ''' fills in the formulas.
    ''' </summary>
    Public Sub BuildFormula()
        Dim k As Integer
        Dim r As Microsoft.Office.Interop.Excel.Range
        Me.Dispatch(LDcmd.TestData)

        Try
            If ThisWorkbook.m_Settings.NumOfWavelength > 1 Then
                ' These columns are unmerged before whole rows are copied over them.
                Me.PassFailTest.Range.MergeCells = False
                Me.ILMargin.Range.MergeCells = False
                Me.ORLMargin.Range.MergeCells = False
                Me.m_LDSheet.Rows(m_DataRow).EntireRow.ClearContents()
                Me.m_LDSheet.Rows(m_DataRow).EntireRow.Copy()

                ' Last row of the first block: with m_DataRow 5 and 3 wavelengths, k = 7, so row 5
                ' is pasted into "6:7".
                k = m_DataRow + ThisWorkbook.m_Settings.NumOfWavelength - 1
                Me.m_LDSheet.Rows((m_DataRow + 1) & ":" & k).EntireRow.PasteSpecial()
            End If
        Catch ex As Exception
            LorraTra.General.GerrorMessenger(ModNum, 15, ex.Message)
        End Try

        Try
            For k = 0 To ThisWorkbook.m_Settings.NumOfWavelength - 1
                ' Only the first fibre's block of TestWavelength is filled here. CheckDataExist
                ' reads that column at each fibre's offsets.
                Me.TestWavelength.Range(1 + k, 1).Value = ThisWorkbook.m_Settings.Wavelength(k)
                r = General.KitsApplication.Range(FibreIndex1.Range(1 + k, 1), TestTime.Range(1 + k, 1))
                ' Rows inside the block get no bottom border. Only the last wavelength row gets a
                ' line (style 1, continuous, weight 2, thin), which marks the end of the block.
                If k < ThisWorkbook.m_Settings.NumOfWavelength - 1 Then
                    Try
                        ' Each border change has its own Try, so a failure leaves the remaining
                        ' rows and the formula insertion unaffected.
                        r.Borders(XlBordersIndex.xlEdgeBottom).LineStyle = XlLineStyle.xlLineStyleNone
                    Catch ex As Exception

                    End Try
                Else
                    Try
                        r.Borders(XlBordersIndex.xlEdgeBottom).LineStyle = 1
                    Catch ex As Exception

                    End Try

                    Try
                        r.Borders(XlBordersIndex.xlEdgeBottom).Weight = 2
                    Catch ex As Exception

                    End Try

                End If
            Next
            Me.InsertFormula(True)
        Catch ex As Exception
            LorraTra.General.GerrorMessenger(ModNum, 16, ex.Message)
        End Try
    End Sub


End Class
End Namespace
