' Keeps the per-fibre data columns of the live data sheet consistent, where each fibre takes
' NumOfWavelength consecutive rows and its length, splice and connector values sit in the first
' row of that block, at range row NumOfWavelength * fibre + 1. The routines fill those values from
' the default parameters and colour and flag the reference, power, link-loss and return-loss
' columns from the test-direction setting. They also lay out the wavelength rows with their
' borders and write one max-loss formula per wavelength row. UpdateFibreMaxLoss rebuilds one fibre
' block and is called by LDSetNSandNC, UpdateMaxLoss and UpdateFibreMaxLossAll. Each routine
' reports a caught error to GerrorMessenger with its own code.
Imports Microsoft.Office.Interop.Excel
Imports System.Math
Imports WelsaNix.General
Imports LanreLix.Drivers
Imports LanreLix.General
Imports TaltaDor.General

Namespace TaltaDor
Partial Public Class LiveDatacells

#Region " Local Constant "

#Region " Default cells color "
#End Region

#End Region

#Region " Define all local variable "

#End Region

#Region " NS / NC related function "
    ''' <summary>
    ''' Copies the default splice and connector counts into each fibre's first row, then rebuilds
    ''' that fibre's max-loss formulas. With two wavelengths, fibre j = 3 is written at range row 2
    ''' * 3 + 1 = 7.
    ''' </summary>
    Public Sub LDSetNSandNC()
        Try
            Dim j As Integer
            Select Case ThisWorkbook.m_CableDetails.iChangeFL_NS_NC
                ' Option 0 writes nothing here.
                Case 0 'FC only

                Case 1 'Replace all
                    For j = 0 To ThisWorkbook.m_CableDetails.FibreCount - 1
                        NumberSplices.Range(ThisWorkbook.m_Settings.NumOfWavelength * j + 1, 1).Value = TotalSplicesPara.Value2
                        NumberConnectors.Range(ThisWorkbook.m_Settings.NumOfWavelength * j + 1, 1).Value = NumConnectorsPara.Value2
                        UpdateFibreMaxLoss(ThisWorkbook.m_Settings.NumOfWavelength * j + 1)
                    Next j
                ' Only fibres for which TestDataABExist returns False are overwritten, so fibres
                ' that already hold test data keep their entered counts.
                Case 2 'Replace data only
                    For j = 0 To ThisWorkbook.m_CableDetails.FibreCount - 1
                        If TestDataABExist(j) = False Then
                            NumberSplices.Range(ThisWorkbook.m_Settings.NumOfWavelength * j + 1, 1).Value = TotalSplicesPara.Value2
                            NumberConnectors.Range(ThisWorkbook.m_Settings.NumOfWavelength * j + 1, 1).Value = NumConnectorsPara.Value2
                            UpdateFibreMaxLoss(ThisWorkbook.m_Settings.NumOfWavelength * j + 1)
                        End If
                    Next j
                Case Else
                    MsgBox("Unknown Set NS and NC option, case " & CStr(ThisWorkbook.m_CableDetails.iChangeFL_NS_NC), vbExclamation)
            End Select
        Catch ex As Exception
            GerrorMessenger(ModNum, 80, ex.Message)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Every colour and TestColumn flag is cleared first, so a column stays uncoloured and
    ''' unflagged unless the current direction setting turns it on again.
    ''' </summary>
    Public Sub LDSetDataColumnColor()
        Try
            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            'Clear all color index
            ReferenceA.Range.Interior.ColorIndex = XlColorIndex.xlColorIndexNone
            PowerB.Range.Interior.ColorIndex = XlColorIndex.xlColorIndexNone
            LinkLossAtoB.Range.Interior.ColorIndex = XlColorIndex.xlColorIndexNone

            ReferenceB.Range.Interior.ColorIndex = XlColorIndex.xlColorIndexNone
            PowerA.Range.Interior.ColorIndex = XlColorIndex.xlColorIndexNone
            LinkLossBtoA.Range.Interior.ColorIndex = XlColorIndex.xlColorIndexNone

            LinkLossAverage.Range.Interior.ColorIndex = XlColorIndex.xlColorIndexNone
            ILMargin.Range.Interior.ColorIndex = XlColorIndex.xlColorIndexNone

            ReturnLossA.Range.Interior.ColorIndex = XlColorIndex.xlColorIndexNone
            ReturnLossB.Range.Interior.ColorIndex = XlColorIndex.xlColorIndexNone
            ORLMargin.Range.Interior.ColorIndex = XlColorIndex.xlColorIndexNone

            TestColumn(0) = False
            TestColumn(1) = False
            TestColumn(2) = False

            TestColumn(3) = False
            TestColumn(4) = False
            TestColumn(5) = False

            Dim iTempTestDirection As Integer
            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            iTempTestDirection = (ThisWorkbook.m_Settings.TestDirections Mod 10)
            'modified to be able to take the value e.g. 10,20,30
            If iTempTestDirection = 3 Then iTempTestDirection = 0
            Select Case iTempTestDirection
                Case 0  'twoways
                    ReferenceA.ColorIndex = ColorSemiAutoInput
                    ReferenceB.ColorIndex = ColorSemiAutoInput
                    LinkLossAtoB.ColorIndex = ColorKITSOutput

                    PowerA.ColorIndex = ColorSemiAutoInput
                    PowerB.ColorIndex = ColorSemiAutoInput
                    LinkLossBtoA.ColorIndex = ColorKITSOutput

                    LinkLossAverage.ColorIndex = ColorKITSOutput
                    ILMargin.ColorIndex = ColorKITSOutput

                    ' Two ways sets flags 0 to 3, which is the union of the A to B pair (1, 2) and
                    ' the B to A pair (0, 3).
                    TestColumn(2) = True
                    TestColumn(3) = True
                    TestColumn(0) = True
                    TestColumn(1) = True

                Case 1  'A to B only
                    ReferenceA.ColorIndex = ColorSemiAutoInput
                    PowerB.ColorIndex = ColorSemiAutoInput

                    LinkLossAtoB.ColorIndex = ColorKITSOutput
                    ILMargin.ColorIndex = ColorKITSOutput

                    TestColumn(2) = True
                    TestColumn(1) = True
                Case 2  'B to A only
                    ReferenceB.ColorIndex = ColorSemiAutoInput
                    PowerA.ColorIndex = ColorSemiAutoInput

                    LinkLossBtoA.ColorIndex = ColorKITSOutput
                    ILMargin.ColorIndex = ColorKITSOutput

                    TestColumn(3) = True
                    TestColumn(0) = True
            End Select

            ' Integer division keeps the tens digit. A tens digit of 0, or any value above 3,
            ' leaves the return-loss columns off, with flags 4 and 5 False.
            Select Case ThisWorkbook.m_Settings.TestDirections \ 10
                Case 1  'A to B Orl
                    ReturnLossA.ColorIndex = ColorSemiAutoInput
                    ORLMargin.ColorIndex = ColorKITSOutput

                    TestColumn(4) = True

                Case 2  ' B to A
                    ReturnLossB.ColorIndex = ColorSemiAutoInput
                    ORLMargin.ColorIndex = ColorKITSOutput
                    TestColumn(5) = True

                Case 3  ' Twoways
                    ReturnLossA.ColorIndex = ColorSemiAutoInput
                    ReturnLossB.ColorIndex = ColorSemiAutoInput
                    ORLMargin.ColorIndex = ColorKITSOutput
                    TestColumn(4) = True
                    TestColumn(5) = True

            End Select
        Catch ex As Exception
            GerrorMessenger(ModNum, 13, ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' InsertFormula(False) writes the formulas first. When there is more than one fibre, the first
    ''' fibre's block of NumOfWavelength rows is then copied down over all later blocks in four
    ''' columns.
    ''' </summary>
    Public Sub RebuildPFnILMarginFormula()
        Try
            InsertFormula(False)

            If ThisWorkbook.m_CableDetails.FibreCount > 1 Then
                'first wavelength part of the formulae was edited wrongly
                'need to be fixed
                Dim i As Integer
                Dim j As Integer

                ' i is the height of one fibre block and j is the last row of the table. With 3
                ' fibres and 2 wavelengths, rows 1 to 2 are pasted into rows 3 to 6.
                i = ThisWorkbook.m_Settings.NumOfWavelength
                j = ThisWorkbook.m_CableDetails.FibreCount * ThisWorkbook.m_Settings.NumOfWavelength

                m_LDSheet.Range(FibreMaxLoss.Range(1, 1), FibreMaxLoss.Range(i, 1)).Copy()
                ' The destination height is a whole multiple of the block height, so Excel repeats
                ' the copied block once per fibre and shifts its relative references block by
                ' block.
                m_LDSheet.Range(FibreMaxLoss.Range(i + 1, 1), FibreMaxLoss.Range(j, 1)).PasteSpecial(Paste:=XlPasteType.xlPasteAll, Operation:=XlPasteSpecialOperation.xlPasteSpecialOperationNone)

                m_LDSheet.Range(ILMargin.Range(1, 1), ILMargin.Range(i, 1)).Copy()
                m_LDSheet.Range(ILMargin.Range(i + 1, 1), ILMargin.Range(j, 1)).PasteSpecial(Paste:=XlPasteType.xlPasteAll, Operation:=XlPasteSpecialOperation.xlPasteSpecialOperationNone)

                m_LDSheet.Range(PassFailTest.Range(1, 1), PassFailTest.Range(i, 1)).Copy()
                m_LDSheet.Range(PassFailTest.Range(i + 1, 1), PassFailTest.Range(j, 1)).PasteSpecial(Paste:=XlPasteType.xlPasteAll, Operation:=XlPasteSpecialOperation.xlPasteSpecialOperationNone)

                m_LDSheet.Range(FormulaPart.Range(1, 1), FormulaPart.Range(i, 1)).Copy()
                m_LDSheet.Range(FormulaPart.Range(i + 1, 1), FormulaPart.Range(j, 1)).PasteSpecial(Paste:=XlPasteType.xlPasteAll, Operation:=XlPasteSpecialOperation.xlPasteSpecialOperationNone)

                ' Clears the copy mode left by the Copy calls, then moves the selection to A4.
                General.KitsWorkbook.Application.CutCopyMode = CType(0, XlCutCopyMode)
                m_LDSheet.Range("A4").Select()
            End If
        Catch ex As Exception
            GerrorMessenger(ModNum, 14, ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Dispatch(LDcmd.TestData) runs before any layout change. The row and border layout has its
    ''' own Try, so a failure there is reported and wavelength values and formulas are still
    ''' written.
    ''' </summary>
    Public Sub BuildFormula()
        Dispatch(LDcmd.TestData)

        Dim j As Integer
        Dim aRange As Range
        Try

            If ThisWorkbook.m_Settings.NumOfWavelength > 1 Then
                ' The three columns are unmerged before rows are pasted over them.
                PassFailTest.Range.MergeCells = False
                ILMargin.Range.MergeCells = False
                ORLMargin.Range.MergeCells = False

                ' Clears the first data row, then copies that now empty row over the next
                ' NumOfWavelength - 1 rows. With 3 wavelengths, the paste target is rows m_DataRow
                ' + 1 to m_DataRow + 2.
                m_LDSheet.Rows(m_DataRow).EntireRow.ClearContents() 'delete the first row
                m_LDSheet.Rows(m_DataRow).EntireRow.Copy()

                j = m_DataRow + ThisWorkbook.m_Settings.NumOfWavelength - 1
                m_LDSheet.Rows(m_DataRow + 1 & ":" & j).EntireRow.PasteSpecial()

            End If
        Catch ex As Exception
            GerrorMessenger(ModNum, 15, ex.Message)
        End Try
        Try
            For j = 0 To ThisWorkbook.m_Settings.NumOfWavelength - 1
                TestWavelength.Range(1 + j, 1).Value = ThisWorkbook.m_Settings.Wavelength(j)

                ' aRange runs across one wavelength row, from the FibreID1 column to the
                ' FormulaPart column.
                aRange = KitsApplication.Range(FibreID1.Range(1 + j, 1), FormulaPart.Range(1 + j, 1))
                ' Inner wavelength rows have no bottom border and the last row gets a continuous
                ' line, so a line marks the end of each fibre block. Each border call has its own
                ' empty Catch, so a failed call skips only that setting.
                If j < ThisWorkbook.m_Settings.NumOfWavelength - 1 Then
                    Try
                        aRange.Borders(XlBordersIndex.xlEdgeBottom).LineStyle = XlLineStyle.xlLineStyleNone
                    Catch
                    End Try
                Else
                    Try
                        aRange.Borders(XlBordersIndex.xlEdgeBottom).LineStyle = XlLineStyle.xlContinuous
                    Catch
                    End Try
                    Try
                        aRange.Borders(XlBordersIndex.xlEdgeBottom).Weight = 2
                    Catch
                    End Try
                End If
            Next j

            InsertFormula(True)

        Catch ex As Exception
            GerrorMessenger(ModNum, 16, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' OrElse stops evaluation for a non-numeric entry, so the comparison with dMin runs only on
    ''' numeric input.
    ''' </summary>
    Public Sub CheckParameterData(ByVal Target As Range, ByVal dMin As Double)

        'try to correct the value entry, set it to the default value
        If Not IsNumeric(Target.Value) OrElse Target.Value < dMin Then
            Target.Value = ""
        End If
        ' Clears any entry that is not in the first row of a fibre block. With 2 wavelengths and
        ' m_DataRow 10, row 11 gives 1 Mod 2 = 1 and is cleared.
        If (Target.Row - m_DataRow) Mod ThisWorkbook.m_Settings.NumOfWavelength <> 0 Then
            Target.Value = ""
        End If
    End Sub

    ''' <summary>
    ''' Skips non-numeric entries. Otherwise it compares each fibre's first-row length, splice count
    ''' and connector count with the default parameters, passes whether any differ to
    ''' GreyOutPassFailLimit, and sets bFL_NS_NC_Check.
    ''' </summary>
    Public Sub UpdateLinkLossCellColor(ByVal Target As Range, ByVal iCase As Integer)
        Dim Changed As Boolean
        Dim iTemp As Object
        iTemp = Target.Value
        Changed = False
        If Not IsNumeric(Target.Value) Then
            Exit Sub
        End If
        Dim j As Integer
        Try
            'lable all cell with input value changed
            iTemp = FibreLengthPara.Value
            For j = 0 To ThisWorkbook.m_CableDetails.FibreCount - 1
                ' Each loop exits at the first mismatch, but all three loops still run, so Changed
                ' is True if any one of the values differs.
                If FibreLength.Range(ThisWorkbook.m_Settings.NumOfWavelength * j + 1, 1).Value <> iTemp Then
                    Changed = True
                    Exit For
                End If
            Next j

            iTemp = TotalSplicesPara.Value
            For j = 0 To ThisWorkbook.m_CableDetails.FibreCount - 1
                If NumberSplices.Range(ThisWorkbook.m_Settings.NumOfWavelength * j + 1, 1).Value <> iTemp Then
                    Changed = True
                    Exit For
                End If
            Next j

            iTemp = NumConnectorsPara.Value
            For j = 0 To ThisWorkbook.m_CableDetails.FibreCount - 1
                If NumberConnectors.Range(ThisWorkbook.m_Settings.NumOfWavelength * j + 1, 1).Value <> iTemp Then
                    Changed = True
                    Exit For
                End If
            Next j

            GreyOutPassFailLimit(Changed)
            ThisWorkbook.bFL_NS_NC_Check = True
        Catch ex As Exception
            GerrorMessenger(ModNum, 89, ex.Message)
        End Try
    End Sub

    Public Sub UpdateMaxLoss(ByVal Target As Range)
        'call for each row change of fibrelength, totalsplices and numberconnector
        Try
            If Not IsNumeric(Target.Value) Then
                Exit Sub
            End If
            ' Turns the sheet row into a 1-based row of the data ranges. With m_DataRow 5, sheet
            ' row 9 gives row 5, which is the first row of fibre 2 when there are 2 wavelengths.
            UpdateFibreMaxLoss(Target.Row - m_DataRow + 1)
            ' The entry is compared with the default connector count, whichever column was edited.
            If Target.Value <> NumConnectorsPara.Value Then
                ThisWorkbook.bFL_NS_NC_Check = True
            End If
        Catch ex As Exception
            GerrorMessenger(ModNum, 91, ex.Message)
        End Try
    End Sub

    Public Sub UpdateFibreMaxLossAll()
        For i As Integer = 0 To ThisWorkbook.m_CableDetails.FibreCount - 1
            ' Passes the first row of each fibre block, the row that UpdateFibreMaxLoss reads its
            ' inputs from.
            UpdateFibreMaxLoss(i * ThisWorkbook.m_Settings.NumOfWavelength + 1)
        Next
    End Sub

    ''' <summary>
    ''' iRow must be the first row of a fibre block. Rows iRow to iRow + NumOfWavelength - 1 each
    ''' get a formula or value for their wavelength index i.
    ''' </summary>
    Public Sub UpdateFibreMaxLoss(iRow As Integer)
        Dim sFibreInRange As String
        Dim sQuote As String
        Dim i As Integer
        ' Doubles xlQuot so that the text placed into the formula is an empty string literal,
        ' which is used both in the non-empty tests and as the last argument.
        sQuote = ThisWorkbook.f.xlQuot + ThisWorkbook.f.xlQuot
        Try
            For i = 0 To ThisWorkbook.m_Settings.NumOfWavelength - 1

                ' When PassFailFormula is 2, each row gets that wavelength's fixed SimpleLimit
                ' instead of a formula that depends on the fibre's length, splice and connector
                ' cells.
                If ThisWorkbook.m_Settings.PassFail.PassFailFormula = 2 Then
                    FibreMaxLoss.Range(iRow + i, 1).formula = ThisWorkbook.f.Num(ThisWorkbook.m_Settings.PassFail.WL(i).SimpleLimit)
                Else
                    ' The three non-empty tests always use row iRow, so every wavelength row of
                    ' the fibre depends on the same first-row inputs.
                    sFibreInRange = ThisWorkbook.f(2) + "(" + General.FilterRow(FibreLength.Range(iRow, 1).address) + "<>" + sQuote + ThisWorkbook.f.xlArgDelim + _
                                         General.FilterRow(NumberSplices.Range(iRow, 1).address) + "<>" + sQuote + ThisWorkbook.f.xlArgDelim + _
                                        General.FilterRow(NumberConnectors.Range(iRow, 1).address) + "<>" + sQuote + ")"

                    ' Combines the non-empty test, the wavelength's max-loss expression from
                    ' BuildTestResultMaxLoss and the empty-string literal as the arguments of
                    ' f(1), separated by xlArgDelim.
                    FibreMaxLoss.Range(iRow + i, 1).formula = "=" + ThisWorkbook.f(1) + "(" + sFibreInRange + ThisWorkbook.f.xlArgDelim + BuildTestResultMaxLoss(i, iRow) + ThisWorkbook.f.xlArgDelim + sQuote + ")"
                End If
            Next i

        Catch ex As Exception
            GerrorMessenger(ModNum, 79, ex.Message)
        End Try
    End Sub

End Class
End Namespace
