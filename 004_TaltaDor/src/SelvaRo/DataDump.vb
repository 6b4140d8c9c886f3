' Binds to the "Meter Dump" worksheet and copies the readings stored in a meter's memory locations
' into rows below a localized header row. While that sheet is active it adds four buttons to a
' named toolbar, and on deactivation it removes them again. Dispatch routes a pressed button's
' caption to either the dump or the clear routine. The constructor must set the resource manager,
' meter and sheet first, because the handlers and Dispatch all rely on them. The same resource
' captions must match across button creation, removal and dispatch.
Option Explicit On
Option Strict Off

Imports Microsoft.Office.Interop.Excel
Imports Microsoft.Office.Interop.Excel.XlBordersIndex

Namespace SelvaRo
Public Class DataDump

    ''' <summary>
    ''' Declared WithEvents so the Activate and Deactivate handlers below fire; the constructor
    ''' assigns it, which wires them up.
    ''' </summary>
    Private WithEvents mysheet As Worksheet
    Private m_Meter As Interop.KiDrv2Lib.KIMeter
    Private locRM As ResourceManager


    ''' <summary>
    ''' k is the last row already used and m is the 1-based location number, while MemLoc is indexed
    ''' from zero. Writes Count rows from k+1 and returns the new last row, e.g. k=1 and Count=3
    ''' fill rows 2–4 and return 4.
    ''' </summary>
    Private Function FillCell(ByVal k As Integer, ByVal m As Integer) As Integer

        Dim i As Integer
        Dim y As Double
        Dim lambda As Double
        Dim Rng As Range
        Dim Len As Integer
        Dim TotalLen As Integer
        Dim mydata As Interop.KiDrv2Lib.KIMemData

        TotalLen = 0

        Len = 0


        mydata = CType(m_Meter.MemLoc((m - 1)), Interop.KiDrv2Lib.KIMemData)

        ' A Type of 6 selects the wide layout with remote readings in columns 5–9. Any other value
        ' writes only columns 3 and 4.
        TotalLen = mydata.Type
        Len = mydata.Count


        For i = 1 To Len
            Rng = mysheet.Cells(k + i, 1)
            Rng.Interior.Color = RGB(110, 120, 130)
            Rng.Borders(xlEdgeBottom).ColorIndex = 2
            Rng.Borders(xlEdgeBottom).LineStyle = 2
            Rng.Borders(xlEdgeBottom).Weight = 2
            Rng.Value = m

            lambda = mydata.Wavelength((CShort(i - 1)))
            ' The wavelength is stored as text with an "nm" suffix, so column 2 holds strings
            ' rather than numbers.
            mysheet.Cells((k + i), 2) = CStr(lambda) & "nm"
            If (TotalLen = 6) Then
                y = mydata.MeterReading((CShort(i - 1)))
                mysheet.Cells((k + i), 3) = y
                y = mydata.MeterRef((CShort(i - 1)))
                mysheet.Cells((k + i), 4) = y
                y = mydata.ReturnLoss((CShort(i - 1)))
                mysheet.Cells((k + i), 5) = y
                y = mydata.RemoteMeterReading((CShort(i - 1)))
                mysheet.Cells((k + i), 6) = y
                y = mydata.RemoteMeterRef((CShort(i - 1)))
                mysheet.Cells((k + i), 7) = y
                y = mydata.RemoteReturnLoss((CShort(i - 1)))
                mysheet.Cells((k + i), 8) = y
                ' The remote serial is a per-location value, so the same number repeats on every
                ' row of that location.
                y = mydata.RemoteSN
                mysheet.Cells((k + i), 9) = y
            Else
                y = mydata.MeterReading((CShort(i - 1)))
                mysheet.Cells((k + i), 3) = y
                y = mydata.MeterRef((CShort(i - 1)))
                mysheet.Cells((k + i), 4) = y
            End If
            ' Every row gets a double right border on column 8, the last header column, whatever
            ' the Type. In wide rows the serial in column 9 sits outside it.
            Rng = mysheet.Cells((k + i), 8)
            Rng.Borders(xlEdgeRight).ColorIndex = 15
            Rng.Borders(xlEdgeRight).LineStyle = XlLineStyle.xlDouble
            Rng.Borders(xlEdgeRight).Weight = 2
        Next


        Return (CInt(k + Len))

    End Function


    ''' <summary>
    ''' Writes the eight header cells in row 1 and then appends every location beneath them. It does
    ''' not clear the sheet first, so each run rewrites from row 2 onward; ClearCells is the
    ''' separate step that empties the block.
    ''' </summary>
    Private Sub MemFillCells()

        Dim j As Integer

        For j = 1 To 8
            Dim cell As Range
            cell = mysheet.Cells(1, j)
            cell.WrapText = True
            cell.Font.Bold = True
            cell.Interior.Color = RGB(70, 120, 130)
            cell.Borders(xlEdgeLeft).ColorIndex = 2
            cell.Borders(xlEdgeLeft).LineStyle = 2
            cell.Borders(xlEdgeLeft).Weight = 2

            If (j = 1) Then
                cell.Borders(xlDiagonalDown).ColorIndex = 2
            End If
            Select Case j
                Case 1
                    cell.Value = locRM.GetString("DataDumpCell1")
                Case 2
                    cell.Value = locRM.GetString("DataDumpCell2")
                Case 3
                    cell.Value = locRM.GetString("DataDumpCell3")
                Case 4
                    cell.Value = locRM.GetString("DataDumpCell4")
                Case 5
                    cell.Value = locRM.GetString("DataDumpCell5")
                Case 6
                    cell.Value = locRM.GetString("DataDumpCell6")
                Case 7
                    cell.Value = locRM.GetString("DataDumpCell7")
                Case 8
                    cell.Value = locRM.GetString("DataDumpCell8")
            End Select
        Next j

        Dim p As Integer
        Dim x As Integer
        Dim n As Integer

        Dim k As Integer

        ' Any exception ends the dump with a message, and the rows already written stay on the sheet.
        Try

            ' x starts at 1 so the first location lands in row 2, under the header. With no
            ' locations, x stays 1 and the closing border goes under the header itself.
            p = m_Meter.MemCount
            x = 1

            'there can be variable entried per location

            For n = 1 To p
                x = FillCell(x, n)
            Next

            ' Closes the table with a continuous bottom border across columns 1–8 of the last row
            ' written.
            For k = 1 To 8
                Dim Rng As Range
                Rng = mysheet.Cells(x, k)
                Rng.Borders(xlEdgeBottom).ColorIndex = 15
                Rng.Borders(xlEdgeBottom).LineStyle = XlLineStyle.xlContinuous
                Rng.Borders(xlEdgeBottom).Weight = 2
            Next k

        Catch e2 As Exception
            MsgBox(e2.Message)


        End Try

    End Sub

    ''' <summary>
    ''' Buttons are added on each activation and removed in mysheet_Deactivate, so they appear only
    ''' while this sheet is active.
    ''' </summary>
    Private Sub mysheet_Activate() Handles mysheet.Activate

        CreateSollemexBar()


    End Sub


    Private Sub ClearCells()

        Dim rng As Range
        ' CurrentRegion takes the contiguous block around A1, which covers the header and the dump
        ' rows.
        rng = mysheet.Cells(1, 1).CurrentRegion
        rng.ClearFormats()
        rng.ClearContents()

    End Sub


    ''' <summary>
    ''' Does nothing if the named toolbar is absent. An exception ends the routine silently, so any
    ''' buttons after the failing one are not added.
    ''' </summary>
    Private Sub CreateSollemexBar()

        Try

            Dim myTB As Microsoft.Office.Core.CommandBar
            myTB = CType(Application.CommandBars.Item(TOOLBAR_NAME), Microsoft.Office.Core.CommandBar)
            If (myTB Is Nothing) Then
                Exit Sub
            End If

            Dim tbname As String
            Dim tooltip As String

            tbname = locRM.GetString("DataDumpToolbar1")
            tooltip = locRM.GetString("DataDumpTooltip1")
            m_tbMan.AddButtonToBar(myTB, tbname, 2, tooltip, 64)

            tbname = locRM.GetString("DataDumpToolbar2")
            tooltip = locRM.GetString("DataDumpTooltip2")
            m_tbMan.AddButtonToBar(myTB, tbname, 3, tooltip, 283)

            tbname = locRM.GetString("DataDumpToolbar3")
            tooltip = locRM.GetString("DataDumpTooltip3")
            m_tbMan.AddButtonToBar(myTB, tbname, 4, tooltip, 1088)

            ' The fourth button is given an empty caption, and Deactivate looks it up by that same
            ' empty string.
            tbname = ""
            tooltip = locRM.GetString("DataDumpTooltip4")
            m_tbMan.AddButtonToBar(myTB, tbname, 1, tooltip, 983)

        Catch ex As Exception

        End Try

    End Sub


    ''' <summary>
    ''' Removes the buttons by caption in the order they were added. If the first caption is not
    ''' found, the lookup is retried with the DisconnectCaption string. A missing second or third
    ''' button is tolerated. Any other failure silently stops the removal, which leaves the
    ''' remaining buttons in place.
    ''' </summary>
    Private Sub mysheet_Deactivate() Handles mysheet.Deactivate

        Try

            Dim myTB As Microsoft.Office.Core.CommandBar
            myTB = CType(Application.CommandBars.Item(TOOLBAR_NAME), Microsoft.Office.Core.CommandBar)
            If (myTB Is Nothing) Then
                Exit Sub
            End If

            ' REM - clean up toolbar

            Dim button As Microsoft.Office.Core.CommandBarControl
            Dim tbname As String
            Dim tooltip As String


            tbname = locRM.GetString("DataDumpToolbar1")
            tooltip = locRM.GetString("DataDumpTooltip1")
            Try
                button = myTB.Controls.Item(tbname)
            Catch ex As ArgumentException
                tbname = locRM.GetString("DisconnectCaption")
                button = myTB.Controls.Item(tbname)
            End Try
            button.Delete()

            tbname = locRM.GetString("DataDumpToolbar2")
            tooltip = locRM.GetString("DataDumpTooltip2")
            Try
                button = myTB.Controls.Item(tbname)
            Catch ex As ArgumentException
                button = Nothing
            End Try
            If button IsNot Nothing Then button.Delete()


            tbname = locRM.GetString("DataDumpToolbar3")
            tooltip = locRM.GetString("DataDumpTooltip3")
            Try
                button = myTB.Controls.Item(tbname)

            Catch ex As ArgumentException
                button = Nothing
            End Try
            If button IsNot Nothing Then button.Delete()


            tbname = ""
            tooltip = locRM.GetString("DataDumpTooltip4")
            button = myTB.Controls.Item(tbname)
            button.Delete()


        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Searches RGB triples with each component from 1 to 256 for one equal to lC. It returns the
    ''' first match as "r,g,b", or an empty string if none is found, after up to 256³ comparisons.
    ''' </summary>
    Private Function findlc(ByVal lC As Long) As String

        ' On Error Resume Next
        findlc = ""
        Dim I As Long
        Dim j As Long
        Dim k As Long

        For I = 1 To 256
            For j = 1 To 256
                For k = 1 To 256
                    If RGB(I, j, k) = lC Then
                        findlc = I & "," & j & "," & k
                        Exit Function
                    End If
                Next k
            Next j
        Next I
    End Function

    ''' <summary>
    ''' Paints a 24×24×24 colour grid: cell (24*I+j, k) gets RGB(10*I, 10*j, 10*k) and that triple
    ''' as its label. For example, I=j=k=1 gives row 25, column 1, RGB(10,10,10), and the grid spans
    ''' rows 25–600.
    ''' </summary>
    Private Sub colormap()

        Dim I As Long
        Dim j As Long
        Dim k As Long

        Dim rng As Range

        For I = 1 To 24
            For j = 1 To 24
                For k = 1 To 24
                    rng = mysheet.Cells(24 * I + j, k)
                    rng.Interior.Color = RGB(10 * I, 10 * j, 10 * k)
                    rng.Value = I & "," & j & "," & k
                Next k
            Next j
        Next I
    End Sub

    ''' <summary>
    ''' Fills A1:A100 with the interior palette index equal to each row number.
    ''' </summary>
    Public Sub colorindex()

        Dim i As Integer

        For i = 1 To 100
            Dim j As Range
            j = mysheet.Cells(i, 1)
            j.Interior.ColorIndex = i
        Next
    End Sub

    ''' <summary>
    ''' Matching is on the localized captions, so they must equal the captions given to the buttons
    ''' in CreateSollemexBar.
    ''' </summary>
    Public Sub Dispatch(ByVal CtrlName As String)

        ' Only the second and third captions do anything. The first caption and the empty fourth
        ' one fall through without effect.
        Select Case CtrlName
            Case locRM.GetString("DataDumpToolbar2")
                MemFillCells()
            Case locRM.GetString("DataDumpToolbar3")
                ClearCells()
        End Select

    End Sub

    ''' <summary>
    ''' Any failure shows its message and leaves the later fields unset. For example, a missing
    ''' "Meter Dump" sheet leaves mysheet as Nothing, so no sheet events are handled.
    ''' </summary>
    Public Sub New(ByVal pMeter As Interop.KiDrv2Lib.KIMeter)

        Dim i As Integer
        Dim myOleObject As Microsoft.Office.Interop.Excel.OLEObject

        Try

            locRM = New ResourceManager
            m_Meter = pMeter
            mysheet = workbook.Sheets("Meter Dump")

            For i = 1 To mysheet.OLEObjects().count
                myOleObject = mysheet.OLEObjects(i)
                Dim s = myOleObject.Object.Name()
            Next
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try


    End Sub

End Class
End Namespace
