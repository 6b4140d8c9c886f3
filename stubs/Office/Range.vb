' Stands in for Excel's Range (Microsoft.Office.Interop.Excel.Range) and the objects it hands out: Font, Interior,
' Borders/Border, Characters, Comment, XPath. Cells live in the NPOI workbook behind the sheet.
Imports NPOI.SS.UserModel
Imports NPOI.SS.Util

Namespace Microsoft.Office.Interop.Excel
    Public Class Range
        Implements IEnumerable
        Friend ReadOnly Ws As WorksheetClass
        Friend ReadOnly Areas As List(Of Integer())
        ' 0: cells; 1: a Rows view (Count and Item go by row); 2: a Columns view.
        Friend ReadOnly Kind As Integer

        Friend Sub New(ws As WorksheetClass, areas As List(Of Integer()), Optional kind As Integer = 0)
            Me.Ws = ws
            Me.Areas = areas
            Me.Kind = kind
        End Sub

        Friend Sub New(ws As WorksheetClass, r1 As Integer, c1 As Integer, r2 As Integer, c2 As Integer, Optional kind As Integer = 0)
            Me.New(ws, New List(Of Integer()) From {New Integer() {Math.Min(r1, r2), Math.Min(c1, c2), Math.Max(r1, r2), Math.Max(c1, c2)}}, kind)
        End Sub

        Friend ReadOnly Property Ar As Integer()
            Get
                Return Areas(0)
            End Get
        End Property

        Friend ReadOnly Property Sh As ISheet
            Get
                Return Ws.Sh
            End Get
        End Property

        Friend ReadOnly Property Book As Workbook
            Get
                Return Ws.Book
            End Get
        End Property

        ''' <summary>Every (row, column) of every area; for huge areas only the cells that exist.</summary>
        Friend Iterator Function Positions() As IEnumerable(Of Integer())
            For Each a In Areas
                ' Above 200000 cells only cells that already exist are visited, so a format set
                ' this way on whole rows or columns reaches no empty cell and no cell filled
                ' later; in Excel such a format covers the empty cells of those rows or columns
                ' too.
                If CLng(a(2) - a(0) + 1) * (a(3) - a(1) + 1) > 200000 Then
                    For r = a(0) To Math.Min(a(2), Sh.LastRowNum + 1)
                        Dim row = Sh.GetRow(r - 1)
                        If row Is Nothing Then Continue For
                        For Each c As ICell In row.Cells.ToArray()
                            If c.ColumnIndex + 1 >= a(1) AndAlso c.ColumnIndex + 1 <= a(3) Then Yield New Integer() {r, c.ColumnIndex + 1}
                        Next
                    Next
                Else
                    For r = a(0) To a(2)
                        For c = a(1) To a(3)
                            Yield New Integer() {r, c}
                        Next
                    Next
                End If
            Next
        End Function

        Friend Iterator Function CellsOf(create As Boolean) As IEnumerable(Of ICell)
            For Each p In Positions()
                Dim c = Ws.GetCell(p(0), p(1), create)
                If c IsNot Nothing Then Yield c
            Next
        End Function

        Private Function One(r As Integer, c As Integer) As Range
            Return New Range(Ws, r, c, r, c)
        End Function

        ''' <summary>A cell (or row, or column) relative to the range; setting it sets that cell's value.</summary>
        Default Public Property Item(RowIndex As Object, Optional ColumnIndex As Object = Nothing) As Object
            Get
                Return ItemRange(RowIndex, ColumnIndex)
            End Get
            Set(value As Object)
                If TypeOf value Is Range Then value = CType(value, Range).Value
                ItemRange(RowIndex, ColumnIndex).Value = value
            End Set
        End Property

        Friend Function ItemRange(RowIndex As Object, ColumnIndex As Object) As Range
            If TypeOf RowIndex Is String Then Return Ws.Range(RowIndex)
            Dim i = CInt(RowIndex)
            If Kind = 1 Then Return New Range(Ws, Ar(0) + i - 1, Ar(1), Ar(0) + i - 1, Ar(3))
            If Kind = 2 Then Return New Range(Ws, Ar(0), Ar(1) + i - 1, Ar(2), Ar(1) + i - 1)
            If ColumnIndex Is Nothing OrElse TypeOf ColumnIndex Is System.Reflection.Missing Then
                Dim w = Ar(3) - Ar(1) + 1
                Return One(Ar(0) + (i - 1) \ w, Ar(1) + (i - 1) Mod w)
            End If
            Return One(Ar(0) + i - 1, Ar(1) + CInt(ColumnIndex) - 1)
        End Function

        ''' <summary>A range relative to this one's top left cell.</summary>
        Public ReadOnly Property Range(Cell1 As Object, Optional Cell2 As Object = Nothing) As Range
            Get
                Dim r = Ws.Range(Cell1, Cell2)
                Dim areas As New List(Of Integer())
                For Each a In r.Areas
                    areas.Add(New Integer() {a(0) + Ar(0) - 1, a(1) + Ar(1) - 1, a(2) + Ar(0) - 1, a(3) + Ar(1) - 1})
                Next
                Return New Range(Ws, areas)
            End Get
        End Property

        Public ReadOnly Property Cells As Range
            Get
                Return New Range(Ws, Areas)
            End Get
        End Property

        Public ReadOnly Property Rows As Range
            Get
                Return New Range(Ws, Areas, 1)
            End Get
        End Property

        Public ReadOnly Property Columns As Range
            Get
                Return New Range(Ws, Areas, 2)
            End Get
        End Property

        Public ReadOnly Property EntireRow As Range
            Get
                Return New Range(Ws, Areas.Select(Function(a) New Integer() {a(0), 1, a(2), Ws.MaxCol}).ToList(), 1)
            End Get
        End Property

        Public ReadOnly Property EntireColumn As Range
            Get
                Return New Range(Ws, Areas.Select(Function(a) New Integer() {1, a(1), Ws.MaxRow, a(3)}).ToList(), 2)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                If Kind = 1 Then Return Areas.Sum(Function(a) a(2) - a(0) + 1)
                If Kind = 2 Then Return Areas.Sum(Function(a) a(3) - a(1) + 1)
                Return CInt(Areas.Sum(Function(a) CLng(a(2) - a(0) + 1) * (a(3) - a(1) + 1)))
            End Get
        End Property

        Public ReadOnly Property Row As Integer
            Get
                Return Ar(0)
            End Get
        End Property

        Public ReadOnly Property Column As Integer
            Get
                Return Ar(1)
            End Get
        End Property

        Public ReadOnly Property Worksheet As Worksheet
            Get
                Return Ws
            End Get
        End Property

        Public ReadOnly Property Parent As Object
            Get
                Return Ws
            End Get
        End Property

        Public ReadOnly Property Application As Application
            Get
                Return Book.Application
            End Get
        End Property

        Public ReadOnly Property Offset(Optional RowOffset As Object = Nothing, Optional ColumnOffset As Object = Nothing) As Range
            Get
                Dim dr = If(RowOffset Is Nothing, 0, CInt(RowOffset)), dc = If(ColumnOffset Is Nothing, 0, CInt(ColumnOffset))
                Return New Range(Ws, Areas.Select(Function(a) New Integer() {a(0) + dr, a(1) + dc, a(2) + dr, a(3) + dc}).ToList(), Kind)
            End Get
        End Property

        Public ReadOnly Property Resize(Optional RowSize As Object = Nothing, Optional ColumnSize As Object = Nothing) As Range
            Get
                Dim h = If(RowSize Is Nothing, Ar(2) - Ar(0) + 1, CInt(RowSize)), w = If(ColumnSize Is Nothing, Ar(3) - Ar(1) + 1, CInt(ColumnSize))
                Return New Range(Ws, Ar(0), Ar(1), Ar(0) + h - 1, Ar(1) + w - 1)
            End Get
        End Property

        Public ReadOnly Property Address(Optional RowAbsolute As Object = True, Optional ColumnAbsolute As Object = True, Optional ReferenceStyle As Object = Nothing, Optional External As Object = False, Optional RelativeTo As Object = Nothing) As String
            Get
                ' ReferenceStyle and RelativeTo are ignored, so the address is always in A1 style,
                ' while Excel gives R1C1 style for xlR1C1.
                Dim rd = If(RowAbsolute Is Nothing OrElse CBool(RowAbsolute), "$", ""), cd = If(ColumnAbsolute Is Nothing OrElse CBool(ColumnAbsolute), "$", "")
                Dim parts As New List(Of String)
                For Each a In Areas
                    Dim s As String
                    If a(1) = 1 AndAlso a(3) = Ws.MaxCol Then
                        s = rd & a(0) & ":" & rd & a(2)
                    ElseIf a(0) = 1 AndAlso a(2) = Ws.MaxRow Then
                        s = cd & ColName(a(1)) & ":" & cd & ColName(a(3))
                    Else
                        s = cd & ColName(a(1)) & rd & a(0)
                        If a(2) <> a(0) OrElse a(3) <> a(1) Then s &= ":" & cd & ColName(a(3)) & rd & a(2)
                    End If
                    parts.Add(s)
                Next
                Dim res = String.Join(",", parts)
                ' The sheet name is never quoted here, while Excel puts quotes around the book and
                ' sheet part when the sheet name holds spaces.
                If External IsNot Nothing AndAlso CBool(External) Then res = "[" & Book.Name & "]" & Ws.Name & "!" & res
                Return res
            End Get
        End Property

        ' ---- values ----

        Public Property Value(Optional RangeValueDataType As Object = Nothing) As Object
            Get
                Return GetValues(True)
            End Get
            Set(value As Object)
                SetValues(value, False)
            End Set
        End Property

        Public Property Value2 As Object
            Get
                Return GetValues(False)
            End Get
            Set(value As Object)
                SetValues(value, False)
            End Set
        End Property

        Public Property Formula As Object
            Get
                If Count = 1 Then Return Ws.CellFormula(Ar(0), Ar(1))
                Return Grid(Function(r, c) Ws.CellFormula(r, c))
            End Get
            Set(value As Object)
                SetValues(value, True)
            End Set
        End Property

        Public ReadOnly Property HasFormula As Object
            Get
                ' Only the first cell is checked; for several cells Excel gives True only when all
                ' of them hold formulas, and Null when just some do.
                Dim c = Ws.GetCell(Ar(0), Ar(1), False)
                Return c IsNot Nothing AndAlso c.CellType = CellType.Formula
            End Get
        End Property

        ''' <summary>The first cell's value as shown.</summary>
        Public ReadOnly Property Text As Object
            Get
                ' For several cells Excel gives Null unless they all show the same text; here the
                ' first cell's text is given in every case.
                Return Ws.CellText(Ar(0), Ar(1))
            End Get
        End Property

        Private Function GetValues(dates As Boolean) As Object
            If Count = 1 Then Return Ws.CellValue(Ar(0), Ar(1), dates)
            Return Grid(Function(r, c) Ws.CellValue(r, c, dates))
        End Function

        Private Function Grid(f As Func(Of Integer, Integer, Object)) As Object(,)
            Dim a = Me.Ar
            Dim arr = CType(Array.CreateInstance(GetType(Object), New Integer() {a(2) - a(0) + 1, a(3) - a(1) + 1}, New Integer() {1, 1}), Object(,))
            For r = a(0) To a(2)
                For c = a(1) To a(3)
                    arr(r - a(0) + 1, c - a(1) + 1) = f(r, c)
                Next
            Next
            Return arr
        End Function

        ''' <summary>Sets each cell (a range given stands for its value); in a merged area only its top left cell holds one, as in Excel.</summary>
        Private Sub SetValues(value As Object, formula As Boolean)
            If TypeOf value Is Range Then value = CType(value, Range).Value
            Dim arr = TryCast(value, Array)
            For Each area In Areas
                For r = area(0) To area(2)
                    For c = area(1) To area(3)
                        Dim v = value
                        If arr IsNot Nothing AndAlso arr.Rank = 2 Then
                            Dim i = r - area(0) + arr.GetLowerBound(0), j = c - area(1) + arr.GetLowerBound(1)
                            ' A cell beyond the array's bounds is emptied here, with a
                            ' one-dimensional array as well, while Excel writes #N/A into such
                            ' cells.
                            v = If(i <= arr.GetUpperBound(0) AndAlso j <= arr.GetUpperBound(1), arr.GetValue(i, j), Nothing)
                        ElseIf arr IsNot Nothing AndAlso arr.Rank = 1 Then
                            Dim j = c - area(1) + arr.GetLowerBound(0)
                            v = If(j <= arr.GetUpperBound(0), arr.GetValue(j), Nothing)
                        End If
                        If Not Ws.InsideMerge(r, c) Then Ws.SetCell(r, c, v)
                    Next
                Next
            Next
            Ws.Changed(Me)
        End Sub

        ' ---- formats ----

        Friend Function FirstCell() As ICell
            Return Ws.GetCell(Ar(0), Ar(1), False)
        End Function

        Friend Function FirstStyle() As ICellStyle
            ' Every format getter reads this first cell only, so a range whose cells differ
            ' reports the first cell's format, where Excel gives Null.
            Dim c = FirstCell()
            Return If(c Is Nothing, Book.Wb.GetCellStyleAt(0), c.CellStyle)
        End Function

        Friend Sub SetStyle(name As String, v As Object)
            For Each c In CellsOf(True)
                CellUtil.SetCellStyleProperty(c, name, v)
            Next
        End Sub

        Public Property NumberFormat As Object
            Get
                Return FirstStyle().GetDataFormatString()
            End Get
            Set(value As Object)
                SetStyle(CellUtil.DATA_FORMAT, Book.Wb.CreateDataFormat().GetFormat(CStr(value)))
            End Set
        End Property

        Public Property Locked As Object
            Get
                Return FirstStyle().IsLocked
            End Get
            Set(value As Object)
                SetStyle(CellUtil.LOCKED, CBool(value))
            End Set
        End Property

        Public Property WrapText As Object
            Get
                Return FirstStyle().WrapText
            End Get
            Set(value As Object)
                SetStyle(CellUtil.WRAP_TEXT, CBool(value))
            End Set
        End Property

        Public Property HorizontalAlignment As Object
            Get
                Select Case FirstStyle().Alignment
                    Case NPOI.SS.UserModel.HorizontalAlignment.Left : Return Constants.xlLeft
                    Case NPOI.SS.UserModel.HorizontalAlignment.Right : Return Constants.xlRight
                    Case NPOI.SS.UserModel.HorizontalAlignment.Center : Return Constants.xlCenter
                End Select
                ' Justify, fill, distributed and centre-across-selection alignments read as 1
                ' (xlGeneral), and any value but left, right or centre is set as general, while
                ' Excel keeps each of those alignments.
                Return 1
            End Get
            Set(value As Object)
                Dim v = NPOI.SS.UserModel.HorizontalAlignment.General
                Select Case CInt(value)
                    Case Constants.xlLeft : v = NPOI.SS.UserModel.HorizontalAlignment.Left
                    Case Constants.xlRight : v = NPOI.SS.UserModel.HorizontalAlignment.Right
                    Case Constants.xlCenter : v = NPOI.SS.UserModel.HorizontalAlignment.Center
                End Select
                SetStyle(CellUtil.ALIGNMENT, v)
            End Set
        End Property

        Public Property VerticalAlignment As Object
            Get
                Select Case FirstStyle().VerticalAlignment
                    Case NPOI.SS.UserModel.VerticalAlignment.Top : Return XlVAlign.xlVAlignTop
                    Case NPOI.SS.UserModel.VerticalAlignment.Center : Return XlVAlign.xlVAlignCenter
                End Select
                ' Justify and distributed vertical alignments read and are set as bottom, while
                ' Excel keeps them.
                Return XlVAlign.xlVAlignBottom
            End Get
            Set(value As Object)
                Dim v = NPOI.SS.UserModel.VerticalAlignment.Bottom
                If CInt(value) = XlVAlign.xlVAlignTop Then v = NPOI.SS.UserModel.VerticalAlignment.Top
                If CInt(value) = XlVAlign.xlVAlignCenter Then v = NPOI.SS.UserModel.VerticalAlignment.Center
                SetStyle(CellUtil.VERTICAL_ALIGNMENT, v)
            End Set
        End Property

        Public ReadOnly Property Font As Font
            Get
                Return New Font(Me, 0, 0)
            End Get
        End Property

        Public ReadOnly Property Characters(Optional Start As Object = Nothing, Optional Length As Object = Nothing) As Characters
            Get
                Return New Characters(Me, If(Start Is Nothing, 1, CInt(Start)), If(Length Is Nothing, -1, CInt(Length)))
            End Get
        End Property

        Public ReadOnly Property Interior As Interior
            Get
                Return New Interior(Me)
            End Get
        End Property

        Public ReadOnly Property Borders As Borders
            Get
                Return New Borders(Me, 0)
            End Get
        End Property

        ' ---- sizes and positions (points) ----

        Public Property Hidden As Object
            Get
                If Kind = 2 Then Return Sh.IsColumnHidden(Ar(1) - 1)
                Dim r = Sh.GetRow(Ar(0) - 1)
                Return r IsNot Nothing AndAlso r.ZeroHeight
            End Get
            Set(value As Object)
                ' Any range but a Columns view hides or shows its rows here, while Excel raises an
                ' error when the range is not made of whole rows or whole columns.
                For Each a In Areas
                    If Kind = 2 Then
                        For c = a(1) To a(3)
                            Sh.SetColumnHidden(c - 1, CBool(value))
                        Next
                    Else
                        For r = a(0) To a(2)
                            Dim row = If(Sh.GetRow(r - 1), Sh.CreateRow(r - 1))
                            row.ZeroHeight = CBool(value)
                        Next
                    End If
                Next
            End Set
        End Property

        Public Property ColumnWidth As Object
            Get
                Return Sh.GetColumnWidth(Ar(1) - 1) / 256.0
            End Get
            Set(value As Object)
                For Each a In Areas
                    For c = a(1) To a(3)
                        Sh.SetColumnWidth(c - 1, CInt(CDbl(value) * 256))
                    Next
                Next
            End Set
        End Property

        Public Property RowHeight As Object
            Get
                Return Ws.RowPoints(Ar(0))
            End Get
            Set(value As Object)
                For Each a In Areas
                    For r = a(0) To a(2)
                        Dim row = If(Sh.GetRow(r - 1), Sh.CreateRow(r - 1))
                        row.HeightInPoints = CSng(value)
                    Next
                Next
            End Set
        End Property

        Public ReadOnly Property Left As Object
            Get
                Return Enumerable.Range(1, Ar(1) - 1).Sum(Function(c) Ws.ColPoints(c))
            End Get
        End Property

        Public ReadOnly Property Top As Object
            Get
                Return Enumerable.Range(1, Ar(0) - 1).Sum(Function(r) Ws.RowPoints(r))
            End Get
        End Property

        Public ReadOnly Property Width As Object
            Get
                Return Enumerable.Range(Ar(1), Ar(3) - Ar(1) + 1).Sum(Function(c) Ws.ColPoints(c))
            End Get
        End Property

        Public ReadOnly Property Height As Object
            Get
                Return Enumerable.Range(Ar(0), Ar(2) - Ar(0) + 1).Sum(Function(r) Ws.RowPoints(r))
            End Get
        End Property

        ' ---- merging ----

        Public Sub Merge(Optional Across As Object = Nothing)
            ' Across is ignored, so each area becomes one merged cell; with Across True, Excel
            ' merges each row of the area on its own.
            UnMerge()
            For Each a In Areas
                Sh.AddMergedRegion(New CellRangeAddress(a(0) - 1, a(2) - 1, a(1) - 1, a(3) - 1))
            Next
        End Sub

        Public Sub UnMerge()
            For i = Sh.NumMergedRegions - 1 To 0 Step -1
                Dim m = Sh.GetMergedRegion(i)
                For Each a In Areas
                    If m.FirstRow <= a(2) - 1 AndAlso m.LastRow >= a(0) - 1 AndAlso m.FirstColumn <= a(3) - 1 AndAlso m.LastColumn >= a(1) - 1 Then
                        Sh.RemoveMergedRegion(i)
                        Exit For
                    End If
                Next
            Next
        End Sub

        Public Property MergeCells As Object
            Get
                For i = 0 To Sh.NumMergedRegions - 1
                    If Sh.GetMergedRegion(i).IsInRange(Ar(0) - 1, Ar(1) - 1) Then Return True
                Next
                Return False
            End Get
            Set(value As Object)
                If CBool(value) Then Merge() Else UnMerge()
            End Set
        End Property

        ' ---- comments ----

        Public ReadOnly Property Comment As Comment
            Get
                Dim c = FirstCell()
                If c Is Nothing OrElse c.CellComment Is Nothing Then Return Nothing
                Return New Comment(Me)
            End Get
        End Property

        Public Function AddComment(Optional Text As Object = Nothing) As Comment
            Dim c = Ws.GetCell(Ar(0), Ar(1), True)
            If c.CellComment IsNot Nothing Then Throw ComError()
            Dim dr = Ws.Drawing()
            Dim anchor = Book.Wb.GetCreationHelper().CreateClientAnchor()
            anchor.Col1 = Ar(1) : anchor.Col2 = Ar(1) + 2 : anchor.Row1 = Ar(0) - 1 : anchor.Row2 = Ar(0) + 3
            Dim cm = dr.CreateCellComment(anchor)
            cm.String = Book.Wb.GetCreationHelper().CreateRichTextString(If(Text Is Nothing, "", CStr(Text)))
            c.CellComment = cm
            Return New Comment(Me)
        End Function

        Public Sub ClearComments()
            For Each c In CellsOf(False).ToList()
                If c.CellComment IsNot Nothing Then c.RemoveCellComment()
            Next
        End Sub

        ' ---- selection ----

        Public Function [Select](Optional Replace As Object = Nothing) As Object
            ' Excel raises an error when the range's sheet is not the active one; no such check is
            ' made here.
            Ws.SetSelection(Me)
            Return True
        End Function

        Public Function Activate() As Object
            ' Excel keeps the current selection and only moves the active cell when the range lies
            ' inside that selection; here the range is handed to SetSelection exactly as Select
            ' does.
            Ws.SetSelection(Me)
            Return True
        End Function

        ' ---- clearing, copying, inserting, deleting ----

        Public Function ClearContents() As Object
            ' Excel never leaves the header row of a mapped list empty: its cells keep their names.
            For Each c In CellsOf(False).ToList()
                If Not Ws.Bindings.Any(Function(b) b.Area(2) > b.Area(0) AndAlso b.Area(0) = c.RowIndex + 1 AndAlso b.Area(1) <= c.ColumnIndex + 1 AndAlso b.Area(3) >= c.ColumnIndex + 1) Then c.SetBlank()
            Next
            Ws.Changed(Me)
            Return True
        End Function

        Public Function ClearFormats() As Object
            For Each c In CellsOf(False).ToList()
                c.CellStyle = Book.Wb.GetCellStyleAt(0)
            Next
            Return True
        End Function

        Public Function Clear() As Object
            ClearComments()
            For Each c In CellsOf(False).ToList()
                c.Row.RemoveCell(c)
            Next
            Ws.Changed(Me)
            Return True
        End Function

        ''' <summary>Copies to Destination, or to the application's clipboard for PasteSpecial.</summary>
        Public Function Copy(Optional Destination As Object = Nothing) As Object
            If Destination Is Nothing Then
                Book.Application.Clipboard = Me
                Book.Application.CutCopyMode = XlCutCopyMode.xlCopy
            Else
                CType(Destination, Range).PasteFrom(Me, XlPasteType.xlPasteAll)
            End If
            Return True
        End Function

        Public Function PasteSpecial(Optional Paste As XlPasteType = XlPasteType.xlPasteAll, Optional Operation As XlPasteSpecialOperation = XlPasteSpecialOperation.xlPasteSpecialOperationNone, Optional SkipBlanks As Object = Nothing, Optional Transpose As Object = Nothing) As Object
            Dim src = Book.Application.Clipboard
            If src Is Nothing Then Throw ComError("PasteSpecial method of Range class failed")
            ' Operation, SkipBlanks and Transpose are ignored, while Excel combines values by the
            ' operation, skips blank source cells and transposes rows into columns when asked.
            PasteFrom(src, Paste)
            Return True
        End Function

        ''' <summary>Pastes src over this range, repeating it to fill the range when the range is a multiple of it.</summary>
        Friend Sub PasteFrom(src As Range, what As XlPasteType)
            Dim s = src.Ar, h = s(2) - s(0) + 1, w = s(3) - s(1) + 1
            Dim d = Ar
            Dim nh = Math.Max(1, (d(2) - d(0) + 1) \ h), nw = Math.Max(1, (d(3) - d(1) + 1) \ w)
            If src.Kind = 1 OrElse Kind = 1 Then nw = 1 : w = Math.Min(w, Math.Max(CInt(If(src.Sh.GetRow(s(0) - 1)?.LastCellNum, 0)), 1))
            Dim copies As New List(Of Object())
            For r = 0 To h - 1
                For c = 0 To w - 1
                    copies.Add(New Object() {r, c, src.Ws.GetCell(s(0) + r, s(1) + c, False)})
                Next
            Next
            For i = 0 To nh - 1
                For j = 0 To nw - 1
                    For Each cp In copies
                        Dim r = d(0) + i * h + CInt(cp(0)), c = d(1) + j * w + CInt(cp(1))
                        Ws.CopyCellFrom(CType(cp(2), ICell), r, c, r - (s(0) + CInt(cp(0))), c - (s(1) + CInt(cp(1))), what)
                    Next
                Next
            Next
            Ws.Changed(Me)
        End Sub

        Public Function Insert(Optional Shift As Object = Nothing, Optional CopyOrigin As Object = Nothing) As Object
            ' Shift and CopyOrigin are ignored and whole rows are always inserted, while Excel
            ' shifts only the range's cells, down or right, when the range is not whole rows.
            Ws.InsertRows(Ar(0), Ar(2) - Ar(0) + 1)
            Return True
        End Function

        Public Function Delete(Optional Shift As Object = Nothing) As Object
            ' A Columns view, or a Shift of xlShiftToLeft, still takes the branch that moves cells
            ' up, while Excel deletes the columns or shifts the cells left.
            If Kind = 1 OrElse (Shift IsNot Nothing AndAlso CInt(Shift) = XlDeleteShiftDirection.xlShiftUp AndAlso Ar(1) = 1 AndAlso Ar(3) = Ws.MaxCol) Then
                Ws.DeleteRows(Ar(0), Ar(2) - Ar(0) + 1)
            Else
                ' Cells below move up, within the columns of the range.
                Dim n = Ar(2) - Ar(0) + 1
                For c = Ar(1) To Ar(3)
                    For r = Ar(0) To Math.Max(Ar(0), Sh.LastRowNum + 1)
                        Ws.CopyCellFrom(Ws.GetCell(r + n, c, False), r, c, 0, 0, XlPasteType.xlPasteAll)
                    Next
                Next
                Ws.Changed(Me)
            End If
            Return True
        End Function

        ''' <summary>The block of non-empty cells around the first cell, bounded by empty rows and columns.</summary>
        Public ReadOnly Property CurrentRegion As Range
            Get
                Dim r1 = Ar(0), c1 = Ar(1), r2 = Ar(0), c2 = Ar(1)
                Dim grown = True
                While grown
                    grown = False
                    If r1 > 1 AndAlso AnyValue(r1 - 1, Math.Max(1, c1 - 1), r1 - 1, c2 + 1) Then r1 -= 1 : grown = True
                    If AnyValue(r2 + 1, Math.Max(1, c1 - 1), r2 + 1, c2 + 1) Then r2 += 1 : grown = True
                    If c1 > 1 AndAlso AnyValue(Math.Max(1, r1 - 1), c1 - 1, r2 + 1, c1 - 1) Then c1 -= 1 : grown = True
                    If AnyValue(Math.Max(1, r1 - 1), c2 + 1, r2 + 1, c2 + 1) Then c2 += 1 : grown = True
                End While
                Return New Range(Ws, r1, c1, r2, c2)
            End Get
        End Property

        Private Function AnyValue(r1 As Integer, c1 As Integer, r2 As Integer, c2 As Integer) As Boolean
            For r = r1 To r2
                For c = c1 To c2
                    Dim cell = Ws.GetCell(r, c, False)
                    If cell IsNot Nothing AndAlso cell.CellType <> CellType.Blank Then Return True
                Next
            Next
            Return False
        End Function

        Public Function PrintOut(Optional From As Object = Nothing, Optional [To] As Object = Nothing, Optional Copies As Object = Nothing, Optional Preview As Object = Nothing) As Object
            ' From, To, Copies and Preview are ignored, while Excel uses them for the page span,
            ' the number of copies and a preview.
            Ws.Print(Address(False, False))
            Return True
        End Function

        ''' <summary>The XPath this range is bound to in an XML map.</summary>
        Public ReadOnly Property XPath As XPath
            Get
                Return New XPath(Me)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            ' Items come from ItemRange, which indexes into the first area only, so for a range of
            ' several areas the later items run on below the first area instead of visiting the
            ' other areas as Excel's For Each does.
            Dim items As New List(Of Range)
            For i = 1 To Count
                items.Add(ItemRange(i, Nothing))
            Next
            Return items.GetEnumerator()
        End Function
    End Class

    ''' <summary>Font of a range, or of some characters of its first cell.</summary>
    Public Class Font
        Private ReadOnly m_Range As Range
        Private ReadOnly m_Start As Integer, m_Length As Integer

        Friend Sub New(r As Range, start As Integer, length As Integer)
            m_Range = r : m_Start = start : m_Length = length
        End Sub

        Private Function Current() As IFont
            Dim wb = m_Range.Book.Wb
            If m_Start > 0 Then
                Dim c = m_Range.FirstCell()
                If c IsNot Nothing AndAlso c.CellType = CellType.String Then
                    Dim rs = c.RichStringCellValue
                    If TypeOf rs Is NPOI.XSSF.UserModel.XSSFRichTextString Then
                        Dim f = CType(rs, NPOI.XSSF.UserModel.XSSFRichTextString).GetFontAtIndex(m_Start - 1)
                        If f IsNot Nothing Then Return f
                    ElseIf rs.Length > 0 Then
                        Dim i = CType(rs, NPOI.HSSF.UserModel.HSSFRichTextString).GetFontAtIndex(m_Start - 1)
                        If i > 0 Then Return wb.GetFontAt(i)
                    End If
                End If
            End If
            Return wb.GetFontAt(m_Range.FirstStyle().FontIndex)
        End Function

        Private Sub Change(f As Action(Of IFont))
            Dim wb = m_Range.Book.Wb
            Dim c0 = m_Range.FirstCell()
            If m_Start > 0 AndAlso c0 IsNot Nothing AndAlso c0.CellType = CellType.String Then
                Dim c = c0
                Dim nf = Derived(Current(), f)
                Dim rs = c.RichStringCellValue
                Dim e = If(m_Length < 0, rs.Length, Math.Min(rs.Length, m_Start - 1 + m_Length))
                If m_Start - 1 < e Then rs.ApplyFont(m_Start - 1, e, nf)
                c.SetCellValue(rs)
                Return
            End If
            For Each c In m_Range.CellsOf(True)
                CellUtil.SetFont(c, Derived(wb.GetFontAt(c.CellStyle.FontIndex), f))
            Next
        End Sub

        ''' <summary>A font like src with f applied, reusing an equal font of the workbook.</summary>
        Private Function Derived(src As IFont, f As Action(Of IFont)) As IFont
            Dim wb = m_Range.Book.Wb
            Dim t = wb.CreateFont()
            t.IsBold = src.IsBold : t.Color = src.Color : t.FontHeight = src.FontHeight : t.FontName = src.FontName
            t.IsItalic = src.IsItalic : t.IsStrikeout = src.IsStrikeout : t.TypeOffset = src.TypeOffset : t.Underline = src.Underline
            f(t)
            Return t
        End Function

        Public Property Bold As Object
            Get
                Return Current().IsBold
            End Get
            Set(value As Object)
                Change(Sub(f) f.IsBold = CBool(value))
            End Set
        End Property

        Public Property Italic As Object
            Get
                Return Current().IsItalic
            End Get
            Set(value As Object)
                Change(Sub(f) f.IsItalic = CBool(value))
            End Set
        End Property

        Public Property Size As Object
            Get
                Return Current().FontHeightInPoints
            End Get
            Set(value As Object)
                Change(Sub(f) f.FontHeightInPoints = CDbl(value))
            End Set
        End Property

        Public Property Name As Object
            Get
                Return Current().FontName
            End Get
            Set(value As Object)
                Change(Sub(f) f.FontName = CStr(value))
            End Set
        End Property

        ''' <summary>"Regular", "Bold", "Italic" or "Bold Italic".</summary>
        Public Property FontStyle As Object
            Get
                Dim f = Current()
                Return If(f.IsBold, If(f.IsItalic, "Bold Italic", "Bold"), If(f.IsItalic, "Italic", "Regular"))
            End Get
            Set(value As Object)
                Dim v = CStr(value).ToLowerInvariant()
                Change(Sub(f)
                           f.IsBold = v.Contains("bold")
                           f.IsItalic = v.Contains("italic")
                       End Sub)
            End Set
        End Property

        Public Property Underline As Object
            Get
                ' Any underline reads as 2 (xlUnderlineStyleSingle), and any value but -4142 or 0
                ' sets a single underline, so double and accounting underlines, which Excel keeps,
                ' become single here.
                Return If(Current().Underline = FontUnderlineType.None, -4142, 2)
            End Get
            Set(value As Object)
                Change(Sub(f) f.Underline = If(CInt(value) = -4142 OrElse CInt(value) = 0, FontUnderlineType.None, FontUnderlineType.Single))
            End Set
        End Property

        Public Property ColorIndex As Object
            Get
                Return Palette.ToColorIndex(Current().Color)
            End Get
            Set(value As Object)
                Change(Sub(f) f.Color = Palette.FromColorIndex(CInt(value)))
            End Set
        End Property

        Public Property Color As Object
            Get
                Return Palette.ToRgb(Current().Color)
            End Get
            Set(value As Object)
                ' The RGB value is snapped to the nearest of the 56 palette colours, so reading
                ' Color back may give another value, while Excel keeps the exact colour.
                Change(Sub(f) f.Color = Palette.Nearest(CInt(value)))
            End Set
        End Property
    End Class

    Public Class Characters
        Private ReadOnly m_Range As Range
        Private ReadOnly m_Start As Integer, m_Length As Integer

        Friend Sub New(r As Range, start As Integer, length As Integer)
            m_Range = r : m_Start = start : m_Length = length
        End Sub

        Public ReadOnly Property Font As Font
            Get
                Return New Font(m_Range, m_Start, m_Length)
            End Get
        End Property
    End Class

    Public Class Interior
        Private ReadOnly m_Range As Range

        Friend Sub New(r As Range)
            m_Range = r
        End Sub

        Public Property ColorIndex As Object
            Get
                Dim s = m_Range.FirstStyle()
                If s.FillPattern = FillPattern.NoFill Then Return XlColorIndex.xlColorIndexNone
                Return Palette.ToColorIndex(s.FillForegroundColor)
            End Get
            Set(value As Object)
                For Each c In m_Range.CellsOf(True)
                    If CInt(value) = XlColorIndex.xlColorIndexNone OrElse CInt(value) = XlColorIndex.xlColorIndexAutomatic Then
                        CellUtil.SetCellStyleProperty(c, CellUtil.FILL_PATTERN, FillPattern.NoFill)
                    Else
                        CellUtil.SetCellStyleProperty(c, CellUtil.FILL_FOREGROUND_COLOR, Palette.FromColorIndex(CInt(value)))
                        CellUtil.SetCellStyleProperty(c, CellUtil.FILL_PATTERN, FillPattern.SolidForeground)
                    End If
                Next
            End Set
        End Property

        Public Property Color As Object
            Get
                Dim s = m_Range.FirstStyle()
                If s.FillPattern = FillPattern.NoFill Then Return &HFFFFFF
                Return Palette.ToRgb(s.FillForegroundColor)
            End Get
            Set(value As Object)
                ' As with Font.Color, the colour is snapped to the nearest palette colour, while
                ' Excel keeps the exact RGB value.
                ColorIndex = Palette.ToColorIndex(Palette.Nearest(CInt(value)))
            End Set
        End Property
    End Class

    ''' <summary>Excel's 56 colour indexes are NPOI's palette indexes 8 to 63.</summary>
    Friend Module Palette
        Friend Function FromColorIndex(ci As Integer) As Short
            If ci < 1 OrElse ci > 56 Then Return IndexedColors.Automatic.Index
            Return CShort(ci + 7)
        End Function

        Friend Function ToColorIndex(idx As Short) As Integer
            If idx >= 8 AndAlso idx <= 63 Then Return idx - 7
            If idx < 8 Then Return idx + 1
            Return XlColorIndex.xlColorIndexAutomatic
        End Function

        Friend Function ToRgb(idx As Short) As Integer
            Dim col As NPOI.HSSF.Util.HSSFColor = Nothing
            If Not NPOI.HSSF.Util.HSSFColor.GetIndexHash().TryGetValue(idx, col) Then Return 0
            Dim t = col.GetTriplet()
            Return t(0) + t(1) * 256 + t(2) * 65536
        End Function

        Friend Function Nearest(rgb As Integer) As Short
            Dim best As Short = 8, bestD = Integer.MaxValue
            For i As Short = 8 To 63
                Dim c = ToRgb(i)
                Dim d = Sq((c And 255) - (rgb And 255)) + Sq(((c >> 8) And 255) - ((rgb >> 8) And 255)) + Sq(((c >> 16) And 255) - ((rgb >> 16) And 255))
                If d < bestD Then best = i : bestD = d
            Next
            Return best
        End Function

        Private Function Sq(x As Integer) As Integer
            Return x * x
        End Function
    End Module

    ''' <summary>One edge (or, with index 0, every edge) of the cells of a range.</summary>
    Public Class Borders
        Private ReadOnly m_Range As Range
        Private ReadOnly m_Index As Integer

        Friend Sub New(r As Range, index As Integer)
            m_Range = r : m_Index = index
        End Sub

        Default Public ReadOnly Property Item(Index As XlBordersIndex) As Border
            Get
                Return New Border(m_Range, Index)
            End Get
        End Property

        Private ReadOnly Property Edge As Border
            Get
                Return New Border(m_Range, m_Index)
            End Get
        End Property

        Public Property LineStyle As Object
            Get
                Return Edge.LineStyle
            End Get
            Set(value As Object)
                Edge.LineStyle = value
            End Set
        End Property

        Public Property Weight As Object
            Get
                Return Edge.Weight
            End Get
            Set(value As Object)
                Edge.Weight = value
            End Set
        End Property

        Public Property ColorIndex As Object
            Get
                Return Edge.ColorIndex
            End Get
            Set(value As Object)
                Edge.ColorIndex = value
            End Set
        End Property
    End Class

    Public Class Border
        Private ReadOnly m_Range As Range
        Private ReadOnly m_Index As Integer

        Friend Sub New(r As Range, index As Integer)
            m_Range = r : m_Index = index
        End Sub

        ''' <summary>The cells and the style properties (line, colour) of this edge.</summary>
        Private Iterator Function Targets() As IEnumerable(Of Object())
            ' Index 0 covers only the outer edges of each area, so Borders.LineStyle on a range
            ' draws a frame, while in Excel it sets the edges of every cell and draws the inside
            ' lines too.
            Dim sides = If(m_Index = 0, New Integer() {7, 8, 9, 10}, New Integer() {m_Index})
            For Each a In m_Range.Areas
                For Each side In sides
                    Dim r1 = a(0), r2 = a(2), c1 = a(1), c2 = a(3)
                    Dim prop = "", colr = ""
                    Select Case side
                        Case XlBordersIndex.xlEdgeLeft : c2 = c1 : prop = CellUtil.BORDER_LEFT : colr = CellUtil.LEFT_BORDER_COLOR
                        Case XlBordersIndex.xlEdgeRight : c1 = c2 : prop = CellUtil.BORDER_RIGHT : colr = CellUtil.RIGHT_BORDER_COLOR
                        Case XlBordersIndex.xlEdgeTop : r2 = r1 : prop = CellUtil.BORDER_TOP : colr = CellUtil.TOP_BORDER_COLOR
                        Case XlBordersIndex.xlEdgeBottom : r1 = r2 : prop = CellUtil.BORDER_BOTTOM : colr = CellUtil.BOTTOM_BORDER_COLOR
                        Case XlBordersIndex.xlInsideHorizontal : r2 -= 1 : prop = CellUtil.BORDER_BOTTOM : colr = CellUtil.BOTTOM_BORDER_COLOR
                        Case XlBordersIndex.xlInsideVertical : c2 -= 1 : prop = CellUtil.BORDER_RIGHT : colr = CellUtil.RIGHT_BORDER_COLOR
                        ' Diagonal borders are skipped here, so setting them changes nothing,
                        ' while Excel draws them.
                        Case Else : Continue For
                    End Select
                    For Each c In New Range(m_Range.Ws, New List(Of Integer()) From {New Integer() {r1, c1, r2, c2}}).CellsOf(True)
                        Yield New Object() {c, prop, colr}
                    Next
                Next
            Next
        End Function

        Private Function Current() As BorderStyle
            Dim s = m_Range.FirstStyle()
            Select Case If(m_Index = 0, XlBordersIndex.xlEdgeLeft, m_Index)
                Case XlBordersIndex.xlEdgeRight, XlBordersIndex.xlInsideVertical : Return s.BorderRight
                Case XlBordersIndex.xlEdgeTop : Return s.BorderTop
                Case XlBordersIndex.xlEdgeBottom, XlBordersIndex.xlInsideHorizontal : Return s.BorderBottom
                Case XlBordersIndex.xlEdgeLeft : Return s.BorderLeft
            End Select
            Return BorderStyle.None
        End Function

        Private Sub Apply(f As Func(Of BorderStyle, BorderStyle))
            For Each t In Targets().ToList()
                Dim c = CType(t(0), ICell), prop = CStr(t(1))
                Dim s = c.CellStyle
                Dim cur = If(prop = CellUtil.BORDER_LEFT, s.BorderLeft, If(prop = CellUtil.BORDER_RIGHT, s.BorderRight, If(prop = CellUtil.BORDER_TOP, s.BorderTop, s.BorderBottom)))
                CellUtil.SetCellStyleProperty(c, prop, f(cur))
            Next
        End Sub

        Private Shared Function Compose(line As Integer, weight As Integer) As BorderStyle
            Select Case line
                Case XlLineStyle.xlLineStyleNone : Return BorderStyle.None
                Case XlLineStyle.xlDouble : Return BorderStyle.Double
                Case XlLineStyle.xlDot : Return BorderStyle.Dotted
                Case XlLineStyle.xlDash : Return If(weight = XlBorderWeight.xlMedium, BorderStyle.MediumDashed, BorderStyle.Dashed)
            End Select
            Select Case weight
                Case XlBorderWeight.xlHairline : Return BorderStyle.Hair
                Case XlBorderWeight.xlMedium : Return BorderStyle.Medium
                Case XlBorderWeight.xlThick : Return BorderStyle.Thick
            End Select
            Return BorderStyle.Thin
        End Function

        Private Shared Function LineOf(b As BorderStyle) As Integer
            Select Case b
                Case BorderStyle.None : Return XlLineStyle.xlLineStyleNone
                Case BorderStyle.Double : Return XlLineStyle.xlDouble
                Case BorderStyle.Dotted : Return XlLineStyle.xlDot
                Case BorderStyle.Dashed, BorderStyle.MediumDashed : Return XlLineStyle.xlDash
            End Select
            Return XlLineStyle.xlContinuous
        End Function

        Private Shared Function WeightOf(b As BorderStyle) As Integer
            Select Case b
                Case BorderStyle.Hair : Return XlBorderWeight.xlHairline
                Case BorderStyle.Medium, BorderStyle.MediumDashed : Return XlBorderWeight.xlMedium
                Case BorderStyle.Thick : Return XlBorderWeight.xlThick
            End Select
            Return XlBorderWeight.xlThin
        End Function

        Public Property LineStyle As Object
            Get
                Return LineOf(Current())
            End Get
            Set(value As Object)
                Apply(Function(b) Compose(CInt(value), WeightOf(b)))
            End Set
        End Property

        Public Property Weight As Object
            Get
                Return WeightOf(Current())
            End Get
            Set(value As Object)
                Apply(Function(b) Compose(If(b = BorderStyle.None, XlLineStyle.xlContinuous, LineOf(b)), CInt(value)))
            End Set
        End Property

        Public Property ColorIndex As Object
            Get
                Dim s = m_Range.FirstStyle()
                ' The left edge's colour is read whatever edge this object stands for, while Excel
                ' gives the colour of the chosen edge.
                Return Palette.ToColorIndex(s.LeftBorderColor)
            End Get
            Set(value As Object)
                For Each t In Targets().ToList()
                    CellUtil.SetCellStyleProperty(CType(t(0), ICell), CStr(t(2)), Palette.FromColorIndex(CInt(value)))
                Next
            End Set
        End Property
    End Class

    Public Class Comment
        Private ReadOnly m_Range As Range

        Friend Sub New(r As Range)
            m_Range = r
        End Sub

        Public Function Text(Optional NewText As Object = Nothing, Optional Start As Object = Nothing, Optional Overwrite As Object = Nothing) As String
            Dim c = m_Range.FirstCell()
            ' Start and Overwrite are ignored and the whole text is always replaced, while Excel
            ' uses them to insert or overwrite text from a given character.
            If NewText IsNot Nothing Then c.CellComment.String = m_Range.Book.Wb.GetCreationHelper().CreateRichTextString(CStr(NewText))
            Return c.CellComment.String.String
        End Function

        Public Sub Delete()
            m_Range.FirstCell().RemoveCellComment()
        End Sub
    End Class

    ''' <summary>The binding of a range to an element of an XML map.</summary>
    Public Class XPath
        Private ReadOnly m_Range As Range

        Friend Sub New(r As Range)
            m_Range = r
        End Sub

        Public Sub SetValue(Map As XmlMap, XPath As String, Optional SelectionNamespace As Object = Nothing, Optional Repeating As Object = Nothing)
            ' Repeating and SelectionNamespace are ignored, while Excel uses Repeating to bind the
            ' range as a repeating list and SelectionNamespace to resolve prefixes in the XPath.
            If Map Is Nothing OrElse Not Map.HasElement(XPath) Then Throw ComError("The XPath is not valid for the XML map.")
            Clear()
            m_Range.Ws.Bindings.Add(New XmlBinding With {.Map = Map, .Path = XPath, .Area = CType(m_Range.Ar.Clone(), Integer())})
        End Sub

        Public Sub Clear()
            m_Range.Ws.Bindings.RemoveAll(Function(b) b.Area(0) <= m_Range.Ar(2) AndAlso b.Area(2) >= m_Range.Ar(0) AndAlso b.Area(1) <= m_Range.Ar(3) AndAlso b.Area(3) >= m_Range.Ar(1))
        End Sub

        Public ReadOnly Property Value As String
            Get
                Dim b = m_Range.Ws.Bindings.FirstOrDefault(Function(x) x.Area(0) <= m_Range.Ar(0) AndAlso x.Area(2) >= m_Range.Ar(0) AndAlso x.Area(1) <= m_Range.Ar(1) AndAlso x.Area(3) >= m_Range.Ar(1))
                Return If(b Is Nothing, "", b.Path)
            End Get
        End Property

        Public ReadOnly Property Map As XmlMap
            Get
                Dim b = m_Range.Ws.Bindings.FirstOrDefault(Function(x) x.Area(0) <= m_Range.Ar(0) AndAlso x.Area(2) >= m_Range.Ar(0) AndAlso x.Area(1) <= m_Range.Ar(1) AndAlso x.Area(3) >= m_Range.Ar(1))
                Return b?.Map
            End Get
        End Property
    End Class

    Friend Class XmlBinding
        Public Map As XmlMap
        Public Path As String
        Public Area As Integer()
    End Class
End Namespace
