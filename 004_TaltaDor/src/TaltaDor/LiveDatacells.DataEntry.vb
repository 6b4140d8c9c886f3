' Works out which measurement area of the live data sheet a clicked or changed cell falls in, and
' records readings entered there into the test table. The check functions intersect the target
' with named column ranges (fibre length, splice and connector counts, reference, power and return
' loss in both directions) and return a Boolean or an LDCell value. LiveDataCapture takes a target
' and its LDCell and checks meter and source serial numbers against the sheet settings. It then
' passes the row to the autotest, non-autotest or manual time-stamping routines, recalculates
' min/max loss and recolours the tested row.
#Region "IMPORTS"

Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel
Imports LanreLix.Meter
Imports WelsaNix.General

#End Region

Namespace TaltaDor
Partial Public Class LiveDatacells



#Region "CELL LOCATION VALIDATION"

    ''' <summary>
    ''' True when any part of Target overlaps the fibre length range. Intersect returns Nothing when
    ''' there is no overlap.
    ''' </summary>
    Public Function FibreLengthCheck(ByVal Target As Excel.Range) As Boolean

        FibreLengthCheck = False

        If (Not General.KitsApplication.Intersect(Target, FibreLength.Range) Is Nothing) Then

            FibreLengthCheck = True

        End If

    End Function


    ''' <summary>
    ''' Uses the same overlap test as FibreLengthCheck, against the splice count range.
    ''' NumConnectorCheck below does the same for the connector count range.
    ''' </summary>
    Public Function NumSpliceCheck(ByVal Target As Excel.Range) As Boolean
        Dim x As Boolean

        x = False
        If (Not General.KitsApplication.Intersect(Target, NumberSplices.Range) Is Nothing) Then
            x = True
        End If
        NumSpliceCheck = x
    End Function

    Public Function NumConnectorCheck(ByVal Target As Excel.Range) As Boolean
        Dim x As Boolean

        x = False
        If (Not General.KitsApplication.Intersect(Target, NumberConnectors.Range) Is Nothing) Then
            x = True
        End If
        NumConnectorCheck = x
    End Function

    ''' <summary>
    ''' Returns the measurement kind for a single clicked cell, or LDCell.None. Each A and B range
    ''' maps to the A value of its kind, and each branch must first pass TestColumn with its own
    ''' index (0 to 5). Outside two-way autotest mode, a matched kind is returned only if the cell
    ''' also lies in LocalReference, LocalPower or LocalReturnLoss. Otherwise the result stays None.
    ''' </summary>
    Private Function CellTypeCheckOnClick(ByVal Target As Excel.Range) As LDCell

        Dim CellTypeOnClick As LDCell = Nothing

        CellTypeCheckOnClick = LDCell.None

        'Check to see if the number of cells selected is more than 1, then return none
        If Target.Cells.Count > 1 Then
            Exit Function
        End If

        'Identify the cell type clicked
        'If the intersection produces something, then the active cell clicked was within the range
        If Not General.KitsApplication.Intersect(Target, ReferenceA.Range) Is Nothing Then

            If TestColumn(2) = False Then Exit Function

            CellTypeOnClick = LDCell.ReferenceA

        ElseIf Not General.KitsApplication.Intersect(Target, ReferenceB.Range) Is Nothing Then

            If TestColumn(3) = False Then Exit Function

            CellTypeOnClick = LDCell.ReferenceA

        ElseIf Not General.KitsApplication.Intersect(Target, PowerA.Range) Is Nothing Then
            If TestColumn(0) = False Then Exit Function

            CellTypeOnClick = LDCell.PowerA

        ElseIf Not General.KitsApplication.Intersect(Target, PowerB.Range) Is Nothing Then

            If TestColumn(1) = False Then Exit Function

            CellTypeOnClick = LDCell.PowerA

        ElseIf Not General.KitsApplication.Intersect(Target, ReturnLossA.Range) Is Nothing Then

            If TestColumn(4) = False Then Exit Function

            CellTypeOnClick = LDCell.ReturnLossA

        ElseIf Not General.KitsApplication.Intersect(Target, ReturnLossB.Range) Is Nothing Then

            If TestColumn(5) = False Then Exit Function

            CellTypeOnClick = LDCell.ReturnLossA

        Else
        End If

        ' If reading the meter state or the ranges fails, the error is reported through
        ' GerrorMessenger with code 32 and the function returns None.
        Try

            'If it is an auto test two-way mode then return the cell type clicked
            If ThisWorkbook.m_tester.netMeter.AutoTestTwoWayMode Then

                CellTypeCheckOnClick = CellTypeOnClick
                Exit Function

            End If

            ' Each local range is optional. A range that is Nothing is skipped rather than
            ' intersected.
            If Not LocalReference Is Nothing Then

                If Not General.KitsApplication.Intersect(Target, LocalReference.Range) Is Nothing Then

                    CellTypeCheckOnClick = CellTypeOnClick
                    Exit Function

                End If

            End If

            If Not LocalPower Is Nothing Then

                If Not General.KitsApplication.Intersect(Target, LocalPower.Range) Is Nothing Then

                    CellTypeCheckOnClick = CellTypeOnClick
                    Exit Function

                End If

            End If

            If Not LocalReturnLoss Is Nothing Then

                If Not General.KitsApplication.Intersect(Target, LocalReturnLoss.Range) Is Nothing Then

                    CellTypeCheckOnClick = CellTypeOnClick
                    Exit Function

                End If

            End If

        Catch ex As Exception

            GerrorMessenger(ModNum, 32, ex.Message)

        End Try


    End Function


    ''' <summary>
    ''' Keyboard counterpart of CellTypeCheckOnClick, using the same range-to-kind mapping. It has
    ''' no multi-cell check, no TestColumn gate and no local range filter, so the first matching
    ''' range wins. On error it reports code 21 and returns None.
    ''' </summary>
    Private Function CellTypeCheckOnKey(ByVal Target As Excel.Range) As LDCell
        CellTypeCheckOnKey = LDCell.None

        Try

            If Not General.KitsApplication.Intersect(Target, ReferenceA.Range) Is Nothing Then
                CellTypeCheckOnKey = LDCell.ReferenceA
                Exit Function
            ElseIf Not General.KitsApplication.Intersect(Target, ReferenceB.Range) Is Nothing Then
                CellTypeCheckOnKey = LDCell.ReferenceA
                Exit Function
            ElseIf Not General.KitsApplication.Intersect(Target, PowerA.Range) Is Nothing Then
                CellTypeCheckOnKey = LDCell.PowerA
                Exit Function
            ElseIf Not General.KitsApplication.Intersect(Target, PowerB.Range) Is Nothing Then

                CellTypeCheckOnKey = LDCell.PowerA
                Exit Function

            ElseIf Not General.KitsApplication.Intersect(Target, ReturnLossA.Range) Is Nothing Then
                CellTypeCheckOnKey = LDCell.ReturnLossA
                Exit Function

            ElseIf Not General.KitsApplication.Intersect(Target, ReturnLossB.Range) Is Nothing Then
                CellTypeCheckOnKey = LDCell.ReturnLossA
                Exit Function


            End If


        Catch ex As Exception

            GerrorMessenger(ModNum, 21, ex.Message)

        End Try


    End Function


    ''' <summary>
    ''' Stamps the test time for one row. The row is given as a sheet row and converted to a 1-based
    ''' table index (m_DataRow 10 and iLastRow 12 give 3). It then recalculates min/max loss and
    ''' colours the sheet row.
    ''' </summary>
    Public Sub ManualDataEntry_unused(ByVal iLastRow As Integer)

        FillTestTime(iLastRow - m_DataRow + 1, 1)

        RecalcMinMaxLoss()

        TestedCellColor(iLastRow)

    End Sub

    ''' <summary>
    ''' Returns 0 normally, and 1 when a manual event (iEvent 2 or more) is blocked because the
    ''' workbook holds secure data. An iEvent below 2 is a capture from the connected meter, 2 is a
    ''' manual cell entry and 3 is an entry over a selected range.
    ''' </summary>
    Public Function LiveDataCapture(ByVal Target As Excel.Range, ByVal enumCell As LDCell, ByVal iEvent As Integer) As Integer

        'Physically, this function is called on sheet change for manual cell entry
        'On button click (named as JP SPLICE) for an automated system this function is called
        Dim iRow As Integer
        Dim sMeterSN As String
        Dim sSourceSN As String
        Dim sMeterSNSheet As String
        Dim sSourceSNSheet As String
        Dim iStatus As Integer
        '  When iEvent = 3, we work with the selected range
        Dim sInvalidSN As String = ""
        Dim iTerminal As Integer

        LiveDataCapture = 0
        ' Not applies to LinkState only, so this exits when the meter link is down for meter
        ' events 0 and 1. Manual events continue without a link.
        If Not ThisWorkbook.m_tester.netMeter.LinkState And iEvent < 2 Then Exit Function
        If iEvent > 1 Then
            If ThisWorkbook.m_SecureData.bSecureData Then
                LiveDataCapture = 1
                Exit Function
            End If
        End If

        ' For iEvent 2, the secure-data case has already returned, so the serial number checks
        ' below can fail only for meter events.
        If iEvent <= 2 Then
            sMeterSN = ThisWorkbook.m_tester.netMeter.LocalSerialNo(True).ToString
            If ThisWorkbook.m_Settings.ConnectedMeter = 1 Then
                sMeterSNSheet = ThisWorkbook.m_Settings.TerminalA.MeterSN
            Else
                sMeterSNSheet = ThisWorkbook.m_Settings.TerminalB.MeterSN
            End If
            If ThisWorkbook.m_SecureData.bSecureData Then
                ' An empty sheet serial does not count as a mismatch; it is filled in further down
                ' instead.
                If (sMeterSNSheet <> "" And sMeterSNSheet <> sMeterSN) Then
                    sInvalidSN = sInvalidSN & "The Meter " & sMeterSN & " is not the one defined on the worksheet."
                End If
            End If

            sSourceSN = GetRemoteSN()

            If ThisWorkbook.m_Settings.ConnectedMeter = 1 Then
                sSourceSNSheet = ThisWorkbook.m_Settings.TerminalB.SourceSN
            Else
                sSourceSNSheet = ThisWorkbook.m_Settings.TerminalA.SourceSN
            End If
            If ThisWorkbook.m_SecureData.bSecureData Then
                If (sSourceSNSheet <> "" And sSourceSN <> "" And sSourceSNSheet <> sSourceSN) Then
                    sInvalidSN = sInvalidSN & vbLf & "The Source " & sSourceSN & " is not the one defined on the worksheet."
                End If
                ' Both mismatch messages are shown together, and the function then returns 0
                ' without touching the table.
                If sInvalidSN <> "" Then
                    MsgBox(sInvalidSN + vbLf + vbLf + "Cannot continue live data capture.", 16)
                    Exit Function

                End If
            End If
            'Prepopulate the first captured SN in meterA and the second one in MeterB
            If sMeterSNSheet = "" And sMeterSN <> "" Then
                ' The meter serial goes to the terminal it was compared against (slot 1 when
                ' ConnectedMeter is 1, otherwise 2). The source serial goes to the opposite
                ' terminal (slot 4 or 3).
                If ThisWorkbook.m_Settings.ConnectedMeter = 1 Then
                    UpdateSNonSheet(1, sMeterSN, False)
                Else
                    UpdateSNonSheet(2, sMeterSN, False)
                End If
            End If
            If sSourceSNSheet = "" And sSourceSN <> "" Then
                If ThisWorkbook.m_Settings.ConnectedMeter = 1 Then
                    UpdateSNonSheet(4, sSourceSN, False)
                Else
                    UpdateSNonSheet(3, sSourceSN, False)
                End If
            End If
        End If

        Try

            ' Converts the sheet row to a 1-based table row, so the first data row, m_DataRow,
            ' becomes 1.
            iRow = Target.Row - m_DataRow + 1

            If iEvent >= 2 Then ' Targets the Table

                ''Remove "-" sign from the Return Loss value
                If enumCell = LDCell.ReturnLossA Then
                    ' Return loss is stored as a positive number, so an entered -45.2 becomes
                    ' 45.2. Non-numeric entries are left as typed.
                    If IsNumeric(Target.Value) Then
                        If Target.Value < 0 Then
                            Target.Value = -Target.Value

                        End If
                    End If

                End If

                ' The second argument to FillTestTime is 0 for a single manual entry and 1 for a
                ' selected range.
                If iEvent = 2 Then
                    FillTestTime(iRow, 0)
                Else
                    FillTestTime(iRow, 1)
                End If

            Else
                ' Two-way autotest handles any cell kind. One-way autotest takes only power and
                ' reference cells, including the B ranges, since they classify as A. Everything
                ' else, such as return loss in one-way mode, goes through NoneAutoTest with its
                ' kind.
                If ThisWorkbook.m_tester.netMeter.AutoTestTwoWayMode Then
                    AutotestTwoWay(iRow)
                ElseIf ThisWorkbook.m_tester.netMeter.AutoTestMode And (enumCell = LDCell.PowerA Or _
                        enumCell = LDCell.ReferenceA) Then
                    AutotestOneWay(iRow)
                Else
                    NoneAutoTest(iRow, enumCell)
                End If
            End If
            ' Runs after every path, manual ones included. TestedCellColor takes the sheet row,
            ' not the table index.
            RecalcMinMaxLoss()
            TestedCellColor(Target.Row)

        Catch ex As Exception

            ' Failures here report code 33 and leave the return value at 0.
            GerrorMessenger(ModNum, 33, ex.Message)

        End Try

    End Function

#End Region

End Class
End Namespace
