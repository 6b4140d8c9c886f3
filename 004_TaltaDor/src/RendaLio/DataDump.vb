' Drives the "Meter Dump" worksheet: it reads every stored memory location from a KIMeter, writes
' them as formatted rows under a localized header, and can clear that block again. The sheet is
' held WithEvents, so activating it adds four buttons to the shared toolbar and deactivating
' removes them again by caption. Clicks arrive through Dispatch, which matches the caption against
' the same resource strings used to create and delete the buttons, so those strings must agree in
' all three places. MemFillCells walks the locations in order, and FillCell returns the last row
' it wrote, so each block starts right below the previous one.
Option Strict Off
Option Explicit On 

Imports System.Diagnostics
Imports Microsoft.Office.Core
Imports KiDrv2Lib

Namespace RendaLio
Public Class DataDump
    ''' <summary>
    ''' Its WithEvents binding drives the Activate and Deactivate handlers; only the constructor
    ''' sets it.
    ''' </summary>
    Private WithEvents mysheet As Excel.Worksheet
    Private m_Meter As KiDrv2Lib.KIMeter
    Private locRM As ResourceManager

    ''' <summary>
    ''' k is the last row already filled and m the 1-based location number; rows k+1 through k+Count
    ''' are written and k+Count is returned as the new last row. For example, k=1 (the header) and a
    ''' location with 3 readings fills rows 2 to 4 and returns 4.
    ''' </summary>
    Private Function FillCell(ByVal k As Integer, ByVal m As Integer) As Integer
        ' Purpose is to concentrate the read memory command within this function
        Dim i As Integer, j As Integer
        Dim retval As Integer = 0
        Dim count As Integer = 0
        Dim type As Integer = 0
        Dim wl As Double
        Dim value As Double
        Dim c As Excel.Range

        ' MemLoc is zero-based, hence m - 1; the per-reading arrays below are likewise read with i
        ' - 1.
        Dim memdata As KIMemData = m_Meter.MemLoc(m - 1)
        type = memdata.Type
        count = memdata.Count
        For i = 1 To count
            c = mysheet.Cells(k + i, 1)
            c.Interior.Color = RGB(110, 120, 130)
            ' Border index 9 is the bottom edge in Excel's XlBordersIndex.
            c.Borders(9).ColorIndex = 2
            c.Borders(9).LineStyle = 2
            c.Borders(9).Weight = 2 '<Excel.constants.XlBorderWeight.xlThin
            ' Column 1 gets the location number, repeated on every reading row of that location.
            c.value = m
            wl = memdata.Wavelength(i - 1)
            ' instrument wavelength is in nm
            mysheet.Cells(k + i, 2) = CStr(wl) & "nm"
            ' Type 6 locations also carry remote-end values and fill columns 3 to 9; every other
            ' type fills only the reading and the reference in columns 3 and 4.
            If type = 6 Then
                value = memdata.MeterReading(i - 1)
                mysheet.Cells(k + i, 3) = value
                value = memdata.MeterRef(i - 1)
                mysheet.Cells(k + i, 4) = value
                value = memdata.ReturnLoss(i - 1)
                mysheet.Cells(k + i, 5) = value
                value = memdata.RemoteMeterReading(i - 1)
                mysheet.Cells(k + i, 6) = value
                value = memdata.RemoteMeterRef(i - 1)
                mysheet.Cells(k + i, 7) = value
                value = memdata.RemoteReturnLoss(i - 1)
                mysheet.Cells(k + i, 8) = value
                ' RemoteSN is a single value per location, so the same number repeats on each of
                ' its rows.
                value = memdata.RemoteSN
                mysheet.Cells(k + i, 9) = value
            Else
                value = memdata.MeterReading(i - 1)
                mysheet.Cells(k + i, 3) = value
                value = memdata.MeterRef(i - 1)
                mysheet.Cells(k + i, 4) = value
            End If

            c = mysheet.Cells(k + i, 8)
            ' Index 10 is the right edge, so column 8 gets a double vertical line on every data
            ' row.
            c.Borders(10).ColorIndex = 15
            c.Borders(10).LineStyle = Excel.XlLineStyle.xlDouble
            c.Borders(10).Weight = 2 '<Excel.constants.XlBorderWeight.xlThin

        Next

        Return k + count
    End Function
    Private Sub MemFillCells()
        Dim i, j, count As Integer
        Dim c As Excel.Range
        For j = 1 To 8
            c = mysheet.Cells(1, j)

            c.WrapText = True
            c.Font.Bold = True
            c.Interior.Color = RGB(70, 120, 130)

            ' Index 7 is the left edge; index 5, set only on the first cell, is the diagonal-down
            ' border.
            c.Borders(7).ColorIndex = 2
            c.Borders(7).LineStyle = 2
            c.Borders(7).Weight = 2 '<Excel.constants.XlBorderWeight.xlThin
            If j = 1 Then
                c.Borders(5).ColorIndex = 2
            End If
            Select Case j
                Case 1
                    c.Value = locRM.GetString("DataDumpCell1")
                Case 2
                    c.Value = locRM.GetString("DataDumpCell2")
                Case 3
                    c.Value = locRM.GetString("DataDumpCell3")
                Case 4
                    c.Value = locRM.GetString("DataDumpCell4")
                Case 5
                    c.Value = locRM.GetString("DataDumpCell5")
                Case 6
                    c.Value = locRM.GetString("DataDumpCell6")
                Case 7
                    c.Value = locRM.GetString("DataDumpCell7")
                Case 8
                    c.Value = locRM.GetString("DataDumpCell8")
            End Select
        Next
        ' Any meter or sheet error stops the fill and is reported, and rows already written stay on the
        ' sheet.
        Try
            ' j starts at the header row and each FillCell call moves it past the rows just
            ' written; with MemCount 0 the loop is skipped and j stays 1.
            count = m_Meter.MemCount
            j = 1
            For i = 1 To count
                j = FillCell(j, i)
            Next
            'draw a line under the last row
            For i = 1 To 8
                ' The closing line sits on row j, the last data row, or on the header row when
                ' nothing was read.
                c = mysheet.Cells(j, i)
                c.Borders(9).ColorIndex = 15
                c.Borders(9).LineStyle = 1 '<Excel.constants.XlLine.xlContinuous
                c.Borders(9).Weight = 2 '<Excel.constants.XlBorderWeight.xlThin
            Next
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    Private Sub mysheet_Activate() Handles mysheet.Activate
        CreateSollemexBar()
    End Sub
    Private Sub ClearCells()
        Dim r As Excel.Range

        ' CurrentRegion grows from A1 to the block bounded by empty rows and columns, so the
        ' header and the dump rows clear together, while cells cut off by a blank row or column
        ' stay.
        r = mysheet.Cells(1, 1).CurrentRegion
        r.ClearFormats()
        r.ClearContents()
    End Sub
    Private Sub CreateSollemexBar()
        Try


            Dim cmdBar As CommandBar
            Dim str1 As String
            Dim tt As String

            cmdBar = Application.CommandBars.Item(TOOLBAR_NAME)

            ' A missing toolbar ends the method here or in the catch, which only asserts in debug
            ' builds.
            If cmdBar Is Nothing Then
                Return
            End If
            tt = locRM.GetString("DataDumpToolbar1")
            str1 = locRM.GetString("DataDumpTooltip1")
            m_tbMan.AddButtonToBar(cmdBar, tt, 2, str1, 64)

            tt = locRM.GetString("DataDumpToolbar2")
            str1 = locRM.GetString("DataDumpTooltip2")
            m_tbMan.AddButtonToBar(cmdBar, tt, 3, str1, 283)

            tt = locRM.GetString("DataDumpToolbar3")
            str1 = locRM.GetString("DataDumpTooltip3")
            m_tbMan.AddButtonToBar(cmdBar, tt, 4, str1, 1088)
            tt = ""
            ' The fourth button is given an empty caption, which Deactivate relies on to find it
            ' again with "".
            str1 = locRM.GetString("DataDumpTooltip4")
            m_tbMan.AddButtonToBar(cmdBar, tt, 1, str1, 983)

        Catch ex As Exception
            Debug.Assert(False, ex.Message)
        End Try
    End Sub

    Private Sub mysheet_Deactivate() Handles mysheet.Deactivate
        Try
            Dim cmdBar As CommandBar
            Dim btn As CommandBarControl
            Dim str1 As String
            Dim tt As String

            cmdBar = Application.CommandBars.Item(TOOLBAR_NAME)

            If cmdBar Is Nothing Then
                Return
            End If

            tt = locRM.GetString("DataDumpToolbar1")
            str1 = locRM.GetString("DataDumpTooltip1")
            Try
                ' The first button may carry the localized disconnect caption instead, so a failed
                ' lookup retries with that caption.
                btn = cmdBar.Controls.Item(tt)
            Catch ex As System.ArgumentException
                tt = locRM.GetString("DisconnectCaption")
                btn = cmdBar.Controls.Item(tt)
            End Try

            Debug.Assert(btn.TooltipText = str1)
            btn.Delete()

            tt = locRM.GetString("DataDumpToolbar2")
            str1 = locRM.GetString("DataDumpTooltip2")

            ' A missing second or third button is ignored; the first and fourth lookups have no
            ' local handler, so a failure there jumps to the outer catch and the buttons after it
            ' stay on the bar.
            Try
                btn = cmdBar.Controls.Item(tt)
                Debug.Assert(btn.TooltipText = str1)
                btn.Delete()
            Catch ex As System.ArgumentException
            End Try

            tt = locRM.GetString("DataDumpToolbar3")
            str1 = locRM.GetString("DataDumpTooltip3")

            Try
                btn = cmdBar.Controls.Item(tt)
                Debug.Assert(btn.TooltipText = str1)
                btn.Delete()
            Catch ex As System.ArgumentException

            End Try

            tt = ""
            str1 = locRM.GetString("DataDumpTooltip4")
            btn = cmdBar.Controls.Item(tt)
            Debug.Assert(btn.TooltipText = str1)
            btn.Delete()

        Catch ex As Exception
            Debug.Assert(False, ex.Message)
        End Try

    End Sub

    Private Function findlc(ByVal lC As Long) As String
        On Error Resume Next
        'description find the r,g,b components
        'argument long integer color long integer
        'return string with three integers
        Dim i, j, k As Long
        Dim retval As String = ""
        ' Tries red, green and blue in nested order; the first triple whose RGB value equals lC is
        ' returned as "r,g,b", and an empty string is returned when none matches.
        For i = 1 To 256
            For j = 1 To 256
                For k = 1 To 256
                    If RGB(i, j, k) = lC Then GoTo Found
                Next
            Next
        Next
        Return retval
Found:
        retval = CStr(i) & "," & CStr(j) & "," & CStr(k)
        Return retval
    End Function
    Private Sub colormap()

        Dim rowi, columnj As Long
        Dim b As Long
        For rowi = 1 To 24
            For columnj = 1 To 24
                For b = 1 To 24
                    ' Each rowi and columnj pair gets its own row, 24*rowi+columnj, so rows 25 to
                    ' 600 are used and b picks the column; e.g. rowi=1, columnj=2, b=3 puts
                    ' RGB(10,20,30) in row 26, column 3.
                    With mysheet.Cells(24 * rowi + columnj, b)
                        .Interior.Color = RGB(10 * rowi, 10 * columnj, 10 * b)
                        .Value = rowi & "," & columnj & "," & b
                    End With


                Next
            Next
        Next

    End Sub
    Public Sub colorindex()  ' test routine
        Dim i As Integer = 0
        For i = 1 To 100
            With mysheet.Cells(i, 1)
                .Interior.ColorIndex = i ' test
            End With
        Next
    End Sub

    Public Sub Dispatch(ByVal CtrlName As String)
        Select Case CtrlName
            ' The case values are read from the resource file at run time, so matching follows the
            ' current localization; any other caption, including those of the first and fourth
            ' buttons, only writes a debug trace.
            Case locRM.GetString("DataDumpToolbar2")
                MemFillCells()
            Case locRM.GetString("DataDumpToolbar3")
                ClearCells()
            Case Else
                Debug.WriteLine(String.Concat("TODO: Implement ", CtrlName, " in DataDump Dispatch"))
        End Select


    End Sub
    Public Sub New(ByVal pMeter As KIMeter)
        'Constructor
        'description Sets the meter object
        'argument pMeter
        Dim j, k As Integer
        Dim btn As Excel.OLEObject
        Dim i As Integer
        Dim procname As Object

        Try

            ' locRM is created first, since the toolbar and dispatch code later look up every
            ' caption through it.
            locRM = New ResourceManager
            m_Meter = pMeter
            ' Assigning the WithEvents field hooks the sheet's events; if the sheet cannot be
            ' found, the error is shown and the object keeps no sheet.
            mysheet = workbook.Sheets("Meter Dump")
            j = 1
            k = CInt(mysheet.OLEObjects().count)
            ' OLEObjects is 1-based; each embedded control's name is only written to debug output.
            For i = j To k
                btn = mysheet.OLEObjects(i)
                procname = btn.Object.Name
                Debug.WriteLine("Todo:" & btn.Object.Name)
            Next


        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
End Class
End Namespace
