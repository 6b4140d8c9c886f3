' Takes meter readings for a worksheet row and writes them into the live data columns, then stamps
' the row's test time. Rows come in groups of NumOfWavelength consecutive rows, one row per
' wavelength, so the automatic tests fill a whole group from the record array that m_tester
' returns. The manual path reads the meter once for the clicked row. Each path first asks
' AskOverwrite about existing cells, writes through SetCell or direct cell assignment, and ends in
' FillTestTime, which passes on the overwrite answer to decide the retest colour.
Imports LanreLix.Helper
Imports WelsaNix.General
Imports Microsoft.Office.Interop

Namespace TaltaDor
Partial Public Class LiveDatacells

    Private Sub AutotestTwoWay(ByVal eRow As Integer)

        Dim Atr As WelsaNix.AutotestReceiveData
        Dim I As Integer
        Dim Overwrite As Integer = 0
        Dim Ehanceschecker As EnableThemingInScope = Nothing
        ' iRow is first the row's 1-based position inside its wavelength group and then the row
        ' just above the group; with NumOfWavelength 3 and eRow 5, (4 Mod 3)+1 = 2, so iRow
        ' becomes 3 and the group is rows 4 to 6.
        Dim iRow As Integer = (eRow - 1) Mod ThisWorkbook.m_Settings.NumOfWavelength + 1
        iRow = eRow - iRow

        ' The columns are checked in TestColumn order 0 to 5, matching PowerA, PowerB, ReferenceA,
        ' ReferenceB, ReturnLossA, ReturnLossB. Once AskOverwrite returns non-zero, no further
        ' cells are asked about. A result of 2 leaves before the meter is touched.
        For I = 1 To ThisWorkbook.m_Settings.NumOfWavelength
            If Overwrite = 0 And TestColumn(0) Then _
                Overwrite = AskOverwrite(PowerA.Range(iRow + I, 1).Value)
            If Overwrite = 2 Then Exit Sub
            If Overwrite = 0 And TestColumn(1) Then _
                Overwrite = AskOverwrite(PowerB.Range(iRow + I, 1).Value)
            If Overwrite = 2 Then Exit Sub
            If Overwrite = 0 And TestColumn(2) Then _
                Overwrite = AskOverwrite(ReferenceA.Range(iRow + I, 1).Value)
            If Overwrite = 2 Then Exit Sub
            If Overwrite = 0 And TestColumn(3) Then _
                Overwrite = AskOverwrite(ReferenceB.Range(iRow + I, 1).Value)
            If Overwrite = 2 Then Exit Sub
            If Overwrite = 0 And TestColumn(4) Then _
                Overwrite = AskOverwrite(ReturnLossA.Range(iRow + I, 1).Value)
            If Overwrite = 2 Then Exit Sub
            If Overwrite = 0 And TestColumn(5) Then _
                Overwrite = AskOverwrite(ReturnLossB.Range(iRow + I, 1).Value)
            If Overwrite = 2 Then Exit Sub
        Next

        Try
            Ehanceschecker = New EnableThemingInScope(True)

            ' When the meter is on hold, the hold is released before the test; with
            ' EnableRemoteHold the frmOnHold form is shown first and its result can cancel the
            ' test or switch the setting off.
            If ThisWorkbook.m_tester.netMeter.Hold Then
                If ThisWorkbook.m_Settings.EnableRemoteHold Then
                    Dim f As New WelsaNix.frmOnHold
                    f.Show()
                    Application.DoEvents()
                    ' Exit Sub here still runs the Finally block, so the theming scope is disposed
                    ' and the cursor restored.
                    If f.DialogResult = DialogResult.Cancel Then f.Dispose() : Exit Sub
                    If f.EnableRemoteHold = True Then ThisWorkbook.m_Settings.EnableRemoteHold = False
                    f.Dispose()
                    ThisWorkbook.m_tester.netMeter.Hold(False)
                Else
                    ThisWorkbook.m_tester.netMeter.Hold(False)
                End If

            End If
            Application.DoEvents()
            SetWaitCursor()

            Dim workStart As DateTime = Now
            Atr = ThisWorkbook.m_tester.Autotest2WayReceive()     'Iterate once for round trip
            Dim workEnd As DateTime = Now
            If Not Atr Is Nothing Then
                ' Do the processing
                iRow = (eRow - 1) Mod ThisWorkbook.m_Settings.NumOfWavelength + 1

                For I = 0 To ThisWorkbook.m_Settings.NumOfWavelength - 1
                    ' Only records marked FreshRead are written, so other rows keep what they
                    ' held.
                    If Atr.atD(I).FreshRead Then _
                        FillTwoWayTestData(Atr.atD(I), eRow - iRow + 1 + I, Overwrite)
                Next
                ' The hold is put back only after a non-Nothing result was processed.
                If ThisWorkbook.m_Settings.EnableRemoteHold Then ThisWorkbook.m_tester.netMeter.Hold(True)
            End If
        Catch Exp As Exception
            GerrorMessenger(ModNum, 34, Exp.Message)
        Finally
            If Not Ehanceschecker Is Nothing Then Ehanceschecker.Dispose()
            RestoreCursor()
        End Try
    End Sub

    Private Sub AutotestOneWay(ByVal eRow As Integer)

        Dim Atr As WelsaNix.AutotestReceiveData
        Dim I As Integer
        Dim Overwrite As Integer = 0
        Dim Ehanceschecker As EnableThemingInScope = Nothing

        ' Same group arithmetic as in AutotestTwoWay; only LocalReference and LocalPower are
        ' checked, and a column that is Nothing is skipped.
        Dim iRow As Integer = (eRow - 1) Mod ThisWorkbook.m_Settings.NumOfWavelength + 1
        iRow = eRow - iRow

        For I = 1 To ThisWorkbook.m_Settings.NumOfWavelength
            If Overwrite = 0 And Not LocalReference Is Nothing Then _
                Overwrite = AskOverwrite(LocalReference.Range(iRow + I, 1).Value)
            If Overwrite = 2 Then Exit Sub
            If Overwrite = 0 And Not LocalPower Is Nothing Then _
                Overwrite = AskOverwrite(LocalPower.Range(iRow + I, 1).Value)
            If Overwrite = 2 Then Exit Sub
        Next

        Try
            Ehanceschecker = New EnableThemingInScope(True)

            If ThisWorkbook.m_tester.netMeter.Hold Then
                If ThisWorkbook.m_Settings.EnableRemoteHold Then

                    Dim f As New WelsaNix.frmOnHold
                    f.Show()
                    Application.DoEvents()
                    If f.DialogResult = DialogResult.Cancel Then f.Dispose() : Exit Sub
                    If f.EnableRemoteHold = True Then ThisWorkbook.m_Settings.EnableRemoteHold = False
                    f.Dispose()
                    ThisWorkbook.m_tester.netMeter.Hold(False)
                Else
                    ThisWorkbook.m_tester.netMeter.Hold(False)
                End If
            End If
            Application.DoEvents()
            SetWaitCursor()
            Atr = ThisWorkbook.m_tester.Autotest1WayReceive()     'Iterate once for round trip

            If Not Atr Is Nothing Then
                ' Writes the returned records into the group's rows from first to last; it follows
                ' the same group indexing as the two-way test.
                iRow = (eRow - 1) Mod ThisWorkbook.m_Settings.NumOfWavelength + 1
                For I = 0 To ThisWorkbook.m_Settings.NumOfWavelength - 1
                    If Atr.atD(I).FreshRead Then _
                    FillOneWayTestData(Atr.atD(I), eRow - iRow + 1 + I, Overwrite)
                Next
                If ThisWorkbook.m_Settings.EnableRemoteHold Then ThisWorkbook.m_tester.netMeter.Hold(True)
            End If
        Catch Exp As Exception
            GerrorMessenger(ModNum, 35, Exp.Message)
        Finally
            If Not Ehanceschecker Is Nothing Then Ehanceschecker.Dispose()
            RestoreCursor()
        End Try

    End Sub

    Private Sub NoneAutoTest(ByVal eRow As Integer, ByVal enumCell As LDCell)
        Dim DoPowerReference As Boolean
        Dim dLoss As Double
        Dim dPower As Double
        Dim dReference As Double
        Dim Rng As Excel.Range = Nothing
        Dim Ref As Excel.Range = Nothing
        Dim Rl As Excel.Range = Nothing
        Dim OverWrite As Integer
        OverWrite = 0

        Try
            ' The meter's wavelength is set from the row's TestWavelength cell; power is then read
            ' again inside the branch for the row's cells.
            dPower = ThisWorkbook.m_tester.netMeter.Power
            ThisWorkbook.m_tester.netMeter.Wavelength(TestWavelength.Range(eRow, 1).value)
            ' PowerA and ReferenceA both fill the power and reference cells. The overwrite
            ' question is asked for the power cell first and for the reference cell only if that
            ' returned 0.
            If enumCell = LDCell.ReferenceA Or enumCell = LDCell.PowerA Then
                DoPowerReference = True
                If Not LocalPower Is Nothing Then
                    dPower = ThisWorkbook.m_tester.netMeter.Power
                    Rng = LocalPower.Range(eRow, 1)
                    OverWrite = AskOverwrite(Rng.Value)
                End If
                If Not LocalReference Is Nothing Then
                    dReference = ThisWorkbook.m_tester.netMeter.Reference
                    Ref = LocalReference.Range(eRow, 1)
                    If OverWrite = 0 Then OverWrite = AskOverwrite(Ref.Value)
                End If
            ElseIf enumCell = LDCell.ReturnLossA Then
                DoPowerReference = False
                If Not LocalReturnLoss Is Nothing Then
                    ' Return loss is stored as a positive magnitude.
                    dLoss = Math.Abs(ThisWorkbook.m_tester.netMeter.ReturnLoss)
                    Rl = LocalReturnLoss.Range(eRow, 1)
                    OverWrite = AskOverwrite(Rl.Value)
                End If
            End If
        Catch Exp As Exception
            GerrorMessenger(ModNum, 36, Exp.Message)
            Exit Sub
        End Try
        ' An answer of 2 leaves before any cell is changed.
        If OverWrite = 2 Then Exit Sub
        ' Events stay off while the cells are written and are always turned back on in Finally.
        KitsApplication.EnableEvents = False
        Try
            If DoPowerReference = True Then
                ' Readings below -70 are stored as -70.0, so -82.4 becomes -70.0; return loss
                ' above 75 is stored as 75.0.
                If Not LocalPower Is Nothing Then Rng.Value = IIf(dPower < -70, -70.0, dPower)
                If Not LocalReference Is Nothing Then Ref.Value = IIf(dReference < -70, -70.0, dReference)
            Else
                If Not LocalReturnLoss Is Nothing Then Rl.Value = IIf(dLoss > 75, 75.0, dLoss)
            End If
            FillTestTime(eRow, OverWrite)
        Catch Exp As Exception
            GerrorMessenger(ModNum, 37, Exp.Message)
        Finally
            KitsApplication.EnableEvents = True
        End Try
    End Sub

    ''' <summary>
    ''' Writes one of two values rounded to two decimals, for example 3.456 becomes 3.46. AValue is
    ''' written when ConnectedMeter is 1 and BValue otherwise. A Nothing column writes nothing.
    ''' </summary>
    Private Sub SetCell(ByVal row As Integer, ByVal Column As LiveDataDataColumn, _
                       ByVal AValue As Double, ByVal BValue As Double)
        Try
            KitsApplication.EnableEvents = False
            If Not Column Is Nothing Then
                Dim PCell As Excel.Range = Column.Range(row, 1)
                If ThisWorkbook.m_Settings.ConnectedMeter = 1 Then
                    PCell.Value = Math.Round(AValue, 2)
                Else
                    PCell.Value = Math.Round(BValue, 2)
                End If
            End If
        Catch Exp As Exception
            GerrorMessenger(ModNum, 38, Exp.Message)
        Finally
            KitsApplication.EnableEvents = True
        End Try
    End Sub

    ''' <summary>
    ''' Each A/B column pair gets the local and remote readings in swapped order, so with
    ''' ConnectedMeter 1 PowerA gets PowerReading and PowerB gets RemotePowerReading, and with any
    ''' other meter the sides are reversed.
    ''' </summary>
    Public Sub FillTwoWayTestData(ByVal atD As WelsaNix.AutotestReceiveData.AutotestRecord, ByVal row As Integer, ByVal iOverWrite As Integer)
        Try
            If TestColumn(0) Then SetCell(row, PowerA, atD.PowerReading, atD.RemotePowerReading)
            If TestColumn(1) Then SetCell(row, PowerB, atD.RemotePowerReading, atD.PowerReading)
            If TestColumn(2) Then SetCell(row, ReferenceA, atD.LocalRef, atD.RemoteRef)
            If TestColumn(3) Then SetCell(row, ReferenceB, atD.RemoteRef, atD.LocalRef)
            If TestColumn(4) Then SetCell(row, ReturnLossA, Math.Abs(atD.ReturnLoss), Math.Abs(atD.RemoteReturnLoss))
            If TestColumn(5) Then SetCell(row, ReturnLossB, Math.Abs(atD.RemoteReturnLoss), Math.Abs(atD.ReturnLoss))
            FillTestTime(row, iOverWrite)
        Catch Exp As Exception
            GerrorMessenger(ModNum, 39, Exp.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Values are written as received, without the rounding SetCell applies.
    ''' </summary>
    Private Sub FillOneWayTestData(ByVal atd As WelsaNix.AutotestReceiveData.AutotestRecord, _
                                   ByVal row As Integer, ByVal iOverWrite As Integer)

        Try
            If Not LocalPower Is Nothing Then _
                LocalPower.Range(row, 1).value = atd.PowerReading
            If Not LocalReference Is Nothing Then _
                LocalReference.Range(row, 1).value = atd.LocalRef
            FillTestTime(row, iOverWrite)
        Catch Exp As Exception
            GerrorMessenger(ModNum, 40, Exp.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Stamps the row's TestTime cell only when every result column needed by TestDirections holds
    ''' a number. The units digit selects link-loss checks and the tens digit selects return-loss
    ''' checks.
    ''' </summary>
    Public Sub FillTestTime(ByVal row As Integer, ByVal iOverWrite As Integer)

        Try
            Dim dateCell As Excel.Range
            Dim temp As String

            If TestTime Is Nothing Then Return
            ' Units digit 1 needs A to B, 2 needs B to A, and 0 or 3 needs both; for
            ' TestDirections 31 the units digit is 1, so only LinkLossAtoB is checked here.
            Select Case ThisWorkbook.m_Settings.TestDirections Mod 10
                Case 1
                    If Not IsNumeric(LinkLossAtoB.Range(row, 1).Value) Then Exit Sub
                Case 2
                    If Not IsNumeric(LinkLossBtoA.Range(row, 1).Value) Then Exit Sub
                Case 0, 3
                    If Not IsNumeric(LinkLossAtoB.Range(row, 1).Value) Then Exit Sub
                    If Not IsNumeric(LinkLossBtoA.Range(row, 1).Value) Then Exit Sub
            End Select
            ' Tens digit 1 needs ReturnLossA, 2 needs ReturnLossB and 3 needs both. For 31 both
            ' must be numeric; a tens digit of 0 adds no check.
            Select Case ThisWorkbook.m_Settings.TestDirections \ 10
                Case 1
                    If Not IsNumeric(ReturnLossA.Range(row, 1).Value) Then Exit Sub
                Case 2
                    If Not IsNumeric(ReturnLossB.Range(row, 1).Value) Then Exit Sub
                Case 3
                    If Not IsNumeric(ReturnLossA.Range(row, 1).Value) Then Exit Sub
                    If Not IsNumeric(ReturnLossB.Range(row, 1).Value) Then Exit Sub
            End Select

            dateCell = TestTime.Range(row, 1)
            temp = dateCell.Value
            ' The stamp reads as yyMMdd/HH:mm:ss.
            dateCell.Value = Format(Now(), "yyMMdd") & "/" & Format(Now(), "HH:mm:ss")
            ' The retest colour is applied only when the overwrite answer was 1 and the cell
            ' already held a time.
            If iOverWrite = 1 And (Not temp = "") Then dateCell.Interior.ColorIndex = LDRetestedColor
        Catch Exp As Exception
            GerrorMessenger(ModNum, 41, Exp.Message)
        Finally

        End Try
    End Sub
    ''' <summary>
    ''' Calls TestedCellColor on the first row of each fibre's group; with m_DataRow 10, two
    ''' wavelengths and three fibres that is rows 10, 12 and 14, and a FibreCount of 0 calls
    ''' nothing.
    ''' </summary>
    Public Sub UpdateTestedCellColor()
        Dim I As Integer
        For I = 0 To ThisWorkbook.m_CableDetails.FibreCount - 1
            TestedCellColor(m_DataRow + I * ThisWorkbook.m_Settings.NumOfWavelength)
        Next
    End Sub
End Class
End Namespace
