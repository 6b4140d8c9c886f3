' Stands in for Excel as the add-in's host: it loads the add-in by its ProgId, opens workbooks
' raising Excel's events, and lets a user act as in Excel, one command a line on standard input:
'   click CAPTION     clicks the menu item or toolbar button of that caption, in any bar or popup
'   press NAME        clicks the button (OLE object) of that name or caption on the active sheet
'   check NAME        clicks the check box of that name or caption (its value toggles, Click)
'   choose NAME ITEM  chooses the item of the combo box's list (its text is set, Change)
'   spin NAME up      clicks the spin button's up (or down) arrow (SpinUp or SpinDown)
'   type NAME TEXT    types TEXT into the text box (its text is set, Change)
'   sheet NAME        activates the sheet of the active workbook
'   select A1         selects the cell or range of the active sheet (SelectionChange)
'   dbl A1            double-clicks the cell (BeforeDoubleClick)
'   change A1 VALUE   enters VALUE into the cell (its value is set, then Change); refused, as in Excel,
'                     where a protected sheet locks the cell
'   open FILE         opens a workbook (WorkbookOpen, then the activation events)
'   save FILE         saves the active workbook as FILE (SaveAs: WorkbookBeforeSave)
'   print             prints the active sheet (WorkbookBeforePrint; there is no printer)
'   close             closes the active workbook (WorkbookBeforeClose)
'   quit              ends Excel (OnBeginShutdown, OnDisconnection); so does the end of the input
' After each command it shows the active workbook and sheet, the sheet's cells, controls and charts
' (each series with its ranges) and the command bars (each control with its tooltip).
' Usage: Host.exe [WORKBOOK]
Imports Microsoft.Office.Core
Imports Excel = Microsoft.Office.Interop.Excel
Imports MSForms = Microsoft.Vbe.Interop.Forms

Module Host
    ' Excel has a used range; the stand-in has none, so this part of the sheet is shown.
    Private Const Shown As String = "A1:AZ1000"
    Private app As Excel.Application
    Private ReadOnly input As New Concurrent.BlockingCollection(Of String)

    <STAThread>
    Sub Main(args As String())
        app = New Excel.Application()
        ' Excel finds the add-in's assembly through the registry; here it lies beside this program.
        Reflection.Assembly.Load("TaltaDor")
        Dim addIn = CType(CreateObject("TaltaDor.Connect"), Extensibility.IDTExtensibility2)
        Dim custom As Array = New Object() {}
        addIn.OnConnection(app, Extensibility.ext_ConnectMode.ext_cm_Startup, Nothing, custom)
        addIn.OnStartupComplete(custom)
        Run(Sub() If args.Length > 0 Then app.Workbooks.Open(args(0)) Else app.Workbooks.Add())
        Show()

        ' Standard input is read aside, so that the add-in's windows and timers go on as in Excel.
        Dim reader As New Threading.Thread(
            Sub()
                Dim l = Console.ReadLine()
                While l IsNot Nothing
                    input.Add(l)
                    l = Console.ReadLine()
                End While
                input.CompleteAdding()
            End Sub) With {.IsBackground = True}
        reader.Start()
        Dim line = NextLine()
        While line IsNot Nothing
            Dim words = line.Trim().Split(New Char() {" "c}, 3, StringSplitOptions.RemoveEmptyEntries)
            If words.Length > 0 Then
                Console.WriteLine("> " & line.Trim())
                Dim verb = words(0).ToLowerInvariant()
                If verb = "quit" Then Exit While
                Dim arg = If(words.Length > 1, line.Trim().Substring(words(0).Length).Trim(), "")
                Run(Sub() Command(verb, arg, words))
                Show()
            End If
            line = NextLine()
        End While

        addIn.OnBeginShutdown(custom)
        addIn.OnDisconnection(Extensibility.ext_DisconnectMode.ext_dm_HostShutdown, custom)
    End Sub

    ''' <summary>The next command line, pumping window messages while waiting; Nothing at the end of the input.</summary>
    Private Function NextLine() As String
        Dim line As String = Nothing
        While Not input.IsCompleted
            If input.TryTake(line, 50) Then Return line
            Windows.Forms.Application.DoEvents()
        End While
        Return Nothing
    End Function

    Private Sub Command(verb As String, arg As String, words As String())
        Dim ws = app.ActiveSheet
        Select Case verb
            Case "click"
                Dim c = FindControl(app.CommandBars.Cast(Of CommandBar)().SelectMany(Function(b) b.Controls.Cast(Of CommandBarControl)()), arg)
                If c Is Nothing Then Console.WriteLine("no menu item or button """ & arg & """") Else c.Execute()
            Case "press"
                Dim b = Find(Of MSForms.CommandButton)(ws, arg)
                If b Is Nothing Then Console.WriteLine("no button """ & arg & """") Else b.RaiseClick()
            Case "check"
                Dim c = Find(Of MSForms.CheckBox)(ws, arg)
                If c Is Nothing Then Console.WriteLine("no check box """ & arg & """") Else If c.Enabled AndAlso Not c.Locked Then c.Value = Not CBool(c.Value)
            Case "choose"
                Dim c = Find(Of MSForms.ComboBox)(ws, words(1))
                Dim item = If(words.Length > 2, words(2), "")
                If c Is Nothing Then
                    Console.WriteLine("no combo box """ & words(1) & """")
                ElseIf Not CType(c.List, String()).Contains(item) Then
                    Console.WriteLine("no item """ & item & """ in " & c.Name)
                ElseIf c.Enabled AndAlso Not c.Locked Then
                    c.Text = item
                End If
            Case "spin"
                Dim c = Find(Of MSForms.SpinButton)(ws, words(1))
                If c Is Nothing Then
                    Console.WriteLine("no spin button """ & words(1) & """")
                ElseIf words.Length > 2 AndAlso Same(words(2), "up") Then
                    c.RaiseSpinUp()
                Else
                    c.RaiseSpinDown()
                End If
            Case "type"
                Dim c = Find(Of MSForms.TextBox)(ws, words(1))
                If c Is Nothing Then Console.WriteLine("no text box """ & words(1) & """") Else If c.Enabled AndAlso Not c.Locked Then c.Text = If(words.Length > 2, words(2), "")
            Case "sheet"
                app.ActiveWorkbook.Sheets(arg).Activate()
            Case "select"
                ws.Range(arg).Select()
            Case "dbl"
                If CType(ws, Excel.WorksheetClass).RaiseBeforeDoubleClick(ws.Range(arg)) Then Console.WriteLine("(double-click cancelled)")
            Case "change"
                ' Setting the value raises Change, as a user's entry does; a protected sheet's locked cells refuse it.
                Dim target = ws.Range(words(1))
                If ws.ProtectContents AndAlso target.Cast(Of Excel.Range)().Any(Function(c) CBool(c.Locked)) Then
                    Console.WriteLine("refused: The cell or chart you're trying to change is on a protected sheet. To make a change, unprotect the sheet.")
                Else
                    target.Value = If(words.Length > 2, words(2), "")
                End If
            Case "open"
                app.Workbooks.Open(arg)
            Case "save"
                app.ActiveWorkbook.SaveAs(arg)
            Case "print"
                ws.PrintOut()
            Case "close"
                app.ActiveWorkbook.Close()
            Case Else
                Console.WriteLine("unknown command: " & verb)
        End Select
    End Sub

    ''' <summary>Runs what the user did; a fault is shown, as Excel shows a failed action, and the host goes on.</summary>
    Private Sub Run(action As Action)
        Try
            action()
        Catch ex As Exception
            Console.WriteLine("error: " & ex.GetType().Name & ": " & ex.Message)
        End Try
    End Sub

    Private Function Same(a As String, b As String) As Boolean
        Return String.Equals(a.Replace("&", ""), b.Replace("&", ""), StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>The visible MSForms control of that kind and name or caption on the sheet.</summary>
    Private Function Find(Of T As MSForms.Control)(ws As Excel.Worksheet, name As String) As T
        Return ws.OLEObjects.Cast(Of Excel.OLEObject)().Select(Function(o) TryCast(o.Object, T)).FirstOrDefault(Function(x) x IsNot Nothing AndAlso x.Visible AndAlso (Same(x.Name, name) OrElse Same(x.Caption, name)))
    End Function

    ''' <summary>The first visible control of that caption among these controls and their popups.</summary>
    Private Function FindControl(controls As IEnumerable(Of CommandBarControl), caption As String) As CommandBarControl
        For Each c In controls
            If Not c.Visible Then Continue For
            If Same(c.Caption, caption) Then Return c
            If TypeOf c Is CommandBarPopup Then
                Dim found = FindControl(CType(c, CommandBarPopup).Controls.Cast(Of CommandBarControl)(), caption)
                If found IsNot Nothing Then Return found
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>The active workbook and sheet, the sheet's cells and buttons, and the command bars.</summary>
    Private Sub Show()
        Dim wb = app.ActiveWorkbook
        Dim ws = app.ActiveSheet
        Console.WriteLine("workbook: " & If(wb Is Nothing, "(none)", wb.Name) & "  sheet: " & If(ws Is Nothing, "(none)", ws.Name))
        If ws IsNot Nothing Then
            Dim area = ws.Range(Shown)
            Dim values = CType(area.Value, Object(,))
            For r = 1 To values.GetUpperBound(0)
                For c = 1 To values.GetUpperBound(1)
                    Dim v = values(r, c)
                    If v IsNot Nothing AndAlso CStr(v) <> "" Then Console.WriteLine("  " & area(r, c).Address(False, False) & " = " & CStr(v))
                Next
            Next
            For Each o As Excel.OLEObject In ws.OLEObjects
                Dim ctl = CType(o.Object, MSForms.Control), shown As String = Nothing
                If TypeOf ctl Is MSForms.CommandButton Then shown = "button " & o.Name & ": " & ctl.Caption
                If TypeOf ctl Is MSForms.CheckBox Then shown = "check box " & o.Name & ": " & If(CBool(CType(ctl, MSForms.CheckBox).Value), "[x] ", "[ ] ") & ctl.Caption
                If TypeOf ctl Is MSForms.ComboBox Then shown = "combo box " & o.Name & ": """ & CType(ctl, MSForms.ComboBox).Text & """ of (" & String.Join(", ", CType(CType(ctl, MSForms.ComboBox).List, String())) & ")"
                If TypeOf ctl Is MSForms.TextBox AndAlso shown Is Nothing Then shown = "text box " & o.Name & ": """ & CType(ctl, MSForms.TextBox).Text & """"
                If TypeOf ctl Is MSForms.SpinButton Then shown = "spin button " & o.Name & ": " & CType(ctl, MSForms.SpinButton).Value
                If shown IsNot Nothing Then Console.WriteLine("  " & shown & Marks(ctl.Enabled, o.Visible))
            Next
            For Each co As Excel.ChartObject In ws.ChartObjects
                Console.WriteLine("  chart " & co.Name & Marks(True, co.Visible))
                For Each sr As Excel.Series In CType(co.Chart.SeriesCollection(), Excel.SeriesCollection)
                    Console.WriteLine("    series " & sr.Name & ": values " & Source(sr.Values) & If(sr.XValues Is Nothing, "", ", x values " & Source(sr.XValues)))
                Next
            Next
        End If
        For Each b As CommandBar In app.CommandBars
            If b.Controls.Count = 0 Then Continue For
            Console.WriteLine("bar " & b.Name & Marks(b.Enabled, b.Visible OrElse b.Position = MsoBarPosition.msoBarMenuBar))
            ShowControls(b.Controls, "  ")
        Next
        Console.WriteLine()
    End Sub

    ''' <summary>A series' source: its range (with its sheet), or its values.</summary>
    Private Function Source(v As Object) As String
        If TypeOf v Is Excel.Range Then Return CType(v, Excel.Range).Worksheet.Name & "!" & CType(v, Excel.Range).Address(False, False)
        If TypeOf v Is Array Then Return "{" & String.Join(", ", CType(v, Array).Cast(Of Object)()) & "}"
        Return If(v Is Nothing, "(none)", CStr(v))
    End Function

    Private Sub ShowControls(controls As CommandBarControls, indent As String)
        For Each c As CommandBarControl In controls
            Console.WriteLine(indent & c.Caption & If(TypeOf c Is CommandBarPopup, " >", "") & If(c.TooltipText = "", "", " (tip: " & c.TooltipText & ")") & Marks(c.Enabled, c.Visible))
            If TypeOf c Is CommandBarPopup Then ShowControls(CType(c, CommandBarPopup).Controls, indent & "  ")
        Next
    End Sub

    Private Function Marks(enabled As Boolean, visible As Boolean) As String
        Return If(enabled, "", " [disabled]") & If(visible, "", " [hidden]")
    End Function
End Module
