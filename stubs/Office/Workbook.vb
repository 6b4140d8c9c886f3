' Stands in for Excel's Workbook (_Workbook), Sheets and XmlMaps/XmlMap: a workbook in memory over an NPOI workbook,
' read from and written to .xlsx/.xls files.
Imports System.IO
Imports NPOI.SS.Formula
Imports NPOI.SS.Formula.PTG
Imports NPOI.SS.UserModel
Imports NPOI.SS.Util
Imports NPOI.XSSF.UserModel
Imports NPOI.HSSF.UserModel

Namespace Microsoft.Office.Interop.Excel
    Public Interface _Workbook
        ReadOnly Property Name As String
    End Interface

    Public Class Workbook
        Implements _Workbook
        Private Const MapsProperty As String = "XmlMaps"
        Public ReadOnly Property Application As Application
        Friend Wb As IWorkbook
        Friend FilePath As String
        Friend ReadOnly SheetObjs As New List(Of WorksheetClass)
        Friend ReadOnly Maps As New List(Of XmlMap)
        Friend ActiveSheetObj As WorksheetClass
        Friend ReadOnly Window As Window
        Private m_Evaluator As IFormulaEvaluator
        Private ReadOnly m_Styles As New Dictionary(Of String, ICellStyle)
        Public Property Saved As Boolean = True
        Public ReadOnly Property [ReadOnly] As Boolean

        Friend Sub New(app As Application, wb As IWorkbook, path As String, isReadOnly As Boolean)
            Application = app
            Me.Wb = wb
            FilePath = path
            [ReadOnly] = isReadOnly
            Window = New Window(Me)
            For i = 0 To wb.NumberOfSheets - 1
                SheetObjs.Add(New WorksheetClass(Me, wb.GetSheetAt(i)))
            Next
            If SheetObjs.Count > 0 Then
                Dim a = Math.Min(Math.Max(wb.ActiveSheetIndex, 0), SheetObjs.Count - 1)
                ActiveSheetObj = SheetObjs(a)
                If ActiveSheetObj.Visible <> XlSheetVisibility.xlSheetVisible Then ActiveSheetObj = SheetObjs.FirstOrDefault(Function(s) s.Visible = XlSheetVisibility.xlSheetVisible)
            End If
            ReadMaps()
        End Sub

        Public ReadOnly Property Name As String Implements _Workbook.Name
            Get
                Return System.IO.Path.GetFileName(FilePath)
            End Get
        End Property

        Public ReadOnly Property FullName As String
            Get
                Return FilePath
            End Get
        End Property

        Public ReadOnly Property Path As String
            Get
                Return If(System.IO.Path.IsPathRooted(FilePath), System.IO.Path.GetDirectoryName(FilePath), "")
            End Get
        End Property

        Public ReadOnly Property Parent As Object
            Get
                Return Application
            End Get
        End Property

        Public ReadOnly Property Sheets As Sheets
            Get
                Return New Sheets(Me)
            End Get
        End Property

        Public ReadOnly Property Worksheets As Sheets
            Get
                Return New Sheets(Me)
            End Get
        End Property

        Public ReadOnly Property ActiveSheet As Worksheet
            Get
                Return ActiveSheetObj
            End Get
        End Property

        Public ReadOnly Property XmlMaps As XmlMaps
            Get
                Return New XmlMaps(Me)
            End Get
        End Property

        Public ReadOnly Property Charts As Charts
            Get
                ' Excel's Workbook.Charts lists the workbook's chart sheets, but here each call
                ' returns a new object that has only Add, so no chart is ever listed or counted.
                Return New Charts(Me)
            End Get
        End Property

        Public Sub Activate()
            Application.ActivateWorkbook(Me)
        End Sub

        ''' <summary>Opens the address with the desktop's program for it.</summary>
        Public Sub FollowHyperlink(Address As String, Optional SubAddress As Object = Nothing, Optional NewWindow As Object = Nothing, Optional AddHistory As Object = Nothing, Optional ExtraInfo As Object = Nothing, Optional Method As Object = Nothing, Optional HeaderInfo As Object = Nothing)
            ' SubAddress, NewWindow, AddHistory, ExtraInfo, Method and HeaderInfo are ignored
            ' here, while Excel uses them, for instance to go to SubAddress inside the opened
            ' document.
            OpenOnDesktop(Address)
        End Sub

        Public Sub Save()
            If Not System.IO.Path.IsPathRooted(FilePath) Then
                Dim f = Application.GetSaveAsFilename(Name)
                If TypeOf f Is String Then SaveAs(f)
                Return
            End If
            SaveAs(FilePath)
        End Sub

        ''' <summary>Writes the workbook; the extension (.xls or .xlsx) picks the format.</summary>
        Public Sub SaveAs(Optional Filename As Object = Nothing, Optional FileFormat As Object = Nothing, Optional Password As Object = Nothing, Optional WriteResPassword As Object = Nothing, Optional ReadOnlyRecommended As Object = Nothing, Optional CreateBackup As Object = Nothing, Optional AccessMode As Object = Nothing, Optional ConflictResolution As Object = Nothing, Optional AddToMru As Object = Nothing, Optional TextCodepage As Object = Nothing, Optional TextVisualLayout As Object = Nothing, Optional Local As Object = Nothing)
            ' FileFormat, Password, WriteResPassword, CreateBackup, AccessMode and the other
            ' arguments are ignored in this stub, unlike Excel, which uses FileFormat to pick the
            ' format and Password to protect the file; here only a .xls extension gives the binary
            ' format, and any other extension gets .xlsx content.
            Dim file = System.IO.Path.GetFullPath(CStr(If(Filename, FilePath)))
            If Not Application.BeforeSave(Me, False) Then Return
            Dim wantXls = file.EndsWith(".xls", StringComparison.OrdinalIgnoreCase)
            If wantXls <> TypeOf Wb Is HSSFWorkbook Then Convert(If(wantXls, CType(New HSSFWorkbook(), IWorkbook), New XSSFWorkbook()))
            For Each s In SheetObjs
                For Each row As IRow In s.Sh
                    For Each c In row.Cells
                        If c.CellType = CellType.Formula Then
                            Try
                                Evaluator.EvaluateFormulaCell(c)
                            Catch ex As Exception
                            End Try
                        End If
                    Next
                Next
            Next
            If ActiveSheetObj IsNot Nothing Then Wb.SetActiveSheet(ActiveSheetObj.Index - 1) : Wb.SetSelectedTab(ActiveSheetObj.Index - 1)
            WriteMaps()
            ' An existing file is replaced without asking, whereas Excel asks first when
            ' DisplayAlerts is True.
            Using fs As New FileStream(file, FileMode.Create, FileAccess.Write)
                Wb.Write(fs, True)
            End Using
            FilePath = file
            Saved = True
        End Sub

        ''' <summary>Moves every sheet into a workbook of the other format.</summary>
        Private Sub Convert(nwb As IWorkbook)
            Dim olds = SheetObjs.ToList()
            Dim vis = olds.Select(Function(s) s.Visible).ToList()
            Wb = nwb
            m_Evaluator = Nothing
            m_Styles.Clear()
            SheetObjs.Clear()
            For i = 0 To olds.Count - 1
                Dim s = olds(i)
                Dim ns = NewSheet(s.Name)
                SheetCopier.CopySheet(s, ns)
                SheetCopier.SetVisibility(ns, vis(i))
                ns.Sel = New Range(ns, s.Sel.Areas)
                If s Is ActiveSheetObj Then ActiveSheetObj = ns
            Next
        End Sub

        ''' <summary>Raises WorkbookBeforeClose; closes unless cancelled, saving first when SaveChanges is True.</summary>
        Public Sub Close(Optional SaveChanges As Object = Nothing, Optional Filename As Object = Nothing, Optional RouteWorkbook As Object = Nothing)
            If Not Application.BeforeClose(Me) Then Return
            ' With SaveChanges omitted, an unsaved workbook is closed here without saving and
            ' without asking, unlike Excel, which asks the user whether to save when DisplayAlerts
            ' is True.
            If SaveChanges IsNot Nothing AndAlso Not TypeOf SaveChanges Is System.Reflection.Missing AndAlso CBool(SaveChanges) Then
                If Filename IsNot Nothing Then SaveAs(Filename) Else Save()
            End If
            Application.RemoveWorkbook(Me)
        End Sub

        ' ---- sheets ----

        Friend Function NewSheet(name As String) As WorksheetClass
            Dim ws As New WorksheetClass(Me, Wb.CreateSheet(name))
            SheetObjs.Add(ws)
            If ActiveSheetObj Is Nothing Then ActiveSheetObj = ws
            Return ws
        End Function

        Friend Function UniqueName(name As String) As String
            If Wb.GetSheetIndex(name) < 0 Then Return name
            Dim n = 2
            While Wb.GetSheetIndex(name & " (" & n & ")") >= 0
                n += 1
            End While
            Return name & " (" & n & ")"
        End Function

        Friend Sub MoveSheet(ws As WorksheetClass, pos As Integer)
            Wb.SetSheetOrder(ws.Name, Math.Min(pos, Wb.NumberOfSheets - 1))
            SheetObjs.Sort(Function(a, b) a.Index.CompareTo(b.Index))
        End Sub

        Friend Sub RemoveSheet(ws As WorksheetClass)
            If ws.Visible = XlSheetVisibility.xlSheetVisible AndAlso SheetObjs.Where(Function(s) s.Visible = XlSheetVisibility.xlSheetVisible).Count() = 1 Then Throw ComError("A workbook must contain at least one visible worksheet.")
            Wb.RemoveSheetAt(ws.Index - 1)
            SheetObjs.Remove(ws)
            If ActiveSheetObj Is ws Then
                ActiveSheetObj = Nothing
                ActivateFirstVisible()
            End If
            Touch()
        End Sub

        Friend Sub ActivateFirstVisible()
            Dim s = SheetObjs.FirstOrDefault(Function(x) x IsNot ActiveSheetObj AndAlso x.Visible = XlSheetVisibility.xlSheetVisible)
            If s IsNot Nothing Then SetActiveSheet(s)
        End Sub

        Friend Sub SetActiveSheet(ws As WorksheetClass)
            If ActiveSheetObj Is ws Then Return
            Dim old = ActiveSheetObj
            ActiveSheetObj = ws
            If old IsNot Nothing AndAlso SheetObjs.Contains(old) Then old.RaiseActivation(False)
            ws.RaiseActivation(True)
        End Sub

        ''' <summary>A workbook-level defined name referring to cells.</summary>
        Friend Function NamedRange(name As String) As Range
            Dim n = Wb.GetName(name)
            If n Is Nothing OrElse n.IsFunctionName Then Return Nothing
            Try
                Dim ref As New AreaReference(n.RefersToFormula, Wb.SpreadsheetVersion)
                Dim ws = SheetObjs.FirstOrDefault(Function(s) s.Name = ref.FirstCell.SheetName)
                If ws Is Nothing Then Return Nothing
                Return New Range(ws, ref.FirstCell.Row + 1, ref.FirstCell.Col + 1, ref.LastCell.Row + 1, ref.LastCell.Col + 1)
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        ' ---- formulas and styles ----

        Friend ReadOnly Property Evaluator As IFormulaEvaluator
            Get
                If m_Evaluator Is Nothing Then m_Evaluator = Wb.GetCreationHelper().CreateFormulaEvaluator()
                Return m_Evaluator
            End Get
        End Property

        ''' <summary>After a change: formula results are computed afresh and the workbook is unsaved.</summary>
        Friend Sub Touch()
            Saved = False
            m_Evaluator?.ClearAllCachedResultValues()
        End Sub

        Friend Function Evaluate(cell As ICell) As CellValue
            Try
                Return Evaluator.Evaluate(cell)
            Catch ex As Exception
                Select Case cell.CachedFormulaResultType
                    Case CellType.Numeric : Return New CellValue(cell.NumericCellValue)
                    Case CellType.String : Return New CellValue(cell.StringCellValue)
                    Case CellType.Boolean : Return CellValue.ValueOf(cell.BooleanCellValue)
                    Case CellType.Error : Return CellValue.GetError(cell.ErrorCellValue)
                End Select
                Return Nothing
            End Try
        End Function

        ''' <summary>The formula with its relative references moved by (dr, dc) rows and columns.</summary>
        Friend Function ShiftFormula(f As String, dr As Integer, dc As Integer, ws As WorksheetClass) As String
            If dr = 0 AndAlso dc = 0 Then Return f
            Dim ewb As Object = If(TypeOf Wb Is XSSFWorkbook, CType(XSSFEvaluationWorkbook.Create(CType(Wb, XSSFWorkbook)), Object), HSSFEvaluationWorkbook.Create(CType(Wb, HSSFWorkbook)))
            Dim ptgs = FormulaParser.Parse(f, CType(ewb, IFormulaParsingWorkbook), FormulaType.Cell, ws.Index - 1, -1)
            For Each p In ptgs
                If TypeOf p Is RefPtgBase Then
                    Dim r = CType(p, RefPtgBase)
                    If r.IsRowRelative Then r.Row += dr
                    If r.IsColRelative Then r.Column += dc
                ElseIf TypeOf p Is AreaPtgBase Then
                    Dim a = CType(p, AreaPtgBase)
                    If a.IsFirstRowRelative Then a.FirstRow += dr
                    If a.IsLastRowRelative Then a.LastRow += dr
                    If a.IsFirstColRelative Then a.FirstColumn += dc
                    If a.IsLastColRelative Then a.LastColumn += dc
                End If
            Next
            Return FormulaRenderer.ToFormulaString(CType(ewb, IFormulaRenderingWorkbook), ptgs)
        End Function

        ''' <summary>A style of this workbook like src, a style of srcWb.</summary>
        Friend Function ImportStyle(src As ICellStyle, srcWb As IWorkbook) As ICellStyle
            If srcWb Is Wb Then Return src
            Dim key = srcWb.GetHashCode() & ":" & src.Index
            Dim ns As ICellStyle = Nothing
            If m_Styles.TryGetValue(key, ns) Then Return ns
            ns = Wb.CreateCellStyle()
            If srcWb.GetType() Is Wb.GetType() Then
                ns.CloneStyleFrom(src)
            Else
                ns.Alignment = src.Alignment : ns.VerticalAlignment = src.VerticalAlignment : ns.WrapText = src.WrapText
                ns.BorderLeft = src.BorderLeft : ns.BorderRight = src.BorderRight : ns.BorderTop = src.BorderTop : ns.BorderBottom = src.BorderBottom
                ns.LeftBorderColor = src.LeftBorderColor : ns.RightBorderColor = src.RightBorderColor : ns.TopBorderColor = src.TopBorderColor : ns.BottomBorderColor = src.BottomBorderColor
                ns.FillPattern = src.FillPattern : ns.FillForegroundColor = src.FillForegroundColor
                ns.DataFormat = Wb.CreateDataFormat().GetFormat(src.GetDataFormatString())
                ns.IsLocked = src.IsLocked : ns.IsHidden = src.IsHidden
                Dim sf = srcWb.GetFontAt(src.FontIndex)
                Dim f = Wb.FindFont(sf.IsBold, sf.Color, CShort(sf.FontHeight), sf.FontName, sf.IsItalic, sf.IsStrikeout, sf.TypeOffset, sf.Underline)
                If f Is Nothing Then
                    f = Wb.CreateFont()
                    f.IsBold = sf.IsBold : f.Color = sf.Color : f.FontHeight = sf.FontHeight : f.FontName = sf.FontName
                    f.IsItalic = sf.IsItalic : f.IsStrikeout = sf.IsStrikeout : f.TypeOffset = sf.TypeOffset : f.Underline = sf.Underline
                End If
                ns.SetFont(f)
            End If
            m_Styles(key) = ns
            Return ns
        End Function

        ' ---- XML maps, kept in an .xlsx file's custom properties ----

        Friend Function ImportMap(m As XmlMap) As XmlMap
            If m.Book Is Me Then Return m
            Dim own = Maps.FirstOrDefault(Function(x) x.Schema = m.Schema AndAlso x.RootElementName = m.RootElementName)
            If own Is Nothing Then own = New XmlMap(Me, m.Name, m.RootElementName, m.Schema) : Maps.Add(own)
            Return own
        End Function

        ''' <summary>
        ''' Maps and their bindings are written as one tab-separated custom document property named
        ''' XmlMaps, and only to .xlsx files. Excel keeps XML maps in the workbook's own map part,
        ''' so Excel does not see these maps, and saving as .xls drops them.
        ''' </summary>
        Private Sub WriteMaps()
            Dim x = TryCast(Wb, XSSFWorkbook)
            If x Is Nothing Then Return
            Dim sb As New Text.StringBuilder
            For Each m In Maps
                sb.Append("M" & vbTab & m.Name & vbTab & m.RootElementName & vbTab & System.Convert.ToBase64String(Text.Encoding.UTF8.GetBytes(m.Schema)) & vbLf)
            Next
            For Each s In SheetObjs
                For Each b In s.Bindings
                    sb.Append("B" & vbTab & (s.Index - 1) & vbTab & b.Map.Name & vbTab & b.Path & vbTab & String.Join(",", b.Area) & vbLf)
                Next
            Next
            Dim cp = x.GetProperties().CustomProperties
            If cp.Contains(MapsProperty) Then
                cp.GetProperty(MapsProperty).Item = sb.ToString()
            ElseIf sb.Length > 0 Then
                cp.AddProperty(MapsProperty, sb.ToString())
            End If
        End Sub

        Private Sub ReadMaps()
            Dim x = TryCast(Wb, XSSFWorkbook)
            If x Is Nothing OrElse Not x.GetProperties().CustomProperties.Contains(MapsProperty) Then Return
            For Each line In CStr(x.GetProperties().CustomProperties.GetProperty(MapsProperty).Item).Split(ChrW(10))
                Dim f = line.Split(ChrW(9))
                If f(0) = "M" Then
                    Maps.Add(New XmlMap(Me, f(1), f(2), Text.Encoding.UTF8.GetString(System.Convert.FromBase64String(f(3)))))
                ElseIf f(0) = "B" Then
                    SheetObjs(CInt(f(1))).Bindings.Add(New XmlBinding With {.Map = Maps.First(Function(m) m.Name = f(2)), .Path = f(3), .Area = f(4).Split(","c).Select(Function(v) CInt(v)).ToArray()})
                End If
            Next
        End Sub
    End Class

    ''' <summary>Sheets of a workbook, by name or 1-based index.</summary>
    Public Class Sheets
        Implements IEnumerable
        Private ReadOnly m_Book As Workbook

        Friend Sub New(book As Workbook)
            m_Book = book
        End Sub

        Default Public ReadOnly Property Item(Index As Object) As Worksheet
            Get
                If TypeOf Index Is String Then
                    Dim ws = m_Book.SheetObjs.FirstOrDefault(Function(s) String.Equals(s.Name, CStr(Index), StringComparison.OrdinalIgnoreCase))
                    If ws Is Nothing Then Throw ComError("Subscript out of range")
                    Return ws
                End If
                Dim i = CInt(Index)
                If i < 1 OrElse i > m_Book.SheetObjs.Count Then Throw ComError("Subscript out of range")
                Return m_Book.SheetObjs(i - 1)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return m_Book.SheetObjs.Count
            End Get
        End Property

        ''' <summary>A new empty sheet, before Before, after After, or before the active sheet; it becomes active.</summary>
        Public Function Add(Optional Before As Object = Nothing, Optional After As Object = Nothing, Optional Count As Object = Nothing, Optional Type As Object = Nothing) As Worksheet
            ' Count and Type are ignored, so exactly one worksheet is added each call, while Excel
            ' adds Count sheets and can add other sheet types.
            Dim n = m_Book.SheetObjs.Count + 1
            While m_Book.Wb.GetSheetIndex("Sheet" & n) >= 0
                n += 1
            End While
            Dim ws = m_Book.NewSheet("Sheet" & n)
            Dim pos As Integer
            If After IsNot Nothing Then
                pos = CType(After, WorksheetClass).Index
            ElseIf Before IsNot Nothing Then
                pos = CType(Before, WorksheetClass).Index - 1
            Else
                pos = If(m_Book.ActiveSheetObj Is Nothing OrElse m_Book.ActiveSheetObj Is ws, 0, m_Book.ActiveSheetObj.Index - 1)
            End If
            m_Book.MoveSheet(ws, pos)
            m_Book.Touch()
            m_Book.SetActiveSheet(ws)
            Return ws
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return m_Book.SheetObjs.ToArray().GetEnumerator()
        End Function
    End Class

    ''' <summary>The XML maps of a workbook, by name or 1-based index.</summary>
    Public Class XmlMaps
        Implements IEnumerable
        Private ReadOnly m_Book As Workbook

        Friend Sub New(book As Workbook)
            m_Book = book
        End Sub

        Default Public ReadOnly Property Item(Index As Object) As XmlMap
            Get
                If TypeOf Index Is String Then
                    Dim m = m_Book.Maps.FirstOrDefault(Function(x) x.Name = CStr(Index))
                    If m Is Nothing Then Throw ComError("Subscript out of range")
                    Return m
                End If
                ' A number out of range raises the list's ArgumentOutOfRangeException here, not
                ' the COM "Subscript out of range" error that the name lookup above and Excel
                ' give.
                Return m_Book.Maps(CInt(Index) - 1)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return m_Book.Maps.Count
            End Get
        End Property

        ''' <summary>Adds a map of the schema file's root element (or RootElementName), named root_Map, root_Map1, ...</summary>
        Public Function Add(Schema As String, Optional RootElementName As Object = Nothing) As XmlMap
            Dim text = File.ReadAllText(Schema)
            Dim root = If(TypeOf RootElementName Is String, CStr(RootElementName), Nothing)
            If root Is Nothing Then
                Dim doc = XDocument.Parse(text)
                Dim el = doc.Root.Elements().FirstOrDefault(Function(e) e.Name.LocalName = "element")
                If el Is Nothing Then Throw ComError("The XML schema has no root element.")
                root = el.Attribute("name").Value
            End If
            Dim name = root & "_Map", n = 1
            While m_Book.Maps.Any(Function(x) x.Name = name)
                name = root & "_Map" & n
                n += 1
            End While
            Dim m As New XmlMap(m_Book, name, root, text)
            m_Book.Maps.Add(m)
            Return m
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return m_Book.Maps.ToArray().GetEnumerator()
        End Function
    End Class

    Public Class XmlMap
        Friend ReadOnly Book As Workbook
        Public Property Name As String
        Public ReadOnly Property RootElementName As String
        Friend ReadOnly Schema As String
        Private ReadOnly m_Elements As HashSet(Of String)

        Friend Sub New(book As Workbook, name As String, root As String, schema As String)
            Me.Book = book
            Me.Name = name
            RootElementName = root
            Me.Schema = schema
            m_Elements = New HashSet(Of String)(XDocument.Parse(schema).Descendants().Where(Function(e) e.Name.LocalName = "element" AndAlso e.Attribute("name") IsNot Nothing).Select(Function(e) e.Attribute("name").Value))
        End Sub

        ''' <summary>Whether every step of the path names an element of the schema, the first one the root.</summary>
        Friend Function HasElement(path As String) As Boolean
            Dim steps = path.Trim("/"c).Split("/"c)
            Return steps(0) = RootElementName AndAlso steps.All(Function(s) m_Elements.Contains(s))
        End Function

        Public ReadOnly Property Parent As Object
            Get
                Return Book
            End Get
        End Property

        Public Sub Delete()
            Book.Maps.Remove(Me)
            For Each s In Book.SheetObjs
                s.Bindings.RemoveAll(Function(b) b.Map Is Me)
            Next
        End Sub
    End Class

    ''' <summary>Copies a sheet's cells, formats, sizes, merges, comments, protection and XML bindings to another sheet.</summary>
    Friend Module SheetCopier
        Friend Sub CopySheet(src As WorksheetClass, dst As WorksheetClass)
            Dim maxCol = 0
            For Each row As IRow In src.Sh
                Dim nr = If(dst.Sh.GetRow(row.RowNum), dst.Sh.CreateRow(row.RowNum))
                nr.Height = row.Height
                nr.ZeroHeight = row.ZeroHeight
                For Each c In row.Cells
                    dst.CopyCellFrom(c, row.RowNum + 1, c.ColumnIndex + 1, 0, 0, XlPasteType.xlPasteAll)
                    If c.CellType = CellType.Formula AndAlso dst.GetCell(row.RowNum + 1, c.ColumnIndex + 1, False).CellType <> CellType.Formula Then
                        dst.SetCell(row.RowNum + 1, c.ColumnIndex + 1, src.CellValue(row.RowNum + 1, c.ColumnIndex + 1, False))
                    End If
                    If c.CellComment IsNot Nothing Then
                        Dim r As New Range(dst, row.RowNum + 1, c.ColumnIndex + 1, row.RowNum + 1, c.ColumnIndex + 1)
                        r.AddComment(c.CellComment.String.String)
                    End If
                Next
                maxCol = Math.Max(maxCol, row.LastCellNum)
            Next
            dst.Sh.DefaultColumnWidth = src.Sh.DefaultColumnWidth
            dst.Sh.DefaultRowHeight = src.Sh.DefaultRowHeight
            For c = 0 To Math.Max(maxCol, 30)
                dst.Sh.SetColumnWidth(c, src.Sh.GetColumnWidth(c))
                If src.Sh.IsColumnHidden(c) Then dst.Sh.SetColumnHidden(c, True)
            Next
            For i = 0 To src.Sh.NumMergedRegions - 1
                dst.Sh.AddMergedRegion(src.Sh.GetMergedRegion(i))
            Next
            If src.Sh.Protect Then dst.Sh.ProtectSheet("")
            For Each b In src.Bindings
                dst.Bindings.Add(New XmlBinding With {.Map = dst.Book.ImportMap(b.Map), .Path = b.Path, .Area = CType(b.Area.Clone(), Integer())})
            Next
            dst.Book.Touch()
        End Sub

        Friend Sub SetVisibility(ws As WorksheetClass, v As XlSheetVisibility)
            If v <> XlSheetVisibility.xlSheetVisible Then ws.Book.Wb.SetSheetHidden(ws.Index - 1, If(v = XlSheetVisibility.xlSheetVeryHidden, SheetState.VeryHidden, SheetState.Hidden))
        End Sub
    End Module
End Namespace
