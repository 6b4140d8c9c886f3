' Rebuilds the live-data sheet after a settings change and decides whether a single clicked cell
' is one that can be acted on. SettingsChanged packs the test direction, reference location and
' connected meter into numeric codes. Those codes pick which reference, power and return-loss
' ranges go into the shared fields LocalReference, LocalPower and LocalReturnLoss. It then
' rewrites the formulas and copies them down for every fibre. CellTypeCheck sends clicks to
' CellTypeCheckOnClick, which reads those shared fields, so outside two-way auto-test mode a click
' is accepted only after SettingsChanged has set them.
Imports System.Math
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel

Namespace SelvaRo
Partial Public Class LiveDatacells
#Region "Variables Declaration"

#End Region

    Public Sub SettingsChanged()
        ' Refresh the displayed reference type and direction text before the local cells are
        ' recalculated.
        ReferenceType.Value = ThisWorkbook.m_tester.ReferenceTypeStr()
        TestDirection.Value = ThisWorkbook.m_tester.TestDirectionStr()

        Dim nTestDirection As Integer
        Dim nTwoWayIndicator As Integer

        ' Only the units digit of TestDirections gives the direction here; a units digit of 3 is
        ' folded into 0, so it shares the 10xx cases below.
        nTestDirection = ThisWorkbook.m_Settings.TestDirections Mod 10
        If nTestDirection = 3 Then
            nTestDirection = 0
        End If

        Dim nIndicator As Integer
        ' Digits are direction, reference location and meter, e.g. direction 1, RefLocation 2,
        ' ConnectedMeter 1 gives 1000 + 100 + 20 + 1 = 1121, which selects ReferenceA.
        nIndicator = (1000 + nTestDirection * 100) + _
                (ThisWorkbook.m_Settings.RefLocation * 10) + ThisWorkbook.m_Settings.ConnectedMeter

        ' Cleared first so any code not matched below leaves the field Nothing, which
        ' CellTypeCheckOnClick checks before using it.
        LocalReference = Nothing
        LocalPower = Nothing
        LocalReturnLoss = Nothing
        'defining the location Reference will be 
        Select Case nIndicator
            Case 1121
                LocalReference = ReferenceA
            Case 1122
                LocalPower = PowerB
            ' A VB Case never falls through, so 1111 (like 1101, 1212 and 1202) runs no statement
            ' and leaves all three local cells Nothing.
            Case 1111
            Case 1112
                LocalReference = ReferenceA
                LocalPower = PowerB
            Case 1101
            Case 1102
                LocalPower = PowerB
            Case 1221
                LocalPower = PowerA
            Case 1222
                LocalReference = ReferenceB
            Case 1211
                LocalReference = ReferenceB
                LocalPower = PowerA
            Case 1212
            Case 1201
                LocalPower = PowerA
            Case 1202
            Case 1021
                LocalReference = ReferenceA
                LocalPower = PowerA
            Case 1022
                LocalReference = ReferenceB
                LocalPower = PowerB
            Case 1011
                LocalReference = ReferenceB
                LocalPower = PowerA
            Case 1012
                LocalReference = ReferenceA
                LocalPower = PowerB
            Case 1001
                LocalPower = PowerA
            Case 1002
                LocalPower = PowerB
        End Select


        ' The tens digit of TestDirections is taken by integer division, e.g. 21 \ 10 = 2.
        nTwoWayIndicator = ThisWorkbook.m_Settings.TestDirections \ 10
        nIndicator = 100 + (nTwoWayIndicator * 10) + (ThisWorkbook.m_Settings.ConnectedMeter)
        ' Tens digits 1 to 3 pick ReturnLossA for meter 1 and ReturnLossB for meter 2, e.g. 2 and
        ' meter 2 give 122. Any other tens digit leaves LocalReturnLoss Nothing.
        Select Case nIndicator
            Case 111
                LocalReturnLoss = ReturnLossA
            Case 112
                LocalReturnLoss = ReturnLossB
            Case 121
                LocalReturnLoss = ReturnLossA
            Case 122
                LocalReturnLoss = ReturnLossB
            Case 131
                LocalReturnLoss = ReturnLossA
            Case 132
                LocalReturnLoss = ReturnLossB
        End Select

        Try
            ' The sheet is unlocked before formulas are written and pasted.
            Unlock()

            ' Formulas are written for the first fibre's rows; the copies below depend on those
            ' rows being filled first.
            InsertFormula(True)
            If ThisWorkbook.m_CableDetails.FibreCount > 1 Then 'copies the formulas to the rest of the fibres
                Dim LastEndofWavelength As Integer
                Dim LastEndofFibre As Integer
                LastEndofWavelength = ThisWorkbook.m_Settings.NumOfWavelength
                ' Each fibre takes NumOfWavelength rows, e.g. 4 fibres at 2 wavelengths give rows
                ' 1 to 8, and rows 1 to 2 are pasted into rows 3 to 8.
                LastEndofFibre = ThisWorkbook.m_CableDetails.FibreCount * ThisWorkbook.m_Settings.NumOfWavelength


                ' Copy and paste keep the first fibre's relative formulas, so each pasted row
                ' refers to its own fibre's data.
                m_LDSheet.Range(LinkLossAtoB.Range(1, 1), LinkLossAtoB.Range(LastEndofWavelength, 1)).Copy()
                m_LDSheet.Range(LinkLossAtoB.Range((LastEndofWavelength + 1), 1), LinkLossAtoB.Range(LastEndofFibre, 1)).PasteSpecial(Excel.XlPasteType.xlPasteAll, Excel.XlPasteSpecialOperation.xlPasteSpecialOperationNone)

                m_LDSheet.Range(LinkLossBtoA.Range(1, 1), LinkLossBtoA.Range(LastEndofWavelength, 1)).Copy()
                m_LDSheet.Range(LinkLossBtoA.Range((LastEndofWavelength + 1), 1), LinkLossBtoA.Range(LastEndofFibre, 1)).PasteSpecial(Excel.XlPasteType.xlPasteAll, Excel.XlPasteSpecialOperation.xlPasteSpecialOperationNone)

                m_LDSheet.Range(LinkLossAverage.Range(1, 1), LinkLossAverage.Range(LastEndofWavelength, 1)).Copy()
                m_LDSheet.Range(LinkLossAverage.Range((LastEndofWavelength + 1), 1), LinkLossAverage.Range(LastEndofFibre, 1)).PasteSpecial(Excel.XlPasteType.xlPasteAll, Excel.XlPasteSpecialOperation.xlPasteSpecialOperationNone)

                ' The margin and pass/fail copies have their own handler that ignores errors, so a
                ' failure here skips the rest of this group but does not stop the clipboard
                ' clearing or the colouring.
                Try
                    m_LDSheet.Range(ILMargin.Range(1, 1), ILMargin.Range(LastEndofWavelength, 1)).Copy()
                    m_LDSheet.Range(ILMargin.Range((LastEndofWavelength + 1), 1), ILMargin.Range(LastEndofFibre, 1)).PasteSpecial(Excel.XlPasteType.xlPasteAll, Excel.XlPasteSpecialOperation.xlPasteSpecialOperationNone)

                    m_LDSheet.Range(ORLMargin.Range(1, 1), ORLMargin.Range(LastEndofWavelength, 1)).Copy()
                    m_LDSheet.Range(ORLMargin.Range((LastEndofWavelength + 1), 1), ORLMargin.Range(LastEndofFibre, 1)).PasteSpecial(Excel.XlPasteType.xlPasteAll, Excel.XlPasteSpecialOperation.xlPasteSpecialOperationNone)

                    m_LDSheet.Range(PassFailTest.Range(1, 1), PassFailTest.Range(LastEndofWavelength, 1)).Copy()
                    m_LDSheet.Range(PassFailTest.Range((LastEndofWavelength + 1), 1), PassFailTest.Range(LastEndofFibre, 1)).PasteSpecial(Excel.XlPasteType.xlPasteAll, Excel.XlPasteSpecialOperation.xlPasteSpecialOperationNone)
                Catch ex As Exception
                End Try

                'do not wanted the Fibre number to be automatically copied

                'Clear the Clipboard
                General.KitsWorkbook.Application.CutCopyMode = 0

                ' Selecting a cell after the paste leaves the sheet on a fixed cell.
                m_LDSheet.Range("A4").Select()
            End If

            ' Column colours are reapplied for the current settings, also when there is only one
            ' fibre.
            LDSetDataColumnColor()


        Catch ex As Exception
            ' Any error in unlocking, inserting or copying is reported with code 31 and stops the
            ' remaining steps.
            LorraTra.General.GerrorMessenger(ModNum, 31, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' An event code of 1 means a mouse click; any other value is handled as a key event.
    ''' </summary>
    Function CellTypeCheck(ByVal Target As Excel.Range, ByVal iEvent As Integer) As LDCell
        'Determine which Datacell have been selected
        If iEvent = 1 Then
            CellTypeCheck = CellTypeCheckOnClick(Target)
        Else
            CellTypeCheck = CellTypeCheckOnKey(Target)
        End If
    End Function

    ''' <summary>
    ''' Returns Nothing unless Target is a single cell in a data column that passes its TestColumn
    ''' check and is also allowed by the current mode or local cells.
    ''' </summary>
    Private Function CellTypeCheckOnClick(ByVal Target As Excel.Range) As LDCell
        Dim SelectedCell As LDCell
        CellTypeCheckOnClick = Nothing

        ' A multi-cell selection is never treated as a data cell.
        If Target.Cells.Count > 1 Then Exit Function

        ' Each data range has its own TestColumn index: 0 and 1 for power, 2 and 3 for reference,
        ' 4 and 5 for return loss. A failed check returns Nothing.
        If General.KitsApplication.Intersect(Target, ReferenceA.Range) IsNot Nothing Then
            If Not TestColumn(2) Then Exit Function

            SelectedCell = LDCell.ReferenceA
        ElseIf General.KitsApplication.Intersect(Target, ReferenceB.Range) IsNot Nothing Then
            If Not TestColumn(3) Then Exit Function

            SelectedCell = LDCell.ReferenceA
        ElseIf General.KitsApplication.Intersect(Target, PowerA.Range) IsNot Nothing Then
            If Not TestColumn(0) Then Exit Function

            SelectedCell = LDCell.PowerA
        ElseIf General.KitsApplication.Intersect(Target, PowerB.Range) IsNot Nothing Then
            If Not TestColumn(1) Then Exit Function

            SelectedCell = LDCell.PowerA
        ElseIf General.KitsApplication.Intersect(Target, ReturnLossA.Range) IsNot Nothing Then
            If Not TestColumn(4) Then Exit Function

            SelectedCell = LDCell.ReturnLossA
        ElseIf General.KitsApplication.Intersect(Target, ReturnLossB.Range) IsNot Nothing Then
            If Not TestColumn(5) Then Exit Function

            SelectedCell = LDCell.ReturnLossA
        End If

        Try
            ' In two-way auto-test mode the local-cell limits do not apply and the matched cell is
            ' returned straight away.
            If ThisWorkbook.m_tester.netMeter.AutoTestTwoWayMode() Then
                CellTypeCheckOnClick = SelectedCell
                Exit Function
            End If

            ' Otherwise the click must fall in a range that SettingsChanged chose as local. The
            ' IsNot Nothing tests cover codes that left a field unset.
            If LocalReference IsNot Nothing AndAlso General.KitsApplication.Intersect(Target, LocalReference.Range) IsNot Nothing Then
                CellTypeCheckOnClick = SelectedCell
                Exit Function
            End If

            If LocalPower IsNot Nothing AndAlso General.KitsApplication.Intersect(Target, LocalPower.Range) IsNot Nothing Then
                CellTypeCheckOnClick = SelectedCell
                Exit Function
            End If

            If LocalReturnLoss IsNot Nothing AndAlso General.KitsApplication.Intersect(Target, LocalReturnLoss.Range) IsNot Nothing Then
                CellTypeCheckOnClick = SelectedCell
            End If
        Catch ex As Exception
            ' Errors are reported with code 32. The result stays Nothing because nothing was
            ' assigned to it before the failing call.
            LorraTra.General.GerrorMessenger(ModNum, 32, ex.Message)
        End Try
    End Function

End Class

End Namespace
