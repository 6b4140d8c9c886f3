' Stands in for Excel's Application, Workbooks and Window (Microsoft.Office.Interop.Excel), with the application
' events the add-in handles.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports NPOI.SS.UserModel
Imports NPOI.XSSF.UserModel
Imports NPOI.HSSF.UserModel
Imports Microsoft.Office.Core

Namespace Microsoft.Office.Interop.Excel
    Public Delegate Sub AppEvents_WorkbookOpenEventHandler(Wb As Workbook)
    Public Delegate Sub AppEvents_WorkbookActivateEventHandler(Wb As Workbook)
    Public Delegate Sub AppEvents_WorkbookDeactivateEventHandler(Wb As Workbook)
    Public Delegate Sub AppEvents_WindowActivateEventHandler(Wb As Workbook, Wn As Window)
    Public Delegate Sub AppEvents_WindowDeactivateEventHandler(Wb As Workbook, Wn As Window)
    Public Delegate Sub AppEvents_WorkbookBeforeSaveEventHandler(Wb As Workbook, SaveAsUI As Boolean, ByRef Cancel As Boolean)
    Public Delegate Sub AppEvents_WorkbookBeforeCloseEventHandler(Wb As Workbook, ByRef Cancel As Boolean)
    Public Delegate Sub AppEvents_WorkbookBeforePrintEventHandler(Wb As Workbook, ByRef Cancel As Boolean)

    ''' <summary>The Excel application: its workbooks, command bars, settings and events.</summary>
    Public Class Application
        Private ReadOnly m_Books As New List(Of Workbook)
        Private m_Active As Workbook
        Private m_NewCount As Integer
        Friend Clipboard As Range

        Public Event WorkbookOpen As AppEvents_WorkbookOpenEventHandler
        Public Event WorkbookActivate As AppEvents_WorkbookActivateEventHandler
        Public Event WorkbookDeactivate As AppEvents_WorkbookDeactivateEventHandler
        Public Event WindowActivate As AppEvents_WindowActivateEventHandler
        Public Event WindowDeactivate As AppEvents_WindowDeactivateEventHandler
        Public Event WorkbookBeforeSave As AppEvents_WorkbookBeforeSaveEventHandler
        Public Event WorkbookBeforeClose As AppEvents_WorkbookBeforeCloseEventHandler
        Public Event WorkbookBeforePrint As AppEvents_WorkbookBeforePrintEventHandler

        Public ReadOnly Property CommandBars As New CommandBars
        Public Property ScreenUpdating As Boolean = True
        Public Property DisplayAlerts As Boolean = True
        Public Property EnableEvents As Boolean = True
        Public Property DisplayFormulaBar As Boolean = True
        Public Property Visible As Boolean = True
        Public Property StatusBar As Object = False
        Public Property SheetsInNewWorkbook As Integer = 1
        Public Property CutCopyMode As Object = False
        ''' <summary>
        ''' Always "16.0" in this stub, whereas Excel reports the version of the copy that is
        ''' actually running.
        ''' </summary>
        Public ReadOnly Property Version As String = "16.0"
        Public ReadOnly Property Name As String = "Microsoft Excel"
        Public ReadOnly Property ArbitraryXMLSupportAvailable As Boolean = True

        ''' <summary>Excel's menu bar holds its File menu, whose Print... prints the active sheet.</summary>
        Public Sub New()
            Dim file = CType(CommandBars("Worksheet Menu Bar").Controls.Add(MsoControlType.msoControlPopup), CommandBarPopup)
            file.Caption = "&File"
            Dim print = file.Controls.Add(MsoControlType.msoControlButton)
            print.Caption = "&Print..."
            print.BuiltIn = Sub() ActiveSheet?.PrintOut()
        End Sub

        Public ReadOnly Property Workbooks As Workbooks
            Get
                Return New Workbooks(Me)
            End Get
        End Property

        Public ReadOnly Property ActiveWorkbook As Workbook
            Get
                Return m_Active
            End Get
        End Property

        Public ReadOnly Property ActiveSheet As Worksheet
            Get
                Return m_Active?.ActiveSheetObj
            End Get
        End Property

        Public ReadOnly Property ActiveWindow As Window
            Get
                Return m_Active?.Window
            End Get
        End Property

        Public ReadOnly Property Selection As Object
            Get
                Return m_Active?.ActiveSheetObj?.Sel
            End Get
        End Property

        Public ReadOnly Property ActiveCell As Range
            Get
                Dim s = m_Active?.ActiveSheetObj?.Sel
                If s Is Nothing Then Return Nothing
                Return New Range(s.Ws, s.Ar(0), s.Ar(1), s.Ar(0), s.Ar(1))
            End Get
        End Property

        ''' <summary>Range of the active sheet, or spanning two ranges of a sheet.</summary>
        Public ReadOnly Property Range(Cell1 As Object, Optional Cell2 As Object = Nothing) As Range
            Get
                If TypeOf Cell1 Is Range Then Return CType(Cell1, Range).Ws.Range(Cell1, Cell2)
                If ActiveSheet Is Nothing Then Throw ComError()
                Return ActiveSheet.Range(Cell1, Cell2)
            End Get
        End Property

        ''' <summary>The cells common to all the ranges; Nothing when there are none.</summary>
        Public Function Intersect(Arg1 As Range, Arg2 As Range, ParamArray Args() As Object) As Range
            Dim result = Arg1
            For Each o In New Object() {Arg2}.Concat(Args)
                If o Is Nothing OrElse TypeOf o Is System.Reflection.Missing Then Continue For
                Dim r = CType(o, Range)
                If r.Ws IsNot result.Ws Then Throw ComError()
                Dim areas As New List(Of Integer())
                For Each a In result.Areas
                    For Each b In r.Areas
                        Dim x = New Integer() {Math.Max(a(0), b(0)), Math.Max(a(1), b(1)), Math.Min(a(2), b(2)), Math.Min(a(3), b(3))}
                        If x(0) <= x(2) AndAlso x(1) <= x(3) Then areas.Add(x)
                    Next
                Next
                If areas.Count = 0 Then Return Nothing
                result = New Range(r.Ws, areas)
            Next
            Return result
        End Function

        ''' <summary>All the areas of the ranges, which must be on one sheet.</summary>
        Public Function Union(Arg1 As Range, Arg2 As Range, ParamArray Args() As Object) As Range
            Dim areas As New List(Of Integer())(Arg1.Areas)
            For Each o In New Object() {Arg2}.Concat(Args)
                If o Is Nothing OrElse TypeOf o Is System.Reflection.Missing Then Continue For
                Dim r = CType(o, Range)
                If r.Ws IsNot Arg1.Ws Then Throw ComError()
                areas.AddRange(r.Areas)
            Next
            Return New Range(Arg1.Ws, areas)
        End Function

        ''' <summary>The settings of the machine's culture and region.</summary>
        Public ReadOnly Property International(Optional Index As Object = Nothing) As Object
            Get
                Dim ci = Globalization.CultureInfo.CurrentCulture
                ' Only these four indices are answered, and any other index, including a missing
                ' one, gives Nothing here; Excel returns a value for each of its
                ' XlApplicationInternational settings.
                Select Case CInt(Index)
                    Case XlApplicationInternational.xlDecimalSeparator : Return ci.NumberFormat.NumberDecimalSeparator
                    Case XlApplicationInternational.xlThousandsSeparator : Return ci.NumberFormat.NumberGroupSeparator
                    Case XlApplicationInternational.xlListSeparator : Return ci.TextInfo.ListSeparator
                    Case XlApplicationInternational.xlMetric : Return Globalization.RegionInfo.CurrentRegion.IsMetric
                End Select
                Return Nothing
            End Get
        End Property

        Public Sub Calculate()
            For Each b In m_Books
                b.Touch()
            Next
        End Sub

        ''' <summary>There are no macros: Run fails as Excel does for a macro it cannot find.</summary>
        Public Function Run(Macro As Object, ParamArray Args() As Object) As Object
            Throw New COMException("Cannot run the macro '" & CStr(Macro) & "'. The macro may not be available in this workbook.", &H800A03EC)
        End Function

        ''' <summary>Save dialog; returns the path chosen or False.</summary>
        Public Function GetSaveAsFilename(Optional InitialFilename As Object = Nothing, Optional FileFilter As Object = Nothing, Optional FilterIndex As Object = Nothing, Optional Title As Object = Nothing, Optional ButtonText As Object = Nothing) As Object
            Using d As New SaveFileDialog()
                d.FileName = If(TypeOf InitialFilename Is String, CStr(InitialFilename), "")
                Return ShowFileDialog(d, FileFilter, FilterIndex, Title)
            End Using
        End Function

        ''' <summary>Open dialog; returns the path chosen or False.</summary>
        Public Function GetOpenFilename(Optional FileFilter As Object = Nothing, Optional FilterIndex As Object = Nothing, Optional Title As Object = Nothing, Optional ButtonText As Object = Nothing, Optional MultiSelect As Object = Nothing) As Object
            Using d As New OpenFileDialog()
                Return ShowFileDialog(d, FileFilter, FilterIndex, Title)
            End Using
        End Function

        Private Shared Function ShowFileDialog(d As FileDialog, filter As Object, index As Object, title As Object) As Object
            If TypeOf filter Is String AndAlso CStr(filter) <> "" Then
                ' Excel's "Text (*.txt),*.txt" pairs become "Text (*.txt)|*.txt".
                Dim p = CStr(filter).Split(","c).Select(Function(s) s.Trim()).ToArray()
                d.Filter = String.Join("|", Enumerable.Range(0, p.Length \ 2).Select(Function(i) p(2 * i) & "|" & p(2 * i + 1)))
            End If
            If TypeOf index Is Integer AndAlso CInt(index) > 0 Then d.FilterIndex = CInt(index)
            If TypeOf title Is String Then d.Title = CStr(title)
            If d.ShowDialog() <> DialogResult.OK Then Return False
            Return d.FileName
        End Function

        ''' <summary>
        ''' Workbooks are dropped here without WorkbookBeforeClose or any save prompt; Excel raises
        ''' WorkbookBeforeClose for each open workbook as it quits.
        ''' </summary>
        Public Sub Quit()
            For Each b In m_Books.ToArray()
                RemoveWorkbook(b)
            Next
        End Sub

        ' ---- workbooks and the events they raise ----

        ''' <summary>A new workbook becomes the active one. An opened one is active already while WorkbookOpen runs, and
        ''' the switch is told after it, unless a handler moved to another workbook: WindowDeactivate for the old
        ''' window (even when a handler closed the opened workbook again), then WorkbookActivate and WindowActivate.</summary>
        Friend Function AddWorkbook(wb As Workbook, opened As Boolean) As Workbook
            m_Books.Add(wb)
            If Not opened Then ActivateWorkbook(wb) : Return wb
            Dim old = m_Active
            m_Active = wb
            If EnableEvents Then RaiseEvent WorkbookOpen(wb)
            If Not EnableEvents OrElse (m_Books.Contains(wb) AndAlso m_Active IsNot wb) Then Return wb
            Switched(old, If(m_Active Is wb, wb, Nothing))
            Return wb
        End Function

        Friend Function NewBookName() As String
            m_NewCount += 1
            Return "Book" & m_NewCount
        End Function

        Friend ReadOnly Property Books As List(Of Workbook)
            Get
                Return m_Books
            End Get
        End Property

        ''' <summary>Makes wb the active workbook: WindowDeactivate for the old one, then WorkbookActivate and WindowActivate.</summary>
        Friend Sub ActivateWorkbook(wb As Workbook)
            If m_Active Is wb Then Return
            Dim old = m_Active
            m_Active = wb
            If EnableEvents Then Switched(old, wb)
        End Sub

        ''' <summary>The events of a switch from the old workbook's window (if still open) to wb's (if any).</summary>
        Private Sub Switched(old As Workbook, wb As Workbook)
            If old IsNot Nothing AndAlso m_Books.Contains(old) Then
                RaiseEvent WindowDeactivate(old, old.Window)
                RaiseEvent WorkbookDeactivate(old)
            End If
            If wb IsNot Nothing Then
                RaiseEvent WorkbookActivate(wb)
                RaiseEvent WindowActivate(wb, wb.Window)
            End If
        End Sub

        Friend Sub RemoveWorkbook(wb As Workbook)
            If m_Active Is wb AndAlso EnableEvents Then RaiseEvent WindowDeactivate(wb, wb.Window)
            m_Books.Remove(wb)
            If Clipboard IsNot Nothing AndAlso Clipboard.Book Is wb Then Clipboard = Nothing
            If m_Active Is wb Then
                m_Active = Nothing
                If m_Books.Count > 0 Then ActivateWorkbook(m_Books(m_Books.Count - 1))
            End If
        End Sub

        ''' <summary>Raises WorkbookBeforeSave; False when a handler cancelled.</summary>
        Friend Function BeforeSave(wb As Workbook, saveAsUI As Boolean) As Boolean
            Dim cancel = False
            If EnableEvents Then Raise(Sub() RaiseEvent WorkbookBeforeSave(wb, saveAsUI, cancel))
            Return Not cancel
        End Function

        Friend Function BeforeClose(wb As Workbook) As Boolean
            Dim cancel = False
            If EnableEvents Then Raise(Sub() RaiseEvent WorkbookBeforeClose(wb, cancel))
            Return Not cancel
        End Function

        Friend Function BeforePrint(wb As Workbook) As Boolean
            Dim cancel = False
            If EnableEvents Then Raise(Sub() RaiseEvent WorkbookBeforePrint(wb, cancel))
            Return Not cancel
        End Function

        ''' <summary>Raises an event before Excel's own action: a handler's fault is shown, as the host shows errors, and the action goes on.</summary>
        Private Shared Sub Raise(handlers As Action)
            Try
                handlers()
            Catch ex As Exception
                Console.WriteLine("error: " & ex.GetType().Name & ": " & ex.Message)
            End Try
        End Sub

        Friend Function SheetOf(sh As ISheet) As WorksheetClass
            For Each b In m_Books
                For Each s In b.SheetObjs
                    If s.Sh Is sh Then Return s
                Next
            Next
            Return Nothing
        End Function
    End Class

    ''' <summary>The open workbooks, by name or 1-based index.</summary>
    Public Class Workbooks
        Implements IEnumerable
        Private ReadOnly m_App As Application

        Friend Sub New(app As Application)
            m_App = app
        End Sub

        Default Public ReadOnly Property Item(Index As Object) As Workbook
            Get
                If TypeOf Index Is String Then
                    Dim b = m_App.Books.FirstOrDefault(Function(x) String.Equals(x.Name, CStr(Index), StringComparison.OrdinalIgnoreCase))
                    If b Is Nothing Then Throw ComError("Subscript out of range")
                    Return b
                End If
                ' An index outside 1 to Count surfaces here as the list's
                ' ArgumentOutOfRangeException; Excel raises a COM "Subscript out of range" error.
                Return m_App.Books(CInt(Index) - 1)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return m_App.Books.Count
            End Get
        End Property

        ''' <summary>A new workbook of SheetsInNewWorkbook empty sheets, or a copy of the Template file.</summary>
        Public Function Add(Optional Template As Object = Nothing) As Workbook
            Dim wb As IWorkbook
            ' A number such as xlWBATWorksheet is ignored here and still gives SheetsInNewWorkbook
            ' empty sheets; Excel builds a workbook with one sheet of that type.
            If TypeOf Template Is String Then
                wb = Load(CStr(Template))
            Else
                wb = New XSSFWorkbook()
                For i = 1 To Math.Max(1, m_App.SheetsInNewWorkbook)
                    wb.CreateSheet("Sheet" & i)
                Next
            End If
            Return m_App.AddWorkbook(New Workbook(m_App, wb, m_App.NewBookName(), False), False)
        End Function

        ''' <summary>Reads an .xlsx or .xls file; raises WorkbookOpen, then the activation events.</summary>
        Public Function Open(Filename As String, Optional UpdateLinks As Object = Nothing, Optional [ReadOnly] As Object = Nothing, Optional Format As Object = Nothing, Optional Password As Object = Nothing, Optional WriteResPassword As Object = Nothing, Optional IgnoreReadOnlyRecommended As Object = Nothing, Optional Origin As Object = Nothing, Optional Delimiter As Object = Nothing, Optional Editable As Object = Nothing, Optional Notify As Object = Nothing, Optional Converter As Object = Nothing, Optional AddToMru As Object = Nothing, Optional Local As Object = Nothing, Optional CorruptLoad As Object = Nothing) As Workbook
            Dim full = Path.GetFullPath(Filename)
            Dim existing = m_App.Books.FirstOrDefault(Function(b) String.Equals(b.FullName, full, StringComparison.OrdinalIgnoreCase))
            If existing IsNot Nothing Then
                existing.Activate()
                Return existing
            End If
            If Not File.Exists(full) Then Throw ComError("'" & Filename & "' could not be found.")
            ' Of the optional arguments only ReadOnly is read. Password, Format, Delimiter,
            ' UpdateLinks and the rest have no effect in this stub, unlike Excel.
            Dim ro = [ReadOnly] IsNot Nothing AndAlso Not TypeOf [ReadOnly] Is System.Reflection.Missing AndAlso CBool([ReadOnly])
            Return m_App.AddWorkbook(New Workbook(m_App, Load(full), full, ro), True)
        End Function

        Private Shared Function Load(file As String) As IWorkbook
            Using fs As New FileStream(file, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                Return WorkbookFactory.Create(fs)
            End Using
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return m_App.Books.ToArray().GetEnumerator()
        End Function
    End Class

    ''' <summary>The window of a workbook: tabs shown, split and frozen panes.</summary>
    Public Class Window
        Private ReadOnly m_Book As Workbook
        Public Property DisplayWorkbookTabs As Boolean = True
        Public Property DisplayGridlines As Boolean = True
        Public Property SplitRow As Integer
        Public Property SplitColumn As Integer
        Public Property Split As Boolean
        Private m_Freeze As Boolean

        Friend Sub New(book As Workbook)
            m_Book = book
        End Sub

        ''' <summary>
        ''' Read-only here, while Excel lets a window's Caption be set.
        ''' </summary>
        Public ReadOnly Property Caption As Object
            Get
                Return m_Book.Name
            End Get
        End Property

        Public ReadOnly Property Parent As Object
            Get
                Return m_Book
            End Get
        End Property

        ''' <summary>Freezes the active sheet above SplitRow and left of SplitColumn.</summary>
        Public Property FreezePanes As Boolean
            Get
                ' The flag is kept per window and not read back from the sheet, so it stays the
                ' same when another sheet becomes active. In Excel, frozen panes belong to each
                ' sheet's view, and the property follows the active sheet.
                Return m_Freeze
            End Get
            Set(value As Boolean)
                m_Freeze = value
                Dim ws = m_Book.ActiveSheetObj
                If ws Is Nothing Then Return
                If value Then ws.Sh.CreateFreezePane(SplitColumn, SplitRow) Else ws.Sh.CreateFreezePane(0, 0)
            End Set
        End Property

        Public Sub Activate()
            m_Book.Activate()
        End Sub
    End Class
End Namespace
