' Dumps the memory slots of the connected meter into an Excel worksheet and manages that sheet's
' toolbar buttons. The constructor finds the sheet by its registered name. Its Activate and
' Deactivate events rebuild the toolbar and record the sheet name, and a toolbar click comes back
' through Dispatch, which either fills or clears the sheet. Filling walks every slot from 1 to
' MemCount, with a row-writer per slot advancing a shared row cursor, in one of two layouts chosen
' by the hidden sheet's firmware setting. Cell J2 marks which layout is on the sheet, and the
' standard header names are kept in the hidden sheet while the other layout is shown.
Imports LanreLix
Imports WelsaNix
Imports Microsoft.Office.Interop
Imports Office = Microsoft.Office.Core
Namespace TaltaDor
Public Class MeterDump

    ''' <summary>
    ''' Module number passed first to every GerrorMessenger call here; the second argument, 1 to 9,
    ''' identifies the call site.
    ''' </summary>
    Private Const ModNum As Integer = 62

    ''' <summary>
    ''' Parallel to sTimeComment: entry n holds when the step described by comment n happened, and
    ''' iTimeTagCnt is the next free index. The arrays are not allocated in this class; Dispose
    ''' shrinks both to one element.
    ''' </summary>
    Public sTimeTag As Date()
    Public sTimeComment As String()
    Public iTimeTagCnt As Integer = 0

    Dim tStart, tFinish As Date
    ''' <summary>
    ''' Source of the heading and button strings, loaded in New from ctlMeterDumpToolbar's
    ''' resources; CreateSollemexBar and Dispatch must read the same keys for clicks to match
    ''' buttons.
    ''' </summary>
    Dim ctlToolbar As Resources.ResourceManager

    ''' <summary>
    ''' Declared WithEvents so the Activate and Deactivate handlers below fire for this sheet.
    ''' </summary>
    Private WithEvents mysheet As Excel.Worksheet

    ''' <summary>
    ''' Column J. A value in J2 means the sheet holds the 2000 layout, whose last header
    ''' FillHeaderforKI2000 writes there, while the standard layout uses only columns A to I.
    ''' </summary>
    Dim HeaderDiffTag As Integer = 10
    ''' <summary>
    ''' Writes the rows for memory slot m (1-based, hence MemLoc(m - 1)) just below row k and
    ''' returns the last row used, which becomes k for the next slot. Example: k = 2 and a slot with
    ''' three readings fills rows 3 to 5 and returns 5; an absent slot writes nothing and returns k.
    ''' </summary>
    Private Function FillCell(ByVal k As Integer, ByVal m As Integer) As Integer
        'Fills cells for meter dump for eg. meter 2,set1

        Dim i, iCount As Byte, iType As Integer
        iCount = 0
        iType = 0
        Dim tmpVal As Double

        Dim cell As Excel.Range
        Dim rng As Excel.Range

        Dim memC As LanreLix.netMemCell

        Try
            memC = ThisWorkbook.m_tester.netMeter.MemLoc(m - 1)
            If memC Is Nothing Then
                FillCell = k
                Exit Function
            End If

            iType = memC.GetMemType()
            ' Type 0 carries no count but still takes one row, showing only the slot number and
            ' wavelength.
            If iType = 0 Then
                iCount = 1
            Else
                iCount = memC.GetCount()
            End If
            ' The number format covers columns C to H of just this slot's rows; column I, the
            ' serial number, keeps its default format.
            rng = mysheet.Range(mysheet.Cells(k + 1, 3), mysheet.Cells(k + iCount, 8))
            rng.NumberFormat = ThisWorkbook.f.Num(0, 2)

            ' A count of zero makes the bounds 0 To -1, so no row is written and k comes back
            ' unchanged.
            For i = 0 To iCount - 1
                cell = mysheet.Cells(k + i + 1, 1)
                cell.Interior.Color = RGB(210, 210, 210)

                cell.Value = m

                tmpVal = memC.GetWavelength(i)

                mysheet.Cells(k + i + 1, 2) = tmpVal & " nm"

                ' Only this type fills all six reading columns plus the remote serial; type 3
                ' fills only return loss in E, and other non-zero types fill power and reference
                ' in C and D.
                If iType = 6 Then 'Meter
                    tmpVal = memC.GetLocalPowerReading(i)

                    mysheet.Cells(k + i + 1, 3) = tmpVal
                    tmpVal = memC.GetLocalReference(i)

                    mysheet.Cells(k + i + 1, 4) = tmpVal
                    tmpVal = memC.GetLocalReturnLoss(i)
                    mysheet.Cells(k + i + 1, 5) = tmpVal

                    tmpVal = memC.GetRemotePowerReading(i)
                    mysheet.Cells(k + i + 1, 6) = tmpVal

                    tmpVal = memC.GetRemoteReference(i)
                    mysheet.Cells(k + i + 1, 7) = tmpVal

                    tmpVal = memC.GetRemoteReturnLoss(i)
                    mysheet.Cells(k + i + 1, 8) = tmpVal

                    ' The same serial is repeated on every row of the slot.
                    tmpVal = Convert.ToDouble(memC.GetRemoteSerialNo())
                    mysheet.Cells(k + i + 1, 9) = tmpVal

                ElseIf iType = 3 Then 'Remote return loss
                    tmpVal = memC.GetLocalReturnLoss(i)
                    mysheet.Cells(k + i + 1, 5) = tmpVal

                ElseIf iType <> 0 Then 'Ignore hot channel
                    tmpVal = memC.GetLocalPowerReading(i)
                    mysheet.Cells(k + i + 1, 3) = tmpVal

                    tmpVal = memC.GetLocalReference(i)

                    mysheet.Cells(k + i + 1, 4) = tmpVal

                End If
                Try
                Catch ex1 As Exception
                End Try
            Next i

        Catch ex As Exception
            ' After a logged error the function still returns k + iCount, so rows already counted
            ' for this slot are skipped by the next one.
            WelsaNix.General.GerrorMessenger(ModNum, 1, ex.Message)
        End Try

        FillCell = k + iCount
    End Function

    ''' <summary>
    ''' Standard layout for firmware other than 2000: restores the standard header if the 2000
    ''' layout is on the sheet, writes the title, then fills a block of rows per memory slot
    ''' starting at row 3.
    ''' </summary>
    Private Sub MemFillCells()
        '
        ' Fills the cells in the worksheet
        '
        If ThisWorkbook.m_hidden.GetVariable("Firmware Version") = "2000" Then
            MemFillCells2000()
            Exit Sub
        End If

        Dim iRow, i As Integer
        Dim cell As Excel.Range
        Dim m_frmProg As frmProgress = Nothing

        Try
            cell = mysheet.Cells(2, HeaderDiffTag)
            ' Only the 2000 layout fills J2, so this block runs only when switching back from it.
            If cell.Value <> "" Then
                mysheet.Range("A1:J1").UnMerge()
                ' Copying K1:K2 over J1:J2 replaces the 2000 header cells in column J with
                ' whatever K holds, formats included.
                mysheet.Range("K1:K2").Copy()
                mysheet.Range("J1:J2").PasteSpecial(Excel.XlPasteType.xlPasteAll, Excel.XlPasteSpecialOperation.xlPasteSpecialOperationNone)
                mysheet.Range("A3").Select()
                For i = 1 To (HeaderDiffTag - 1)
                    ' The names MemFillCells2000 saved in the Hidden sheet, so they outlast a
                    ' reopened workbook.
                    mysheet.Cells(2, i).Value = ThisWorkbook.m_hidden.GetVariable("Meter Dump Header " & i)
                Next
            End If
        Catch ex As Exception
        End Try

        mysheet.Range("A1:I1").Merge()
        ' The title is heading 1, the local serial, heading 2, then the current time as
        ' yyMMdd/HH:mm:ss.
        mysheet.Range("A1:I1").Value = ctlToolbar.GetString("MeterDumpHeading1.Text") & " " & _
            ThisWorkbook.m_tester.netMeter.LocalSerialNo(True) & ", " & _
            ctlToolbar.GetString("MeterDumpHeading2.Text") & " " & _
            Format(Now, "yyMMdd") & "/" & _
            Format(Now, "HH:mm:ss")
        'Format title cells
        For i = 1 To 9
            cell = mysheet.Cells(2, i)
            cell.WrapText = True
            cell.Interior.Color = RGB(200, 200, 200)

            cell.Borders(Excel.XlBordersIndex.xlEdgeLeft).ColorIndex = 2
            cell.Borders(Excel.XlBordersIndex.xlEdgeLeft).LineStyle = 2
            cell.Borders(Excel.XlBordersIndex.xlEdgeLeft).Weight = 2
            If i = 1 Then
                cell.Borders(Excel.XlBordersIndex.xlDiagonalDown).ColorIndex = 2
            End If
        Next i

        Try
            Dim memSize As Integer

            'Total memory slots
            memSize = CInt(ThisWorkbook.m_tester.netMeter.MemCount())

            ' The row cursor starts on the header row; FillCell writes below it, so data begins in
            ' row 3.
            iRow = 2
            m_frmProg = New frmProgress
            m_frmProg.Maximum = memSize
            m_frmProg.Show()
            ' Lets the progress form paint before the long loop keeps the UI thread busy.
            System.Windows.Forms.Application.DoEvents()
            For i = 1 To memSize
                iRow = FillCell(iRow, i)
                m_frmProg.Value += 1
            Next i

            For i = 3 To iRow
                cell = mysheet.Cells(i, 9)
                cell.Borders(Excel.XlBordersIndex.xlEdgeRight).ColorIndex = 15
                cell.Borders(Excel.XlBordersIndex.xlEdgeRight).LineStyle = Excel.XlLineStyle.xlDouble
                cell.Borders(Excel.XlBordersIndex.xlEdgeRight).Weight = 2
            Next i

            For i = 1 To 9
                cell = mysheet.Cells(iRow, i)
                cell.Borders(Excel.XlBordersIndex.xlEdgeBottom).ColorIndex = 15
                cell.Borders(Excel.XlBordersIndex.xlEdgeBottom).LineStyle = 1
                cell.Borders(Excel.XlBordersIndex.xlEdgeBottom).Weight = 2
            Next i

        Catch ex As Exception
            WelsaNix.General.GerrorMessenger(ModNum, 2, ex.Message)
        Finally
            ' The progress form is disposed even when the fill fails.
            If m_frmProg IsNot Nothing Then m_frmProg.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Row writer for the 2000 layout, with the same row-cursor contract as FillCell. iEmpty is
    ''' incremented for each missing or type 0 slot and is shared with the caller across all slots.
    ''' </summary>
    Private Function FillCell2000(ByVal k As Integer, ByVal m As Integer, ByRef iEmpty As Integer) As Integer
        'Fills cells for meter dump for eg. meter 2,set1
        Dim i, iCount As Byte, iType As Integer
        iCount = 0
        iType = 0

        Dim wl As Double
        Dim tmpVal As Double

        Dim cell As Excel.Range
        Dim rng As Excel.Range

        Dim memC As LanreLix.netMemCell

        Try

            memC = ThisWorkbook.m_tester.netMeter.MemLoc(m - 1)
            If memC Is Nothing Then
                iEmpty += 1
                FillCell2000 = k 'Return
                Exit Function
            End If
            iType = memC.GetMemType
            If iType = 0 Then
                iEmpty += 1
                iCount = 1
            Else
                iCount = memC.GetCount()
            End If

            ' The numeric format goes on four three-column bands (H:J, L:N, P:R, T:V) of this
            ' slot's rows, while the loop below writes only up to column J.
            rng = mysheet.Range(mysheet.Cells(k + 1, 8), mysheet.Cells(k + iCount, 10))
            rng.NumberFormat = ThisWorkbook.f.Num(0, 2)

            rng = mysheet.Range(mysheet.Cells(k + 1, 12), mysheet.Cells(k + iCount, 14))
            rng.NumberFormat = ThisWorkbook.f.Num(0, 2)

            rng = mysheet.Range(mysheet.Cells(k + 1, 16), mysheet.Cells(k + iCount, 18))
            rng.NumberFormat = ThisWorkbook.f.Num(0, 2)

            rng = mysheet.Range(mysheet.Cells(k + 1, 20), mysheet.Cells(k + iCount, 22))
            rng.NumberFormat = ThisWorkbook.f.Num(0, 2)

            For i = 0 To iCount - 1
                cell = mysheet.Cells(k + i + 1, 1)
                cell.Interior.Color = RGB(210, 210, 210)
                cell.Value = m 'mem
                ' Date, time, tag and remote serial are slot-wide values repeated on each of the
                ' slot's rows.
                mysheet.Cells(k + i + 1, 2) = memC.GetDate()
                mysheet.Cells(k + i + 1, 3) = memC.GetTime()

                If iType = 2 Then 'Meter
                    mysheet.Cells(k + i + 1, 4) = "Meter"
                ElseIf iType = 5 Then 'Rln
                    ' For type 5 the label depends on how many readings the slot holds: 1 gives
                    ' Meter, 2 to 4 give nWlAuto, and any other count leaves column D blank.
                    Select Case iCount
                        Case 1
                            mysheet.Cells(k + i + 1, 4) = "Meter"
                        Case 2
                            mysheet.Cells(k + i + 1, 4) = "2WlAuto"
                        Case 3
                            mysheet.Cells(k + i + 1, 4) = "3WlAuto"
                        Case 4
                            mysheet.Cells(k + i + 1, 4) = "4WlAuto"
                    End Select
                End If

                mysheet.Cells(k + i + 1, 5) = memC.GetTag()
                mysheet.Cells(k + i + 1, 6) = memC.GetRemoteSerialNo()

                If iType = 6 Then 'Meter
                    'Nothing
                    MsgBox("memory type 6 is yet to be developed")
                ElseIf iType = 3 Then 'Remote return loss
                    'Nothing
                    MsgBox("memory type 3 is yet to be developed")
                ElseIf iType <> 0 Then 'Ignore hot channel
                    wl = memC.GetWavelength(i)
                    ' A zero wavelength leaves G to J of that row empty but keeps the row, since
                    ' the return value still counts it.
                    If wl = 0 Then Continue For

                    mysheet.Cells(k + i + 1, 7) = wl & " nm"

                    tmpVal = memC.GetLocalPowerReading(i)
                    ' The reading reaches the cell as a String, not as a Double.
                    mysheet.Cells(k + i + 1, 8) = tmpVal & ""

                    tmpVal = memC.GetLocalReference(i)
                    mysheet.Cells(k + i + 1, 9) = tmpVal & ""

                    tmpVal = memC.GetRemoteSourcePower(i)
                    mysheet.Cells(k + i + 1, 10) = tmpVal & ""
                End If
                Try
                Catch ex1 As Exception
                End Try
            Next i

        Catch ex As Exception
            WelsaNix.General.GerrorMessenger(ModNum, 1, ex.Message)
        End Try

        FillCell2000 = k + iCount
    End Function

    ''' <summary>
    ''' Header labels of the 2000 layout in B2 to J2; A2 keeps whatever it held.
    ''' </summary>
    Private Sub FillHeaderforKI2000()
        mysheet.Range("B2:B2").Value = "Date"
        mysheet.Range("C2:C2").Value = "Time"
        mysheet.Range("D2:D2").Value = "Type"
        mysheet.Range("E2:E2").Value = "ID Tag"
        mysheet.Range("F2:F2").Value = "Remote S/N"
        mysheet.Range("G2:G2").Value = "WL"
        mysheet.Range("H2:H2").Value = "Power"
        mysheet.Range("I2:I2").Value = "Ref"
        mysheet.Range("J2:J2").Value = "Nom"
    End Sub
    ''' <summary>
    ''' Layout for firmware 2000: saves the standard header if it is still on the sheet, writes a
    ''' ten-column title and header, then fills rows per slot, stopping early once ten empty slots
    ''' have been seen.
    ''' </summary>
    Private Sub MemFillCells2000()
        Dim i, iRow, iMemSize, iEmpty As Integer
        Dim cell As Excel.Range
        Dim m_frmProg As frmProgress = Nothing

        Try
            cell = mysheet.Cells(2, HeaderDiffTag)
            ' Saving only while J2 is blank stores the standard names once, before
            ' FillHeaderforKI2000 overwrites them; later 2000 dumps leave the saved copy alone.
            If cell.Value = "" Then
                mysheet.Range("A1:I1").UnMerge()
                For i = 1 To (HeaderDiffTag - 1)
                    ThisWorkbook.m_hidden.SetVariable("Meter Dump Header " & i, mysheet.Cells(2, i).text.ToString)
                Next
            End If
        Catch ex As Exception

        End Try
        mysheet.Range("B2:B2").ColumnWidth = 10
        mysheet.Range("A1:J1").Merge()
        mysheet.Range("A1:J1").Value = ctlToolbar.GetString("MeterDumpHeading1.Text") & " " & _
           ThisWorkbook.m_tester.netMeter.LocalSerialNo(True) & ", " & _
           ctlToolbar.GetString("MeterDumpHeading2.Text") & " " & _
           Format(Now, "yyMMdd") & "/" & _
           Format(Now, "HH:mm:ss")

        FillHeaderforKI2000()

        'Format title cells
        For i = 1 To 10
            cell = mysheet.Cells(2, i)
            cell.WrapText = True
            cell.Interior.Color = RGB(200, 200, 200)

            cell.Borders(Excel.XlBordersIndex.xlEdgeLeft).ColorIndex = 2
            cell.Borders(Excel.XlBordersIndex.xlEdgeLeft).LineStyle = 2
            cell.Borders(Excel.XlBordersIndex.xlEdgeLeft).Weight = 2
            If i = 1 Then
                cell.Borders(Excel.XlBordersIndex.xlDiagonalDown).ColorIndex = 2
            End If
        Next i

        Try

            'Total memory slots
            iMemSize = CInt(ThisWorkbook.m_tester.netMeter.MemCount())

            iRow = 2
            m_frmProg = New frmProgress
            m_frmProg.Maximum = iMemSize
            m_frmProg.Show()
            System.Windows.Forms.Application.DoEvents()
            iEmpty = 0
            For i = 1 To iMemSize
                iRow = FillCell2000(iRow, i, iEmpty)

                m_frmProg.Value += 1
                ' iEmpty accumulates over the whole loop, so the tenth empty slot ends the dump
                ' wherever it falls, and later slots are not read.
                If iEmpty >= 10 Then Exit For
            Next i

            For i = 3 To iRow


                ' The right border goes on column V, the edge of the last number-format band, not
                ' on column J.
                cell = mysheet.Cells(i, 22)
                cell.Borders(Excel.XlBordersIndex.xlEdgeRight).ColorIndex = 15
                cell.Borders(Excel.XlBordersIndex.xlEdgeRight).LineStyle = Excel.XlLineStyle.xlDouble
                cell.Borders(Excel.XlBordersIndex.xlEdgeRight).Weight = 2

            Next i

            For i = 1 To 10
                cell = mysheet.Cells(iRow, i)

                cell.Borders(Excel.XlBordersIndex.xlEdgeBottom).ColorIndex = 15
                cell.Borders(Excel.XlBordersIndex.xlEdgeBottom).LineStyle = 1
                cell.Borders(Excel.XlBordersIndex.xlEdgeBottom).Weight = 2
            Next i

        Catch ex As Exception
            WelsaNix.General.GerrorMessenger(ModNum, 2, ex.Message)
        Finally
            If m_frmProg IsNot Nothing Then m_frmProg.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Adds a closing tag, then writes every tag and a timing summary to
    ''' TimeTagMeterDump-yyyyMMdd.txt in the current directory, replacing that day's file. sTimeTag
    ''' and sTimeComment must already hold at least iTimeTagCnt + 1 elements.
    ''' </summary>
    Sub OutputTimeTags(ByVal duration As TimeSpan, ByVal iCnt As Integer)
        Dim totalTime, averageTimeForFibre As Double
        Dim i As Integer
        Dim FilePath As String
        Dim FileNum As Integer

        sTimeTag(iTimeTagCnt) = Now
        sTimeComment(iTimeTagCnt) = "Finished MemFillCells()"
        iTimeTagCnt += 1

        FilePath = "TimeTagMeterDump-" & Format(Today, "yyyyMMdd") & ".txt"

        FileNum = FreeFile()
        FileOpen(FileNum, FilePath, OpenMode.Output, OpenAccess.Write)
        WriteLine(FileNum, "KITS Meter Dump Time Tag Log V4.15")

        For i = 0 To iTimeTagCnt - 1
            ' Each line is the tag's clock time to the millisecond, four spaces, then its comment;
            ' WriteLine wraps each string it writes in quotes.
            WriteLine(FileNum, Format(sTimeTag(i), "HH:mm:ss.fff") & "    " & sTimeComment(i))

        Next i

        Try
            totalTime = duration.TotalSeconds
            WriteLine(FileNum, "Total time is " & Format(totalTime, "####.# seconds"))
            ' Double division, so an iCnt of zero gives infinity or NaN rather than an exception.
            ' Example: 12.5 seconds over 5 fibres gives 2.5.
            averageTimeForFibre = totalTime / iCnt
            WriteLine(FileNum, "Average time to download data for 1 fibre is " & Format(averageTimeForFibre, "##.###") & " seconds")
        Catch ex As Exception
        End Try

        ' Summary errors are swallowed above, so the file is still closed here.
        FileClose(FileNum)
    End Sub

    ''' <summary>
    ''' Does nothing when the workbook version check fails; otherwise sets bDoActivateIsDone only
    ''' after DoActivate has run.
    ''' </summary>
    Private Sub mysheet_Activate() Handles mysheet.Activate
        If (ThisWorkbook.m_hidden.CheckWorkbookVersion = False) Then Exit Sub
        DoActivate()
        ThisWorkbook.bDoActivateIsDone = True
    End Sub

    ''' <summary>
    ''' Public so the activation work can run without the event; exclusive sheet mode suppresses it.
    ''' </summary>
    Public Sub DoActivate()
        '
        'When worksheet is activated
        '
        If (ThisWorkbook.bSheetExclusive) Then Exit Sub

        ' Records this sheet as current before the toolbar is rebuilt for it.
        ThisWorkbook.RecordCurrentSheet(mysheet, -1)
        CreateSollemexBar()
    End Sub

    Private Sub ClearCells()
        '
        'Clear the worksheet
        '
        Dim c, r As Integer
        Dim rng, rngAll As Excel.Range

        ' CurrentRegion around A3 takes in the whole contiguous block, including header rows that
        ' touch the data, so its counts serve as the last row and column; clearing from row 3
        ' keeps rows 1 and 2.
        rng = mysheet.Cells(3, 1).CurrentRegion()
        r = rng.Rows.Count
        c = rng.Columns.Count

        rngAll = mysheet.Range(mysheet.Cells(3, 1), mysheet.Cells(r, c))

        rngAll.ClearFormats()
        rngAll.ClearContents()

        ' The title goes back to the two headings without serial or time; any A1:I1 merge is left
        ' as it is.
        mysheet.Range("A1:I1").Value = ctlToolbar.GetString("MeterDumpHeading1.Text") & " ," & _
             ctlToolbar.GetString("MeterDumpHeading2.Text")

    End Sub

    ''' <summary>
    ''' Public entry for rebuilding the toolbar outside the sheet events.
    ''' </summary>
    Public Sub ReloadSollemexbar()
        CreateSollemexBar()
    End Sub
    ''' <summary>
    ''' Builds a grid of test menus: 15 popups I=0 to I=14, each with 25 items J=0 to J=24, and item
    ''' id I * 25 + J. For example, I=2, J=3 gets 53, and ids run from 0 to 374.
    ''' </summary>
    Private Sub CreateSollemexBar_Test()
        '
        'Populate sollemex bar
        'test for 2000
        Dim iIdxR, iIdxC, SheetIdx, NextCol, StartCol, NumOfTestTypes As Integer
        Dim cb As Office.CommandBar
        Dim sCaption, tip As String
        Dim rlnPopup As Office.CommandBarPopup
        sCaption = ""
        tip = ""

        'Find out which column to put buttons
        SheetIdx = ThisWorkbook.m_sheets.IndexOf(ThisWorkbook.KitsSheet.SheetId.MeterDump, -1)

        'Try to connect buttons on columns  - only one button
        NextCol = 0
        StartCol = 15
        NumOfTestTypes = 25
        Try
            'Attempt to create Sollemexbars
            Try
                'Add butons on a separate menu for each row (0th) - this may raise an exception
                ThisWorkbook.m_tbMan.AddSollemexBars(SheetIdx)

            Catch ex1 As ArgumentOutOfRangeException
            End Try

            'Dont try to insert buttons if the toolbar dosent exist
            cb = General.KitsApplication.CommandBars(General.TOOLBAR_NAME)
            If cb Is Nothing Then Exit Sub

            ThisWorkbook.m_tbMan.ClearSollemexbar()
            ' NextCol is 0 here, so the popups start at I=0.
            NextCol = NextCol * StartCol 'Start of this row

            For iIdxR = NextCol To (NextCol + StartCol - 1)
                Try
                    sCaption = "I=" & iIdxR
                    tip = ""
                    rlnPopup = ThisWorkbook.m_tbMan.AddMenuToBar(cb, sCaption, tip)

                    'Add buttons on this row to thid popup
                    For iIdxC = 0 To NumOfTestTypes - 1
                        ' Each item has its own Try, so one failed item does not stop the rest of
                        ' its popup.
                        Try

                            sCaption = "J=" & iIdxC
                            ThisWorkbook.m_tbMan.AddItemToMenu(rlnPopup, sCaption, 42, (iIdxR * NumOfTestTypes) + iIdxC, SheetIdx, True)
                        Catch ex As Exception
                        End Try
                    Next iIdxC

                    'Ignore missing button as it will be a doddle to add the next time the workbook opens
                Catch ex As Exception
                End Try
            Next iIdxR

        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Adds the sheet's bars, then clears the toolbar and adds four buttons: connect, the two
    ''' resource-named buttons that Dispatch handles, and jump.
    ''' </summary>
    Private Sub CreateSollemexBar()
        '
        'Populate sollemex bar
        '
        Dim SheetIdx As Integer
        Dim cb As Office.CommandBar
        Dim sCaption, tip As String

        sCaption = ""
        tip = ""

        'Find out which column to put buttons
        SheetIdx = ThisWorkbook.m_sheets.IndexOf(ThisWorkbook.KitsSheet.SheetId.MeterDump, -1)

        Try
            'Attempt to create Sollemexbars
            Try
                'Add butons on a separate menu for each row (0th) - this may raise an exception
                ThisWorkbook.m_tbMan.AddSollemexBars(SheetIdx)
            Catch ex1 As ArgumentOutOfRangeException
                ' Only ArgumentOutOfRangeException is caught here, so the buttons still get added;
                ' any other exception falls to the outer Catch and no buttons are added.
                WelsaNix.General.GerrorMessenger(ModNum, 3, ex1.Message)
            End Try

            'Dont try to insert buttons if the toolbar dosent exist
            cb = General.KitsApplication.CommandBars(General.TOOLBAR_NAME)
            ' Without the named toolbar nothing is cleared or added.
            If cb Is Nothing Then Exit Sub

            ThisWorkbook.m_tbMan.ClearSollemexbar()

            ' Each button has its own Try and error code, 4 to 7, so one failure leaves the other
            ' buttons in place.
            Try
                ThisWorkbook.m_tbMan.GetConnectNameTip(sCaption, tip)
                ThisWorkbook.m_tbMan.AddButtonToBar(cb, sCaption, 2, tip, 64, SheetIdx)

            Catch ex1 As Exception
                WelsaNix.General.GerrorMessenger(ModNum, 4, ex1.Message)
            End Try

            Try
                sCaption = ctlToolbar.GetString("MeterDumpToolBarButton3.Text")
                tip = ctlToolbar.GetString("MeterDumpToolBarButton3.ToolTipText")
                ThisWorkbook.m_tbMan.AddButtonToBar(cb, sCaption, 3, tip, 283, SheetIdx)
            Catch ex1 As Exception
                WelsaNix.General.GerrorMessenger(ModNum, 5, ex1.Message)
            End Try

            Try

                sCaption = ctlToolbar.GetString("MeterDumpToolBarButton4.Text")
                tip = ctlToolbar.GetString("MeterDumpToolBarButton4.ToolTipText")
                ThisWorkbook.m_tbMan.AddButtonToBar(cb, sCaption, 4, tip, 1088, SheetIdx)
            Catch ex1 As Exception
                WelsaNix.General.GerrorMessenger(ModNum, 6, ex1.Message)
            End Try

            Try
                ThisWorkbook.m_tbMan.GetJumpNameTip(sCaption, tip)
                ThisWorkbook.m_tbMan.AddButtonToBar(cb, sCaption, 1, tip, 983, SheetIdx)
            Catch ex1 As Exception
                WelsaNix.General.GerrorMessenger(ModNum, 7, ex1.Message)
            End Try

        Catch ex As Exception
            WelsaNix.General.GerrorMessenger(ModNum, 8, ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Stores the sheet's current name under the MeterDump id so a rename is followed; skipped in
    ''' exclusive mode, while a template is opening, or when the version check fails.
    ''' </summary>
    Private Sub mysheet_Deactivate() Handles mysheet.Deactivate
        '
        'When worksheet is de-activated
        '
        If (ThisWorkbook.bSheetExclusive) Then Exit Sub
        If (ThisWorkbook.bOpenKitsTemplate) Then Exit Sub
        If (ThisWorkbook.m_hidden.CheckWorkbookVersion = False) Then Exit Sub

        ThisWorkbook.UpdateSheetName(mysheet.Name, ThisWorkbook.KitsSheet.SheetId.MeterDump)

    End Sub

    ''' <summary>
    ''' Routes a toolbar click by its caption; captions matching neither button are ignored.
    ''' </summary>
    Sub Dispatch(ByVal CtrlName As String)
        Select Case CtrlName
            ' Matched by caption, so these must be the same resource strings CreateSollemexBar
            ' uses for the buttons.
            Case ctlToolbar.GetString("MeterDumpToolBarButton3.Text")
                ' Filling runs only when LinkState reports a link; otherwise the click does
                ' nothing.
                If ThisWorkbook.m_tester.netMeter.LinkState() Then
                    MemFillCells()
                End If
            Case ctlToolbar.GetString("MeterDumpToolBarButton4.Text")
                ClearCells()
        End Select
    End Sub

    ''' <summary>
    ''' Loads the toolbar resources and binds mysheet to the workbook sheet registered under the
    ''' MeterDump id. A failure is logged with code 9 and also shown in a message box.
    ''' </summary>
    Sub New()
        Dim i As Integer
        Dim ole As Excel.OLEObject

        Try
            ctlToolbar = New System.Resources.ResourceManager(GetType(ctlMeterDumpToolbar))
            mysheet = General.KitsWorkbook.Sheets(ThisWorkbook.m_sheets.SheetName(ThisWorkbook.KitsSheet.SheetId.MeterDump, -1))
            For i = 1 To mysheet.OLEObjects().count
                ole = mysheet.OLEObjects(i)
                Dim oleName As Object = ole.Object.Name

            Next

        Catch ex As Exception
            WelsaNix.General.GerrorMessenger(ModNum, 9, ex.Message)
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Shrinks the time-tag arrays to one element each, drops the resource manager and releases the
    ''' sheet's COM reference, after which mysheet must not be used.
    ''' </summary>
    Public Overridable Sub Dispose()
        'Free all resources.
        ReDim sTimeTag(0)
        ReDim sTimeComment(0)
        ctlToolbar = Nothing

        If System.Runtime.InteropServices.Marshal.IsComObject(mysheet) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(mysheet)
        GC.Collect()
    End Sub

End Class
End Namespace
