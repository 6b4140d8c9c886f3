' Records optical test readings into the live-data worksheet, either from the meter's automatic
' test or from a single manual reading. LiveDataCapture is the entry point: it turns a worksheet
' row into a data-row index and picks manual fill, two-way autotest, one-way autotest or a single
' live reading. The autotest paths first ask about overwriting the wavelength group, clear any
' meter hold, receive one record per wavelength, and write the fresh ones through the Fill
' routines. Every path ends in FillTestTime. Worksheet events are switched off around cell writes,
' and any exception goes to GerrorMessenger.
Option Strict Off
Option Explicit On

Imports LorraTra
Imports LorraTra.General
Imports System.Windows.Forms
Imports Excel = Microsoft.Office.Interop.Excel

Namespace SelvaRo
Partial Public Class LiveDatacells

    ' Data cell variables

    'Column Cell, each have a range and TagType name


#Region "Data Entry and Autotesting in LiveData sheet part "
    '*********************************************************************************************
    'Part 4:  Data Entry and Auto Testing
    '*********************************************************************************************

    Private Function CellTypeCheckOnKey(ByVal Target As Excel.Range) As LDCell
        ' Stays 0 when Target touches none of the six columns. The first column that intersects
        ' wins, so the checks run in order: reference, power, return loss.
        Dim LDCellType As LDCell
        LDCellType = 0
        Try

            If Not General.KitsApplication.Intersect(Target, ReferenceA.Range) Is Nothing Then
                LDCellType = LDCell.ReferenceA
                Exit Try
            End If

            If Not General.KitsApplication.Intersect(Target, ReferenceB.Range) Is Nothing Then
                ' The B column reports the same value as the A column. Callers therefore learn
                ' only the kind of measurement, not the side.
                LDCellType = LDCell.ReferenceA
                Exit Try
            End If

            If Not General.KitsApplication.Intersect(Target, PowerA.Range) Is Nothing Then
                LDCellType = LDCell.PowerA
                Exit Try
            End If

            If Not General.KitsApplication.Intersect(Target, PowerB.Range) Is Nothing Then
                LDCellType = LDCell.PowerA
                Exit Try
            End If

            If Not General.KitsApplication.Intersect(Target, ReturnLossA.Range) Is Nothing Then
                LDCellType = LDCell.ReturnLossA
                Exit Try
            End If

            If Not General.KitsApplication.Intersect(Target, ReturnLossB.Range) Is Nothing Then
                LDCellType = LDCell.ReturnLossA
                Exit Try
            End If
        Catch Except As Exception
            GerrorMessenger(ModNum, 21, Except.Message)
        End Try
        Return LDCellType
    End Function

    Public Sub ManualDataEntry_unused(ByVal iLastRow As Integer)
        ' Converts the sheet row to a 1-based data-row index before stamping the test time. For
        ' example, with m_DataRow = 10, sheet row 12 becomes index 3.
        FillTestTime(iLastRow - m_DataRow + 1, 1)
        RecalcMinMaxLoss()
        TestedCellColor(iLastRow)
    End Sub

    Public Sub LiveDataCapture(ByVal Target As Excel.Range, ByVal enumCell As LDCell, ByVal iEvent As Integer)
        Dim iRow As Integer

        ' Not binds tighter than And here. With no meter link, only the automatic events (iEvent
        ' below 2) are dropped; manual edits (2 and above) still get processed.
        If Not ThisWorkbook.m_tester.netMeter.LinkState And iEvent < 2 Then Exit Sub

        Try
            ' iRow is relative to the first data row. TestedCellColor below still takes the
            ' absolute sheet row.
            iRow = Target.Row - m_DataRow + 1
            If iEvent >= 2 Then
                If enumCell = LDCell.ReturnLossA Then
                    If IsNumeric(Target.Value) Then
                        ' Return loss is kept as a positive number, so a typed -35 is stored as
                        ' 35.
                        If Target.Value < 0 Then
                            Target.Value = -Target.Value
                        End If
                    End If
                End If
                ' Event 2 stamps the time with overwrite flag 0; higher events pass 1.
                If iEvent = 2 Then
                    FillTestTime(iRow, 0)
                Else
                    FillTestTime(iRow, 1)
                End If
            Else
                If ThisWorkbook.m_tester.netMeter.AutoTestTwoWayMode Then
                    AutotestTwoWay(iRow)
                Else
                    ' One-way autotest runs only from a power or reference cell. A return-loss
                    ' cell in autotest mode falls through to a single live reading.
                    If ThisWorkbook.m_tester.netMeter.AutoTestMode And (enumCell = LDCell.PowerA Or enumCell = LDCell.ReferenceA) Then
                        AutotestOneWay(iRow)
                    Else
                        NoneAutoTest(iRow, enumCell)
                    End If
                End If
            End If
            RecalcMinMaxLoss()

            If iEvent <= 2 Then
                ' For events up to 2, the remote serial number goes to terminal B's source when
                ' meter 1 is connected and to terminal A's otherwise.
                If ThisWorkbook.m_Settings.ConnectedMeter = 1 Then
                    JobDetailCells.TerminalB.SourceSN.Value = GetRemoteSN()
                Else
                    JobDetailCells.TerminalA.SourceSN.Value = GetRemoteSN()
                End If
            End If
            TestedCellColor(Target.Row)
        Catch Except As Exception
            GerrorMessenger(ModNum, 33, Except.Message)
        End Try
    End Sub

    Private Sub AutotestTwoWay(ByVal eRow As Integer)
        Dim AutoTestData As AutotestReceiveData
        Dim iRetVal As Integer = 0  'User return value, indicate the user decision to overwrite.
        Dim EnableTheming As EnableThemingInScope = Nothing
        Dim i As Integer
        Dim iRowOffset As Integer

        ' Test the first cell to see if the fill test answer is to yes
        iRowOffset = (eRow - 1) Mod ThisWorkbook.m_Settings.NumOfWavelength + 1
        iRowOffset = eRow - iRowOffset

        For i = 1 To ThisWorkbook.m_Settings.NumOfWavelength
            ' Asking goes on while AskOverwrite returns 0. Any other answer stops further prompts
            ' and is later passed to FillTestTime, and 2 abandons the whole capture.
            If iRetVal = 0 And TestColumn(0) Then
                iRetVal = AskOverwrite(PowerA.Range(iRowOffset + i, 1).Value)
            End If
            If iRetVal = 2 Then Exit Sub

            If iRetVal = 0 And TestColumn(1) Then
                iRetVal = AskOverwrite(PowerB.Range(iRowOffset + i, 1).Value)
            End If
            If iRetVal = 2 Then Exit Sub

            If iRetVal = 0 And TestColumn(2) Then
                iRetVal = AskOverwrite(ReferenceA.Range(iRowOffset + i, 1).Value)
            End If
            If iRetVal = 2 Then Exit Sub

            If iRetVal = 0 And TestColumn(3) Then
                iRetVal = AskOverwrite(ReferenceB.Range(iRowOffset + i, 1).Value)
            End If
            If iRetVal = 2 Then Exit Sub

            If iRetVal = 0 And TestColumn(4) Then
                iRetVal = AskOverwrite(ReturnLossA.Range(iRowOffset + i, 1).Value)
            End If
            If iRetVal = 2 Then Exit Sub

            If iRetVal = 0 And TestColumn(5) Then
                iRetVal = AskOverwrite(ReturnLossB.Range(iRowOffset + i, 1).Value)
            End If
            If iRetVal = 2 Then Exit Sub
        Next i

        Dim frmp As frmOnHold
        Dim Ex As Exception

        Try
            EnableTheming = New EnableThemingInScope(True)

            ' A held meter must be released before receiving. When remote hold is enabled, the
            ' operator confirms through frmOnHold first, and Cancel leaves the hold in place.
            If ThisWorkbook.m_tester.netMeter.Hold Then
                If ThisWorkbook.m_Settings.EnableRemoteHold Then
                    frmp = New frmOnHold
                    frmp.ShowDialog()
                    System.Windows.Forms.Application.DoEvents()
                    'Wait for the operator to acknowledge the popup form.
                    If frmp.DialogResult = DialogResult.Cancel Then
                        frmp.Dispose()
                        ' Exiting inside the Try still runs the Finally block, which disposes the
                        ' theming scope and restores the cursor.
                        Exit Sub
                    Else
                        ' The form's EnableRemoteHold choice switches the remote-hold setting off
                        ' for later tests.
                        If frmp.EnableRemoteHold Then ThisWorkbook.m_Settings.EnableRemoteHold = False
                        frmp.Dispose()
                        ThisWorkbook.m_tester.netMeter.Hold(False)
                    End If
                Else
                    ThisWorkbook.m_tester.netMeter.Hold(False)
                End If
            End If

            System.Windows.Forms.Application.DoEvents()
            SetWaitCursor() ' special wait cursor used because 
            ' App.StartMode = StartModeConstants.vbRunModeStandalone
            ' always returns a vbstandalone runmode

            AutoTestData = ThisWorkbook.m_tester.Autotest2WayReceive()
            'If the test data is obtained successfully then fill the testing data in the excel
            If Not AutoTestData Is Nothing Then
                'Determine the first test row
                iRowOffset = (eRow - 1) Mod ThisWorkbook.m_Settings.NumOfWavelength + 1
                ' This time iRowOffset is the row's 1-based position in its group. So eRow -
                ' iRowOffset + 1 is the group's first row: 5 - 2 + 1 = 4, and records 0, 1 and 2
                ' fill rows 4, 5 and 6. Only records flagged FreshRead are written.
                For i = 0 To ThisWorkbook.m_Settings.NumOfWavelength - 1
                    If AutoTestData.atD(i).FreshRead Then
                        FillTwoWayTestData(AutoTestData.atD(i), eRow - iRowOffset + 1 + i, iRetVal)
                    End If
                Next i
                ' The meter is put back on hold only after a successful receive, ready for the
                ' next group.
                If ThisWorkbook.m_Settings.EnableRemoteHold Then ThisWorkbook.m_tester.netMeter.Hold(True)
            End If

        Catch Ex
            GerrorMessenger(ModNum, 34, Ex.Message)
        Finally
            If Not EnableTheming Is Nothing Then EnableTheming.Dispose()
            RestoreCursor()
        End Try

    End Sub

    ' Auto test one way function
    Private Sub AutotestOneWay(ByVal eRow As Integer)
        Dim AutoTestData As AutotestReceiveData
        Dim iRetVal As Integer = 0  'User return value, indicate the user decision to overwrite.
        Dim EnableTheming As EnableThemingInScope = Nothing
        Dim i As Integer
        Dim iRowOffset As Integer

        ' Test the first cell to see if the fill test answer is to yes
        iRowOffset = (eRow - 1) Mod ThisWorkbook.m_Settings.NumOfWavelength + 1
        ' The group computation matches AutotestTwoWay. Only the local reference and local power
        ' columns are checked, and only when those columns exist.
        iRowOffset = eRow - iRowOffset
        For i = 1 To ThisWorkbook.m_Settings.NumOfWavelength
            If iRetVal = 0 And Not LocalReference Is Nothing Then
                iRetVal = AskOverwrite(LocalReference.Range(iRowOffset + i, 1).Value)
            End If
            If iRetVal = 2 Then Exit Sub

            If iRetVal = 0 And Not LocalPower Is Nothing Then
                iRetVal = AskOverwrite(LocalPower.Range(iRowOffset + i, 1).Value)
            End If
            If iRetVal = 2 Then Exit Sub
        Next i

        Dim frmp As frmOnHold
        Dim Ex As Exception

        Try
            EnableTheming = New EnableThemingInScope(True)

            If ThisWorkbook.m_tester.netMeter.Hold Then
                If ThisWorkbook.m_Settings.EnableRemoteHold Then
                    frmp = New frmOnHold
                    frmp.ShowDialog()
                    System.Windows.Forms.Application.DoEvents()
                    'Wait for the operator to acknowledge the popup form.
                    If frmp.DialogResult = DialogResult.Cancel Then
                        frmp.Dispose()
                        Exit Sub
                    Else
                        If frmp.EnableRemoteHold Then ThisWorkbook.m_Settings.EnableRemoteHold = False
                        frmp.Dispose()
                        ThisWorkbook.m_tester.netMeter.Hold(False)
                    End If
                Else
                    ThisWorkbook.m_tester.netMeter.Hold(False)
                End If
            End If

            System.Windows.Forms.Application.DoEvents()
            SetWaitCursor() ' special wait cursor used because 
            ' App.StartMode = StartModeConstants.vbRunModeStandalone
            ' always returns a vbstandalone runmode

            AutoTestData = ThisWorkbook.m_tester.Autotest1WayReceive()
            'If the test data is obtained successfully then fill the testing data in the excel
            If Not AutoTestData Is Nothing Then

                'Determine the first test row
                iRowOffset = (eRow - 1) Mod ThisWorkbook.m_Settings.NumOfWavelength + 1

                ' Record i goes to the i-th row of the group that contains eRow. Records without
                ' FreshRead leave their row untouched.
                For i = 0 To ThisWorkbook.m_Settings.NumOfWavelength - 1
                    If AutoTestData.atD(i).FreshRead Then
                        FillOneWayTestData(AutoTestData.atD(i), eRow - iRowOffset + 1 + i, iRetVal)
                    End If
                Next i
                If ThisWorkbook.m_Settings.EnableRemoteHold Then ThisWorkbook.m_tester.netMeter.Hold(True)
            End If

        Catch Ex
            GerrorMessenger(ModNum, 35, Ex.Message)
        Finally
            If Not EnableTheming Is Nothing Then EnableTheming.Dispose()
            RestoreCursor()
        End Try

    End Sub

    Private Sub NoneAutoTest(ByVal eRow As Integer, ByVal enumCell As LDCell)
        Dim Overwrite As Integer
        Dim Ref, RL As Double
        Dim LocalIsSource As Boolean
        Dim P As Double
        Dim RangeP As Excel.Range = Nothing
        Dim RangeRef As Excel.Range = Nothing
        Dim RangeRL As Excel.Range = Nothing
        Dim bKeepOn As Boolean

        Overwrite = 0  'User return value, indicate the user decision to overwrite.

        Try

            ' Reads the power before the meter wavelength is set to this row's wavelength. The
            ' source branch reads the power again after the change.
            P = ThisWorkbook.m_tester.netMeter.Power
            ' The meter is tuned to the wavelength stored in this row's test-wavelength cell
            ' before any reading is taken.
            ThisWorkbook.m_tester.netMeter.Wavelength(TestWavelength.Range(eRow, 1).value)

            If enumCell = LDCell.ReferenceA Or enumCell = LDCell.PowerA Then

                LocalIsSource = True
                bKeepOn = ThisWorkbook.m_Settings.KeepSourceOn

                If Not LocalPower Is Nothing Then
                    P = ThisWorkbook.m_tester.netMeter.Power
                    RangeP = LocalPower.Range(eRow, 1)
                    Overwrite = AskOverwrite(RangeP.Value)
                End If
                If Not LocalReference Is Nothing Then
                    Ref = ThisWorkbook.m_tester.netMeter.Reference
                    RangeRef = LocalReference.Range(eRow, 1)
                    ' The reference prompt appears only when the power prompt returned 0. That way
                    ' the operator answers at most once per row.
                    If Overwrite = 0 Then Overwrite = AskOverwrite(RangeRef.Value)
                End If

            ElseIf enumCell = LDCell.ReturnLossA Then

                LocalIsSource = False
                If Not LocalReturnLoss Is Nothing Then
                    ' Return loss is stored as its absolute value, matching the manual-entry rule
                    ' in LiveDataCapture.
                    RL = Math.Abs(ThisWorkbook.m_tester.netMeter.ReturnLoss)
                    RangeRL = LocalReturnLoss.Range(eRow, 1)
                    Overwrite = AskOverwrite(RangeRL.Value)
                End If

            End If

        Catch e As Exception
            GerrorMessenger(ModNum, 36, e.Message)
            ' A failure while reading or prompting leaves the sheet unchanged.
            Exit Sub
        End Try

        If Overwrite = 2 Then Exit Sub ' Cancel the Milior data capture

        ' Events are disabled so these cell writes raise no worksheet events. Content protection
        ' is lifted for the writes, and the Finally block restores both.
        General.KitsApplication.EnableEvents = False
        m_LDSheet.Protect(, False, False, True)
        Try
            If LocalIsSource Then
                If Not LocalPower Is Nothing Then
                    ' Readings are floored at -70, so -82.4 is written as -70.0.
                    RangeP.Value = IIf(P < -70, -70.0, P)
                End If
                If Not LocalReference Is Nothing Then
                    RangeRef.Value = IIf(Ref < -70, -70.0, Ref)
                End If
            Else
                If Not LocalReturnLoss Is Nothing Then
                    ' Return loss is capped at 75, so 80.2 is written as 75.0.
                    RangeRL.Value = IIf(RL > 75, 75.0, RL)
                End If
            End If

            FillTestTime(eRow, Overwrite)

        Catch e As Exception
            GerrorMessenger(ModNum, 37, e.Message)
        Finally
            m_LDSheet.Protect(, True, True, True)
            General.KitsApplication.EnableEvents = True
        End Try


    End Sub


    '*********************************************************************************************
    'End Of Part 4:  Data Entry and Auto Testing
    '*********************************************************************************************


    '*********************************************************************************************
    'Part 5:  Filling the Testing Results
    '*********************************************************************************************

    Private Sub SetCell(ByVal row As Integer, ByVal Column As LiveDataDataColumn, ByVal AValue As Double, ByVal BValue As Double)
        ' modified to support 2-way autotest feature
        Try
            General.KitsApplication.EnableEvents = False
            If Not Column Is Nothing Then
                Dim cellValue As Excel.Range
                cellValue = Column.Range(row, 1)
                ' Meter 1 being connected selects AValue, and any other meter selects BValue.
                ' Events stay off only for this one write.
                If ThisWorkbook.m_Settings.ConnectedMeter = 1 Then
                    cellValue.Value = AValue
                Else
                    cellValue.Value = BValue
                End If
            End If
        Catch Except As Exception
            GerrorMessenger(ModNum, 38, Except.Message)
        Finally
            General.KitsApplication.EnableEvents = True
        End Try
    End Sub
    ' Fill test data for self two way meter
    Public Sub FillTwoWayTestData(ByVal atD As AutotestReceiveData.AutotestRecord, ByVal row As Integer, ByVal iOverWrite As Integer)
        Try
            ' Each column is written only when TestColumn enables it. The B columns swap local and
            ' remote arguments, so with meter 1 connected the A columns get the local readings and
            ' the B columns the remote ones. With any other meter the sides are reversed.
            If TestColumn(0) Then SetCell(row, PowerA, atD.PowerReading, atD.RemotePowerReading)
            If TestColumn(1) Then SetCell(row, PowerB, atD.RemotePowerReading, atD.PowerReading)
            If TestColumn(2) Then SetCell(row, ReferenceA, atD.LocalRef, atD.RemoteRef)
            If TestColumn(3) Then SetCell(row, ReferenceB, atD.RemoteRef, atD.LocalRef)
            ' Both return-loss readings are made positive before SetCell chooses between them.
            If TestColumn(4) Then SetCell(row, ReturnLossA, Math.Abs(atD.ReturnLoss), Math.Abs(atD.RemoteReturnLoss))
            If TestColumn(5) Then SetCell(row, ReturnLossB, Math.Abs(atD.RemoteReturnLoss), Math.Abs(atD.ReturnLoss))
            FillTestTime(row, iOverWrite)
        Catch e As Exception
            GerrorMessenger(ModNum, 39, e.Message)
        End Try
    End Sub
    ' Fill test data for the default one way meter
    Private Sub FillOneWayTestData(ByVal atd As AutotestReceiveData.AutotestRecord, ByVal row As Integer, ByVal iOverWrite As Integer)

        Try


            ' Only the local power and local reference are written here, and events are not
            ' suppressed for these writes.
            If Not LocalPower Is Nothing Then
                LocalPower.Range(row, 1).value = atd.PowerReading
            End If
            If Not LocalReference Is Nothing Then
                LocalReference.Range(row, 1).value = atd.LocalRef
            End If
            FillTestTime(row, iOverWrite)
        Catch e As Exception
            GerrorMessenger(ModNum, 40, e.Message)
        End Try
    End Sub

    '*********************************************************************************************
    'End Of Part 5:  Filling the Testing Results
    '*********************************************************************************************
#End Region

End Class
End Namespace
