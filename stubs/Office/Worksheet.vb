' Stands in for Excel's Worksheet (Microsoft.Office.Interop.Excel.Worksheet, _Worksheet, DocEvents_Event) and what a
' sheet holds: OLEObjects (MSForms controls), ChartObjects/Chart/SeriesCollection/Series/Axis, PageSetup.
Imports System.Runtime.InteropServices
Imports NPOI.SS.UserModel
Imports NPOI.SS.Util
Imports MSForms = Microsoft.Vbe.Interop.Forms

Namespace Microsoft.Office.Interop.Excel
    Public Delegate Sub DocEvents_ActivateEventHandler()
    Public Delegate Sub DocEvents_DeactivateEventHandler()
    Public Delegate Sub DocEvents_ChangeEventHandler(Target As Range)
    Public Delegate Sub DocEvents_SelectionChangeEventHandler(Target As Range)
    Public Delegate Sub DocEvents_BeforeDoubleClickEventHandler(Target As Range, ByRef Cancel As Boolean)

    Public Interface DocEvents_Event
        Event Activate As DocEvents_ActivateEventHandler
        Event Deactivate As DocEvents_DeactivateEventHandler
        Event Change As DocEvents_ChangeEventHandler
        Event SelectionChange As DocEvents_SelectionChangeEventHandler
        Event BeforeDoubleClick As DocEvents_BeforeDoubleClickEventHandler
    End Interface

    Public Interface _Worksheet
        Property Name As String
        ReadOnly Property Index As Integer
        Property Visible As XlSheetVisibility
        ReadOnly Property Parent As Object
        ReadOnly Property Application As Application
        ReadOnly Property Range(Cell1 As Object, Optional Cell2 As Object = Nothing) As Range
        ReadOnly Property Cells As Range
        ReadOnly Property Rows As Range
        ReadOnly Property Columns As Range
        ReadOnly Property OLEObjects As OLEObjects
        ReadOnly Property ChartObjects As ChartObjects
        ReadOnly Property PageSetup As PageSetup
        ReadOnly Property ProtectContents As Boolean
        Sub Activate()
        Sub [Select](Optional Replace As Object = Nothing)
        Sub Protect(Optional Password As Object = Nothing, Optional DrawingObjects As Object = Nothing, Optional Contents As Object = Nothing, Optional Scenarios As Object = Nothing, Optional UserInterfaceOnly As Object = Nothing)
        Sub Unprotect(Optional Password As Object = Nothing)
        Sub Delete()
        Sub Copy(Optional Before As Object = Nothing, Optional After As Object = Nothing)
        Function XmlMapQuery(XPath As String, Optional SelectionNamespaces As Object = Nothing, Optional Map As Object = Nothing) As Range
        Function PrintOut(Optional From As Object = Nothing, Optional [To] As Object = Nothing, Optional Copies As Object = Nothing, Optional Preview As Object = Nothing) As Object
    End Interface

    ''' <summary>A worksheet: its members and its events, as Excel's interop type has them.</summary>
    <CoClass(GetType(WorksheetClass))>
    Public Interface Worksheet
        Inherits _Worksheet, DocEvents_Event
    End Interface

    Public Class WorksheetClass
        Implements Worksheet
        Friend ReadOnly Book As Workbook
        Friend Sh As ISheet
        Friend ReadOnly Bindings As New List(Of XmlBinding)
        Friend ReadOnly Controls As New List(Of OLEObject)
        Friend ReadOnly Charts As New List(Of ChartObject)
        Friend Sel As Range
        Friend UiOnly As Boolean

        Private Event OnActivate As DocEvents_ActivateEventHandler Implements DocEvents_Event.Activate
        Public Event Deactivate As DocEvents_DeactivateEventHandler Implements DocEvents_Event.Deactivate
        Public Event Change As DocEvents_ChangeEventHandler Implements DocEvents_Event.Change
        Public Event SelectionChange As DocEvents_SelectionChangeEventHandler Implements DocEvents_Event.SelectionChange
        Public Event BeforeDoubleClick As DocEvents_BeforeDoubleClickEventHandler Implements DocEvents_Event.BeforeDoubleClick

        Friend Sub New(book As Workbook, sh As ISheet)
            Me.Book = book
            Me.Sh = sh
            Sel = New Range(Me, 1, 1, 1, 1)
        End Sub

        Friend ReadOnly Property MaxRow As Integer
            Get
                Return Book.Wb.SpreadsheetVersion.MaxRows
            End Get
        End Property

        Friend ReadOnly Property MaxCol As Integer
            Get
                Return Book.Wb.SpreadsheetVersion.MaxColumns
            End Get
        End Property

        Private ReadOnly Property Events As Boolean
            Get
                Return Book.Application.EnableEvents
            End Get
        End Property

        ' ---- events a host raises (Activate and Select raise theirs themselves) ----

        ''' <summary>A double click on Target; returns whether the handler cancelled Excel's own action.</summary>
        Public Function RaiseBeforeDoubleClick(Target As Range) As Boolean
            Dim cancel = False
            If Events Then RaiseEvent BeforeDoubleClick(Target, cancel)
            Return cancel
        End Function

        ''' <summary>A user's entry into Target: Change is raised as Excel raises it after an edit.</summary>
        Public Sub RaiseChange(Target As Range)
            If Events Then RaiseEvent Change(Target)
        End Sub

        Friend Sub RaiseActivation(active As Boolean)
            If Not Events Then Return
            If active Then RaiseEvent OnActivate() Else RaiseEvent Deactivate()
        End Sub

        ' ---- members ----

        Public Property Name As String Implements _Worksheet.Name
            Get
                Return Sh.SheetName
            End Get
            Set(value As String)
                If value = Sh.SheetName Then Return
                If Book.Wb.GetSheetIndex(value) >= 0 Then Throw ComError("That name is already taken. Try a different one.")
                Book.Wb.SetSheetName(Index - 1, value)
            End Set
        End Property

        Public ReadOnly Property Index As Integer Implements _Worksheet.Index
            Get
                Return Book.Wb.GetSheetIndex(Sh) + 1
            End Get
        End Property

        Public Property Visible As XlSheetVisibility Implements _Worksheet.Visible
            Get
                If Book.Wb.IsSheetVeryHidden(Index - 1) Then Return XlSheetVisibility.xlSheetVeryHidden
                If Book.Wb.IsSheetHidden(Index - 1) Then Return XlSheetVisibility.xlSheetHidden
                Return XlSheetVisibility.xlSheetVisible
            End Get
            Set(value As XlSheetVisibility)
                If value <> XlSheetVisibility.xlSheetVisible AndAlso Visible = XlSheetVisibility.xlSheetVisible AndAlso
                   Book.Sheets.Cast(Of WorksheetClass).Count(Function(s) s.Visible = XlSheetVisibility.xlSheetVisible) <= 1 Then
                    Throw ComError("Unable to set the Visible property of the Worksheet class")
                End If
                Dim state = If(value = XlSheetVisibility.xlSheetVeryHidden, SheetState.VeryHidden, If(value = XlSheetVisibility.xlSheetHidden, SheetState.Hidden, SheetState.Visible))
                Book.Wb.SetSheetHidden(Index - 1, state)
                If state <> SheetState.Visible AndAlso Book.ActiveSheetObj Is Me Then Book.ActivateFirstVisible()
            End Set
        End Property

        Public ReadOnly Property Parent As Object Implements _Worksheet.Parent
            Get
                Return Book
            End Get
        End Property

        Public ReadOnly Property Application As Application Implements _Worksheet.Application
            Get
                Return Book.Application
            End Get
        End Property

        ''' <summary>Range("A1"), Range("A1:B2"), Range("A1", "C3"), Range(cell, cell) or a defined name.</summary>
        Public ReadOnly Property Range(Cell1 As Object, Optional Cell2 As Object = Nothing) As Range Implements _Worksheet.Range
            Get
                Dim r1 = ToRange(Cell1)
                If Cell2 Is Nothing OrElse TypeOf Cell2 Is System.Reflection.Missing Then Return r1
                Dim r2 = ToRange(Cell2)
                Return New Range(Me, Math.Min(r1.Ar(0), r2.Ar(0)), Math.Min(r1.Ar(1), r2.Ar(1)), Math.Max(r1.Ar(2), r2.Ar(2)), Math.Max(r1.Ar(3), r2.Ar(3)))
            End Get
        End Property

        Private Function ToRange(x As Object) As Range
            If TypeOf x Is Range Then Return CType(x, Range)
            Dim s = CStr(x)
            Dim areas = ParseAddress(s, MaxRow, MaxCol)
            If areas IsNot Nothing Then Return New Range(Me, areas)
            Dim r = Book.NamedRange(s)
            If r Is Nothing Then Throw ComError("Method 'Range' of object '_Worksheet' failed")
            Return r
        End Function

        Public ReadOnly Property Cells As Range Implements _Worksheet.Cells
            Get
                Return New Range(Me, 1, 1, MaxRow, MaxCol)
            End Get
        End Property

        Public ReadOnly Property Rows As Range Implements _Worksheet.Rows
            Get
                Return New Range(Me, 1, 1, MaxRow, MaxCol, 1)
            End Get
        End Property

        Public ReadOnly Property Columns As Range Implements _Worksheet.Columns
            Get
                Return New Range(Me, 1, 1, MaxRow, MaxCol, 2)
            End Get
        End Property

        Public ReadOnly Property OLEObjects As OLEObjects Implements _Worksheet.OLEObjects
            Get
                Return New OLEObjects(Me)
            End Get
        End Property

        Public ReadOnly Property ChartObjects As ChartObjects Implements _Worksheet.ChartObjects
            Get
                Return New ChartObjects(Me)
            End Get
        End Property

        Public ReadOnly Property PageSetup As PageSetup Implements _Worksheet.PageSetup
            Get
                Return New PageSetup(Me)
            End Get
        End Property

        Public ReadOnly Property ProtectContents As Boolean Implements _Worksheet.ProtectContents
            Get
                Return Sh.Protect
            End Get
        End Property

        ''' <summary>Makes this the active sheet of its workbook, raising Deactivate on the old one and Activate here.</summary>
        Public Sub Activate() Implements _Worksheet.Activate
            If Visible <> XlSheetVisibility.xlSheetVisible Then Throw ComError("Activate method of Worksheet class failed")
            Book.Activate()
            Book.SetActiveSheet(Me)
        End Sub

        Public Sub [Select](Optional Replace As Object = Nothing) Implements _Worksheet.Select
            ' Replace is ignored, so Select(False) only activates this sheet and does not add it
            ' to a group of selected sheets as Excel does.
            Activate()
        End Sub

        Public Sub Protect(Optional Password As Object = Nothing, Optional DrawingObjects As Object = Nothing, Optional Contents As Object = Nothing, Optional Scenarios As Object = Nothing, Optional UserInterfaceOnly As Object = Nothing) Implements _Worksheet.Protect
            If Contents Is Nothing OrElse TypeOf Contents Is System.Reflection.Missing OrElse CBool(Contents) Then
                Sh.ProtectSheet(If(TypeOf Password Is String, CStr(Password), ""))
            Else
                ' Contents False calls ProtectSheet(Nothing), which in NPOI removes protection, so
                ' the sheet ends up wholly unprotected, while Excel still protects drawing objects
                ' and scenarios; DrawingObjects and Scenarios are ignored in every case.
                Sh.ProtectSheet(Nothing)
            End If
            UiOnly = UserInterfaceOnly IsNot Nothing AndAlso Not TypeOf UserInterfaceOnly Is System.Reflection.Missing AndAlso CBool(UserInterfaceOnly)
        End Sub

        Public Sub Unprotect(Optional Password As Object = Nothing) Implements _Worksheet.Unprotect
            ' Password is not checked: the sheet is unprotected whatever is passed, whereas Excel
            ' raises an error for a wrong password.
            Sh.ProtectSheet(Nothing)
        End Sub

        Public Sub Delete() Implements _Worksheet.Delete
            ' No confirmation is shown, unlike Excel, which asks before deleting when
            ' DisplayAlerts is True.
            Book.RemoveSheet(Me)
        End Sub

        ''' <summary>Copies the sheet before or after a sheet of this or another workbook.</summary>
        Public Sub Copy(Optional Before As Object = Nothing, Optional After As Object = Nothing) Implements _Worksheet.Copy
            ' With neither Before nor After given, target is Nothing and reading its Book throws,
            ' unlike Excel, which copies the sheet into a new workbook.
            Dim target = CType(If(Before, After), WorksheetClass)
            Dim dest = target.Book
            Dim ws = dest.NewSheet(dest.UniqueName(Name))
            SheetCopier.CopySheet(Me, ws)
            SheetCopier.SetVisibility(ws, Visible)
            dest.MoveSheet(ws, target.Index - 1 + If(Before IsNot Nothing, 0, 1))
            If ws.Visible = XlSheetVisibility.xlSheetVisible Then ws.Activate()
        End Sub

        ''' <summary>The cells bound to XPath or to an element below it; Nothing when none is.</summary>
        Public Function XmlMapQuery(XPath As String, Optional SelectionNamespaces As Object = Nothing, Optional Map As Object = Nothing) As Range Implements _Worksheet.XmlMapQuery
            ' XPath is only compared as text with each binding's path, and SelectionNamespaces is
            ' ignored, whereas Excel evaluates the XPath against the mapped elements.
            Dim areas = Bindings.Where(Function(b) (Map Is Nothing OrElse b.Map Is Map) AndAlso (b.Path = XPath OrElse b.Path.StartsWith(XPath & "/"))).Select(Function(b) CType(b.Area.Clone(), Integer())).ToList()
            If areas.Count = 0 Then Return Nothing
            Return New Range(Me, areas)
        End Function

        Public Function PrintOut(Optional From As Object = Nothing, Optional [To] As Object = Nothing, Optional Copies As Object = Nothing, Optional Preview As Object = Nothing) As Object Implements _Worksheet.PrintOut
            ' From, To, Copies and Preview are ignored.
            Print(PageSetup.PrintArea)
            Return True
        End Function

        ''' <summary>Raises WorkbookBeforePrint; there is no printer behind the stand-in, so what is printed is said on standard output.</summary>
        Friend Sub Print(area As String)
            If Book.Application.BeforePrint(Book) Then Console.WriteLine("printed (no printer): " & Book.Name & " sheet " & Name & ", print area " & If(area = "", "(none: the whole sheet)", area))
        End Sub

        ' ---- cell access used by Range ----

        Friend Function GetCell(r As Integer, c As Integer, create As Boolean) As ICell
            If r < 1 OrElse c < 1 OrElse r > MaxRow OrElse c > MaxCol Then Throw ComError()
            Dim row = Sh.GetRow(r - 1)
            If row Is Nothing Then
                If Not create Then Return Nothing
                row = Sh.CreateRow(r - 1)
            End If
            Dim cell = row.GetCell(c - 1)
            If cell Is Nothing AndAlso create Then cell = row.CreateCell(c - 1)
            Return cell
        End Function

        Friend Sub SetCell(r As Integer, c As Integer, v As Object)
            Dim cell = GetCell(r, c, True)
            If Sh.Protect AndAlso Not UiOnly AndAlso cell.CellStyle.IsLocked Then Throw ComError("The cell or chart that you are trying to change is protected and therefore read-only.")
            If cell.CellType = CellType.Formula Then cell.SetCellFormula(Nothing)
            If TypeOf v Is String AndAlso CStr(v).Length > 1 AndAlso CStr(v).StartsWith("=") Then
                Try
                    cell.SetCellFormula(CStr(v).Substring(1))
                Catch ex As Exception
                    Throw ComError("The formula contains an error: " & CStr(v))
                End Try
            ElseIf v Is Nothing OrElse TypeOf v Is DBNull OrElse (TypeOf v Is String AndAlso CStr(v) = "") Then
                cell.SetBlank()
            ElseIf TypeOf v Is Boolean Then
                cell.SetCellValue(CBool(v))
            ElseIf TypeOf v Is Date Then
                cell.SetCellValue(CDate(v).ToOADate())
                If cell.CellStyle.DataFormat = 0 Then CellUtil.SetCellStyleProperty(cell, CellUtil.DATA_FORMAT, Book.Wb.CreateDataFormat().GetFormat(If(CDate(v).TimeOfDay.Ticks = 0, "m/d/yyyy", "m/d/yyyy h:mm")))
            ElseIf TypeOf v Is String Then
                Dim s = CStr(v), d As Double, fmt As String = Nothing
                If s.StartsWith("'") OrElse cell.CellStyle.GetDataFormatString() = "@" Then
                    cell.SetCellValue(If(s.StartsWith("'"), s.Substring(1), s))
                ElseIf Double.TryParse(s, Globalization.NumberStyles.Float, Globalization.CultureInfo.CurrentCulture, d) Then
                    cell.SetCellValue(d)
                ElseIf DateText(s, d, fmt) Then
                    cell.SetCellValue(d)
                    If cell.CellStyle.DataFormat = 0 Then CellUtil.SetCellStyleProperty(cell, CellUtil.DATA_FORMAT, Book.Wb.CreateDataFormat().GetFormat(fmt))
                Else
                    cell.SetCellValue(s)
                End If
            ElseIf TypeOf v Is IConvertible AndAlso Not TypeOf v Is Char Then
                cell.SetCellValue(Convert.ToDouble(v))
            Else
                cell.SetCellValue(CStr(v))
            End If
        End Sub

        ' A date (digits and the culture's separator, "/" or "-"), a time (h:mm, h:mm:ss, AM/PM), or both.
        Private Shared ReadOnly DatePattern As New Text.RegularExpressions.Regex("^\s*(?<d>\d{1,4}(?<s>[-/.])\d{1,2}(\k<s>\d{1,4})?)?\s*(?<t>\d{1,2}:\d{1,2}(?<sec>:\d{1,2}(\.\d+)?)?\s*(?<ap>[AaPp][Mm])?)?\s*$")

        ''' <summary>Whether Excel reads the text as a date or time, as in the culture's way of writing them; gives its serial number and the format Excel gives it.</summary>
        Private Shared Function DateText(s As String, ByRef serial As Double, ByRef fmt As String) As Boolean
            Dim ci = Globalization.CultureInfo.CurrentCulture, t As Date
            Dim m = DatePattern.Match(s)
            If Not m.Success OrElse (Not m.Groups("d").Success AndAlso Not m.Groups("t").Success) Then Return False
            If m.Groups("s").Value = "." AndAlso ci.DateTimeFormat.DateSeparator <> "." Then Return False
            If Not Date.TryParse(s, ci, Globalization.DateTimeStyles.NoCurrentDateDefault, t) Then Return False
            If m.Groups("d").Success Then
                serial = t.ToOADate()
                fmt = If(m.Groups("t").Success, "m/d/yyyy h:mm", "m/d/yyyy")
            Else
                serial = t.TimeOfDay.TotalDays
                fmt = If(m.Groups("sec").Success, "h:mm:ss", "h:mm") & If(m.Groups("ap").Success, " AM/PM", "")
            End If
            Return True
        End Function

        ''' <summary>Whether the cell lies in a merged area but not at its top left.</summary>
        Friend Function InsideMerge(r As Integer, c As Integer) As Boolean
            For i = 0 To Sh.NumMergedRegions - 1
                Dim m = Sh.GetMergedRegion(i)
                If m.IsInRange(r - 1, c - 1) AndAlso (m.FirstRow <> r - 1 OrElse m.FirstColumn <> c - 1) Then Return True
            Next
            Return False
        End Function

        ''' <summary>Called after cells changed: results are recomputed and Change is raised.</summary>
        Friend Sub Changed(target As Range)
            Book.Touch()
            If Events Then RaiseEvent Change(target)
        End Sub

        Friend Function CellValue(r As Integer, c As Integer, dates As Boolean) As Object
            Dim cell = GetCell(r, c, False)
            If cell Is Nothing Then Return Nothing
            Dim t = cell.CellType
            If t = CellType.Formula Then
                Dim cv = Book.Evaluate(cell)
                If cv Is Nothing Then Return Nothing
                Select Case cv.CellType
                    Case CellType.Numeric : Return NumberOf(cell, cv.NumberValue, dates)
                    Case CellType.String : Return cv.StringValue
                    Case CellType.Boolean : Return cv.BooleanValue
                    Case CellType.Error : Return ErrorOf(cv.ErrorValue)
                End Select
                Return Nothing
            End If
            Select Case t
                Case CellType.Numeric : Return NumberOf(cell, cell.NumericCellValue, dates)
                Case CellType.String : Return cell.StringCellValue
                Case CellType.Boolean : Return cell.BooleanCellValue
                Case CellType.Error : Return ErrorOf(cell.ErrorCellValue)
            End Select
            Return Nothing
        End Function

        Private Shared Function NumberOf(cell As ICell, d As Double, dates As Boolean) As Object
            If dates AndAlso DateUtil.IsADateFormat(cell.CellStyle.DataFormat, cell.CellStyle.GetDataFormatString()) AndAlso DateUtil.IsValidExcelDate(d) Then Return Date.FromOADate(d)
            Return d
        End Function

        ''' <summary>Excel hands out cell errors as CVErr codes (xlErrDiv0 = 2007 ...).</summary>
        Private Shared Function ErrorOf(code As Byte) As Object
            Return CInt(&H800A0000 Or (2000 + code))
        End Function

        Friend Function CellFormula(r As Integer, c As Integer) As Object
            Dim cell = GetCell(r, c, False)
            If cell Is Nothing Then Return ""
            Select Case cell.CellType
                Case CellType.Formula : Return "=" & cell.CellFormula
                Case CellType.Numeric : Return cell.NumericCellValue.ToString("R", Globalization.CultureInfo.InvariantCulture)
                Case CellType.String : Return cell.StringCellValue
                Case CellType.Boolean : Return If(cell.BooleanCellValue, "TRUE", "FALSE")
            End Select
            ' Error constants also end here and give an empty string, whereas Excel's Formula
            ' gives the error's text, such as #N/A.
            Return ""
        End Function

        Friend Function CellText(r As Integer, c As Integer) As String
            Dim cell = GetCell(r, c, False)
            If cell Is Nothing Then Return ""
            Try
                ' The column width is not taken into account, so a value too wide for its column
                ' keeps its full text here, while Excel's Text gives "####" for it.
                Return New DataFormatter(Globalization.CultureInfo.CurrentCulture).FormatCellValue(cell, Book.Evaluator)
            Catch ex As Exception
                Return CStr(CellValue(r, c, True))
            End Try
        End Function

        Friend Function RowPoints(r As Integer) As Double
            Dim row = Sh.GetRow(r - 1)
            If row Is Nothing Then Return Sh.DefaultRowHeightInPoints
            If row.ZeroHeight Then Return 0
            Return row.HeightInPoints
        End Function

        Friend Function ColPoints(c As Integer) As Double
            If Sh.IsColumnHidden(c - 1) Then Return 0
            Return Sh.GetColumnWidthInPixels(c - 1) * 0.75
        End Function

        Friend Function Drawing() As IDrawing
            Return If(Sh.DrawingPatriarch, Sh.CreateDrawingPatriarch())
        End Function

        Friend Sub SetSelection(r As Range)
            Sel = New Range(Me, r.Areas)
            If Events AndAlso Book.ActiveSheetObj Is Me Then RaiseEvent SelectionChange(Sel)
        End Sub

        ''' <summary>Copies a cell (Nothing: an empty one) to (r, c); relative references in formulas move by (dr, dc).</summary>
        Friend Sub CopyCellFrom(src As ICell, r As Integer, c As Integer, dr As Integer, dc As Integer, what As XlPasteType)
            If src Is Nothing Then
                Dim old = GetCell(r, c, False)
                If old IsNot Nothing Then old.Row.RemoveCell(old)
                Return
            End If
            Dim dest = GetCell(r, c, True)
            Dim srcBook = If(src.Sheet.Workbook Is Book.Wb, Book, Nothing)
            If what = XlPasteType.xlPasteAll OrElse what = XlPasteType.xlPasteFormats Then dest.CellStyle = Book.ImportStyle(src.CellStyle, src.Sheet.Workbook)
            If what = XlPasteType.xlPasteFormats Then Return
            Select Case src.CellType
                Case CellType.Formula
                    If what = XlPasteType.xlPasteValues Then
                        Dim srcWs = Book.Application.SheetOf(src.Sheet)
                        SetCell(r, c, If(srcWs Is Nothing, Nothing, srcWs.CellValue(src.RowIndex + 1, src.ColumnIndex + 1, False)))
                    Else
                        Try
                            dest.SetCellFormula(Book.ShiftFormula(src.CellFormula, dr, dc, Me))
                        Catch ex As Exception
                            dest.SetCellFormula(Nothing)
                        End Try
                    End If
                Case CellType.Numeric : dest.SetCellValue(src.NumericCellValue)
                Case CellType.String : dest.SetCellValue(src.StringCellValue)
                Case CellType.Boolean : dest.SetCellValue(src.BooleanCellValue)
                Case CellType.Error : dest.SetCellErrorValue(src.ErrorCellValue)
                Case Else : dest.SetBlank()
            End Select
        End Sub

        ''' <summary>Inserts n rows at row r; they take the format of the row above, as in Excel.</summary>
        Friend Sub InsertRows(r As Integer, n As Integer)
            If r - 1 <= Sh.LastRowNum Then Sh.ShiftRows(r - 1, Sh.LastRowNum, n, True, False)
            Dim above = If(r > 1, Sh.GetRow(r - 2), Nothing)
            If above IsNot Nothing Then
                For i = 0 To n - 1
                    Dim nr = Sh.CreateRow(r - 1 + i)
                    nr.Height = above.Height
                    For Each ac As ICell In above.Cells
                        nr.CreateCell(ac.ColumnIndex).CellStyle = ac.CellStyle
                    Next
                Next
            End If
            For Each b In Bindings
                If b.Area(0) >= r Then
                    b.Area(0) += n : b.Area(2) += n
                ElseIf b.Area(2) >= r Then
                    b.Area(2) += n
                End If
            Next
            Changed(New Range(Me, r, 1, r + n - 1, MaxCol, 1))
        End Sub

        Friend Sub DeleteRows(r As Integer, n As Integer)
            For i = Sh.NumMergedRegions - 1 To 0 Step -1
                Dim m = Sh.GetMergedRegion(i)
                If m.FirstRow >= r - 1 AndAlso m.LastRow <= r + n - 2 Then Sh.RemoveMergedRegion(i)
            Next
            For i = r To r + n - 1
                Dim row = Sh.GetRow(i - 1)
                If row IsNot Nothing Then Sh.RemoveRow(row)
            Next
            If r + n - 1 <= Sh.LastRowNum Then Sh.ShiftRows(r + n - 1, Sh.LastRowNum, -n, True, False)
            Bindings.RemoveAll(Function(b) b.Area(0) >= r AndAlso b.Area(2) <= r + n - 1)
            For Each b In Bindings
                If b.Area(0) >= r + n Then
                    b.Area(0) -= n : b.Area(2) -= n
                ElseIf b.Area(2) >= r Then
                    b.Area(2) = Math.Max(b.Area(0), b.Area(2) - Math.Min(n, b.Area(2) - r + 1))
                End If
            Next
            Changed(New Range(Me, r, 1, r, MaxCol, 1))
        End Sub
    End Class

    ''' <summary>The MSForms controls on a sheet, by 1-based index or name.</summary>
    Public Class OLEObjects
        Implements IEnumerable
        Private ReadOnly m_Ws As WorksheetClass

        Friend Sub New(ws As WorksheetClass)
            m_Ws = ws
        End Sub

        Default Public ReadOnly Property Item(Index As Object) As OLEObject
            Get
                If TypeOf Index Is String Then
                    Dim o = m_Ws.Controls.FirstOrDefault(Function(x) String.Equals(x.Name, CStr(Index), StringComparison.OrdinalIgnoreCase))
                    If o Is Nothing Then Throw ComError("Unable to get the OLEObjects property of the Worksheet class")
                    Return o
                End If
                Return m_Ws.Controls(CInt(Index) - 1)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return m_Ws.Controls.Count
            End Get
        End Property

        ''' <summary>Places a control ("Forms.CommandButton.1", ...) on the sheet.</summary>
        Public Function Add(Optional ClassType As Object = Nothing, Optional Filename As Object = Nothing, Optional Link As Object = Nothing, Optional DisplayAsIcon As Object = Nothing, Optional IconFileName As Object = Nothing, Optional IconIndex As Object = Nothing, Optional IconLabel As Object = Nothing, Optional Left As Object = Nothing, Optional Top As Object = Nothing, Optional Width As Object = Nothing, Optional Height As Object = Nothing) As OLEObject
            ' Only these six ProgIDs are accepted, and Filename, Link and the icon arguments are
            ' ignored; Excel accepts other registered classes and other MSForms controls, such as
            ' option buttons and list boxes.
            Dim kind = CStr(ClassType).ToLowerInvariant()
            Dim ctl As MSForms.Control, baseName As String
            Select Case kind
                Case "forms.commandbutton.1" : ctl = New MSForms.CommandButton() : baseName = "CommandButton"
                Case "forms.checkbox.1" : ctl = New MSForms.CheckBox() : baseName = "CheckBox"
                Case "forms.combobox.1" : ctl = New MSForms.ComboBox() : baseName = "ComboBox"
                Case "forms.spinbutton.1" : ctl = New MSForms.SpinButton() : baseName = "SpinButton"
                Case "forms.textbox.1" : ctl = New MSForms.TextBox() : baseName = "TextBox"
                Case "forms.label.1" : ctl = New MSForms.Label() : baseName = "Label"
                Case Else : Throw ComError("Cannot insert object.")
            End Select
            Dim n = 1
            While m_Ws.Controls.Any(Function(x) x.Name = baseName & n)
                n += 1
            End While
            Dim o As New OLEObject(m_Ws, ctl) With {.Name = baseName & n, .Left = ToD(Left), .Top = ToD(Top), .Width = ToD(Width, 72), .Height = ToD(Height, 24)}
            If TypeOf ctl Is MSForms.CommandButton OrElse TypeOf ctl Is MSForms.CheckBox Then ctl.Caption = o.Name
            ' Controls are kept only in memory and are not written to the file, unlike Excel,
            ' which saves them with the sheet.
            m_Ws.Controls.Add(o)
            Return o
        End Function

        Private Shared Function ToD(v As Object, Optional dflt As Double = 0) As Double
            Return If(v Is Nothing OrElse TypeOf v Is System.Reflection.Missing, dflt, CDbl(v))
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return m_Ws.Controls.ToArray().GetEnumerator()
        End Function
    End Class

    Public Class OLEObject
        Private ReadOnly m_Ws As WorksheetClass
        Public Property Name As String
        Public Property Visible As Boolean = True
        Public Property Enabled As Boolean = True
        Public Property Left As Double
        Public Property Top As Double
        Public Property Width As Double
        Public Property Height As Double
        ''' <summary>The MSForms control.</summary>
        Public ReadOnly Property [Object] As Object

        Friend Sub New(ws As WorksheetClass, ctl As MSForms.Control)
            m_Ws = ws
            [Object] = ctl
            ctl.Holder = Me
        End Sub

        Public ReadOnly Property Parent As Object
            Get
                Return m_Ws
            End Get
        End Property

        Public Sub Delete()
            m_Ws.Controls.Remove(Me)
        End Sub
    End Class

    ''' <summary>The charts on a sheet, by 1-based index or name; kept in memory, not written to the file.</summary>
    Public Class ChartObjects
        Implements IEnumerable
        Private ReadOnly m_Ws As WorksheetClass

        Friend Sub New(ws As WorksheetClass)
            m_Ws = ws
        End Sub

        Default Public ReadOnly Property Item(Index As Object) As ChartObject
            Get
                If TypeOf Index Is String Then
                    Dim o = m_Ws.Charts.FirstOrDefault(Function(x) x.Name = CStr(Index))
                    If o Is Nothing Then Throw ComError("Unable to get the ChartObjects property of the Worksheet class")
                    Return o
                End If
                Return m_Ws.Charts(CInt(Index) - 1)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return m_Ws.Charts.Count
            End Get
        End Property

        Public Function Add(Left As Double, Top As Double, Width As Double, Height As Double) As ChartObject
            Dim o As New ChartObject(m_Ws, New Chart(m_Ws.Book)) With {.Left = Left, .Top = Top, .Width = Width, .Height = Height}
            m_Ws.Charts.Add(o)
            Return o
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return m_Ws.Charts.ToArray().GetEnumerator()
        End Function
    End Class

    Public Class ChartObject
        Private ReadOnly m_Ws As WorksheetClass
        Public Property Name As String
        Public Property Visible As Boolean = True
        Public Property Left As Double
        Public Property Top As Double
        Public Property Width As Double = 360
        Public Property Height As Double = 216
        Public ReadOnly Property Chart As Chart

        Friend Sub New(ws As WorksheetClass, ch As Chart)
            m_Ws = ws
            Chart = ch
            Name = "Chart " & (ws.Charts.Count + 1)
        End Sub

        Public Sub Delete()
            m_Ws.Charts.Remove(Me)
        End Sub
    End Class

    ''' <summary>A chart's data and axes: series of values and category values taken from ranges.</summary>
    Public Class Chart
        Private ReadOnly m_Book As Workbook
        Friend ReadOnly SeriesList As New List(Of Series)
        Private ReadOnly m_Axes As New Dictionary(Of Integer, Axis)
        Public Property Visible As XlSheetVisibility = XlSheetVisibility.xlSheetVisible
        ''' <summary>
        ''' A new chart here starts as a line chart, while Excel's default chart type is a clustered
        ''' column.
        ''' </summary>
        Public Property ChartType As XlChartType = XlChartType.xlLine
        Public Property HasLegend As Boolean
        Public ReadOnly Property PlotArea As New PlotArea

        Friend Sub New(book As Workbook)
            m_Book = book
        End Sub

        ''' <summary>Makes one series per column (or row) of Source.</summary>
        Public Sub ChartWizard(Optional Source As Object = Nothing, Optional Gallery As Object = Nothing, Optional Format As Object = Nothing, Optional PlotBy As Object = Nothing, Optional CategoryLabels As Object = Nothing, Optional SeriesLabels As Object = Nothing, Optional HasLegend As Object = Nothing, Optional Title As Object = Nothing, Optional CategoryTitle As Object = Nothing, Optional ValueTitle As Object = Nothing, Optional ExtraTitle As Object = Nothing)
            If Gallery IsNot Nothing Then ChartType = CType(Gallery, XlChartType)
            If HasLegend IsNot Nothing Then Me.HasLegend = CBool(HasLegend)
            If Source Is Nothing Then Return
            ' Format, CategoryLabels, SeriesLabels and the titles are ignored, so each row or
            ' column of Source becomes a series of values with no name and no category values,
            ' unlike Excel, which can take labels from the first row or column.
            Dim src = CType(Source, Range)
            SeriesList.Clear()
            Dim byRows = PlotBy IsNot Nothing AndAlso CInt(PlotBy) = XlRowCol.xlRows
            Dim n = If(byRows, src.Rows.Count, src.Columns.Count)
            For i = 1 To n
                SeriesList.Add(New Series With {.Values = If(byRows, src.Rows(i), src.Columns(i))})
            Next
        End Sub

        ''' <summary>Moves the chart onto a sheet as a ChartObject (the only location used).</summary>
        Public Function Location(Where As XlChartLocation, Optional Name As Object = Nothing) As Chart
            ' Where is ignored: the chart always goes onto the sheet named Name as a chart object,
            ' while Excel's xlLocationAsNewSheet makes a chart sheet. The chart also stays on any
            ' sheet it was already placed on, whereas Excel moves it.
            Dim ws = CType(m_Book.Worksheets(Name), WorksheetClass)
            Visible = XlSheetVisibility.xlSheetVisible
            ws.Charts.Add(New ChartObject(ws, Me))
            Return Me
        End Function

        Public Function SeriesCollection(Optional Index As Object = Nothing) As Object
            If Index Is Nothing Then Return New SeriesCollection(Me)
            Return SeriesList(CInt(Index) - 1)
        End Function

        Public Function Axes(Optional Type As Object = Nothing, Optional AxisGroup As XlAxisGroup = XlAxisGroup.xlPrimary) As Object
            ' With Type omitted, CInt(Nothing) is 0 and a single Axis is returned, unlike Excel,
            ' which returns the chart's Axes collection.
            Dim k = CInt(Type) * 10 + AxisGroup
            If Not m_Axes.ContainsKey(k) Then m_Axes(k) = New Axis()
            Return m_Axes(k)
        End Function
    End Class

    ''' <summary>Charts of a workbook; Add makes a chart to be placed on a sheet by Location.</summary>
    Public Class Charts
        Private ReadOnly m_Book As Workbook

        Friend Sub New(book As Workbook)
            m_Book = book
        End Sub

        Public Function Add(Optional Before As Object = Nothing, Optional After As Object = Nothing, Optional Count As Object = Nothing) As Chart
            ' Before, After and Count are ignored; Excel's Charts.Add inserts a new chart sheet at
            ' that position instead.
            Return New Chart(m_Book)
        End Function
    End Class

    Public Class SeriesCollection
        Implements IEnumerable
        Private ReadOnly m_Chart As Chart

        Friend Sub New(ch As Chart)
            m_Chart = ch
        End Sub

        Default Public ReadOnly Property Item(Index As Object) As Series
            Get
                Return m_Chart.SeriesList(CInt(Index) - 1)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return m_Chart.SeriesList.Count
            End Get
        End Property

        Public Function NewSeries() As Series
            Dim s As New Series
            m_Chart.SeriesList.Add(s)
            Return s
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return m_Chart.SeriesList.ToArray().GetEnumerator()
        End Function
    End Class

    Public Class Series
        Public Property Name As String = ""
        Public Property Values As Object
        Public Property XValues As Object
    End Class

    Public Class Axis
        Public Property MinorUnit As Double
        Public Property MajorUnit As Double
        Public Property TickLabelPosition As XlTickLabelPosition = XlTickLabelPosition.xlTickLabelPositionNextToAxis
        Public Property TickLabelSpacing As Integer = 1
        Public ReadOnly Property TickLabels As New TickLabels
    End Class

    Public Class TickLabels
        Public ReadOnly Property Font As New MSForms.ControlFont
    End Class

    Public Class PlotArea
        Public Property Top As Double
        Public Property Left As Double
        Public Property Width As Double
        Public Property Height As Double
    End Class

    ''' <summary>Print settings of a sheet: print area and margins (points).</summary>
    Public Class PageSetup
        Private ReadOnly m_Ws As WorksheetClass

        Friend Sub New(ws As WorksheetClass)
            m_Ws = ws
        End Sub

        Public Property PrintArea As String
            Get
                Dim s = m_Ws.Book.Wb.GetPrintArea(m_Ws.Index - 1)
                If s Is Nothing Then Return ""
                Return s.Substring(s.IndexOf("!"c) + 1)
            End Get
            Set(value As String)
                If value Is Nothing OrElse value = "" Then
                    m_Ws.Book.Wb.RemovePrintArea(m_Ws.Index - 1)
                Else
                    ' Only the first area of the address is used, so a print area such as
                    ' A1:B2,D1:E2 keeps only A1:B2, while Excel accepts several areas.
                    Dim a = ParseAddress(value, m_Ws.MaxRow, m_Ws.MaxCol)(0)
                    m_Ws.Book.Wb.SetPrintArea(m_Ws.Index - 1, a(1) - 1, a(3) - 1, a(0) - 1, a(2) - 1)
                End If
            End Set
        End Property

        Private Property Margin(t As MarginType) As Double
            Get
                Return m_Ws.Sh.GetMargin(t) * 72
            End Get
            Set(value As Double)
                m_Ws.Sh.SetMargin(t, value / 72)
            End Set
        End Property

        Public Property TopMargin As Double
            Get
                Return Margin(MarginType.TopMargin)
            End Get
            Set(value As Double)
                Margin(MarginType.TopMargin) = value
            End Set
        End Property

        Public Property BottomMargin As Double
            Get
                Return Margin(MarginType.BottomMargin)
            End Get
            Set(value As Double)
                Margin(MarginType.BottomMargin) = value
            End Set
        End Property

        Public Property LeftMargin As Double
            Get
                Return Margin(MarginType.LeftMargin)
            End Get
            Set(value As Double)
                Margin(MarginType.LeftMargin) = value
            End Set
        End Property

        Public Property RightMargin As Double
            Get
                Return Margin(MarginType.RightMargin)
            End Get
            Set(value As Double)
                Margin(MarginType.RightMargin) = value
            End Set
        End Property
    End Class
End Namespace
