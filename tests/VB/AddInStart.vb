Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports Microsoft.Office.Core
Imports Excel = Microsoft.Office.Interop.Excel
Imports Xunit

' The forms and the add-in share one message loop and the add-in's state: one test at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' The add-in as the host example starts it: made by its ProgId, connected to the stand-in Excel,
' and handed the workbooks Excel opens. Its data files lie where it reads them, and the meter
' stand-in answers on serial port 1; the user's part in the dialogs is played by Answer.
Public Class AddInStart
    Friend Const MeterJson As String = "{""instrument_type"": 4, ""serial_number"": 7123, ""firmware"": 1040, ""wavelengths"": [1310, 1550], ""source_devices"": [1310, 1550], ""current_device"": 1}"
    Friend Shared ReadOnly DataDir As String = Path.Combine(Path.GetTempPath(), "kits-data-" & Guid.NewGuid().ToString("N"))
    Private Shared Port As String
    ' The message boxes answered since the add-in was connected.
    Friend Shared Boxes As List(Of String)
    ' The work modes ticked in the startup dialog, and a test's own answers to the add-in's forms (by type name).
    Friend Shared Modes As String() = {"chkMeterReading"}
    Friend Shared ReadOnly Answers As New Dictionary(Of String, Action(Of Form))

    Shared Sub New()
        ' LocalApplicationData is read from XDG_DATA_HOME.
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", DataDir)
        Dim kits As String = Path.Combine(DataDir, "Fabrikam", "KITS4")
        Directory.CreateDirectory(kits)
        For Each f As String In Directory.GetFiles(Path.Combine(MeterStandIn.Root, "004_TaltaDor", "data"))
            File.Copy(f, Path.Combine(kits, Path.GetFileName(f)))
        Next
        Dim t As New Timer With {.Interval = 200}
        Dim answered As New HashSet(Of Form)
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                   If f.Visible AndAlso answered.Add(f) Then f.BeginInvoke(New Action(Sub() Answer(f)))
                               Next
                           End Sub
        t.Start()
    End Sub

    ' Ticks Meter Reading and scans for the meter in the startup dialog, and takes the setups as
    ' they are; message boxes are read and closed by WelsaNixForms.Answer.
    Private Shared Sub Answer(ByVal f As Form)
        If Answers.ContainsKey(f.GetType().Name) Then Answers(f.GetType().Name)(f) : Return
        Select Case f.GetType().Name
            Case "frmDlgNew"
                For Each m As String In Modes
                    Ctl(Of CheckBox)(f, m).CheckState = CheckState.Checked
                Next
                Ctl(Of Button)(f, "cmdScan").PerformClick()
                Port = Ctl(Of Label)(f, "lblPort").Text
                Ctl(Of Button)(f, "cmdOK").PerformClick()
            Case "frmTestSetup"
                Ctl(Of Button)(f, If(Ctl(Of Button)(f, "cmdNext").Visible, "cmdNext", "cmdOK")).PerformClick()
            Case "frmPassFailSetup"
                ' Pass/fail by the last standard of the shipped standards files.
                Ctl(Of RadioButton)(f, "optStandard").PerformClick()
                Dim standards = Ctl(Of ComboBox)(f, "cboStandards")
                standards.SelectedIndex = standards.Items.Count - 1
                Ctl(Of Button)(f, "cmdOK").PerformClick()
        End Select
    End Sub

    Friend Shared Function Ctl(Of T As Control)(ByVal f As Form, ByVal name As String) As T
        Return CType(f.Controls.Find(name, True)(0), T)
    End Function

    Private Shared Function Connect(ByVal app As Excel.Application) As Extensibility.IDTExtensibility2
        Dim addIn = CType(CreateObject("TaltaDor.Connect"), Extensibility.IDTExtensibility2)
        addIn.OnConnection(app, Extensibility.ext_ConnectMode.ext_cm_Startup, Nothing, New Object() {})
        addIn.OnStartupComplete(New Object() {})
        Boxes = WelsaNixForms.Answer(DialogResult.OK)
        Return addIn
    End Function

    ' The add-in connected to Excel for the job, and shut down after it, also when the job fails.
    Friend Shared Sub WithAddIn(ByVal job As Action(Of Excel.Application), Optional ByVal app As Excel.Application = Nothing)
        app = If(app, New Excel.Application)
        Dim addIn = Connect(app)
        Try
            job(app)
        Finally
            addIn.OnBeginShutdown(New Object() {})
        End Try
    End Sub

    ' Clicks the first visible menu item or bar button of that caption, as a user does.
    Friend Shared Sub Click(ByVal app As Excel.Application, ByVal caption As String)
        Dim found As Func(Of IEnumerable, CommandBarControl) =
            Function(controls)
                For Each c As CommandBarControl In controls
                    If Not c.Visible Then Continue For
                    If c.Caption.Replace("&", "") = caption Then Return c
                    If TypeOf c Is CommandBarPopup Then
                        Dim inner = found(CType(c, CommandBarPopup).Controls)
                        If inner IsNot Nothing Then Return inner
                    End If
                Next
                Return Nothing
            End Function
        Dim control = app.CommandBars.Cast(Of CommandBar).Select(Function(b) found(b.Controls)).FirstOrDefault(Function(c) c IsNot Nothing)
        Assert.True(control IsNot Nothing, "no menu item or button " & caption & " in " & String.Join(",", app.CommandBars.Cast(Of CommandBar).SelectMany(Function(b) b.Controls.Cast(Of CommandBarControl)).Select(Function(c) c.Caption)) & " sheet " & app.ActiveSheet.Name)
        control.Execute()
    End Sub

    ' The file dialogs answered with this file, as a user types its name and presses Save or Open.
    Friend Shared Sub FileName(ByVal file As String)
        Answers("DialogForm") = Sub(f)
                                    All(f).OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = file
                                    All(f).OfType(Of Button)().First(Function(b) {"Save", "Open"}.Contains(b.Text.Replace("&", ""))).PerformClick()
                                End Sub
    End Sub

    Private Shared Function All(ByVal c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control)().SelectMany(Function(x) {x}.Concat(All(x)))
    End Function

    ' A new report, started by opening KITSBLANK.xlsx.
    Friend Shared Function NewReport(ByVal app As Excel.Application) As Excel.Workbook
        app.Workbooks.Open(Path.Combine(DataDir, "Fabrikam", "KITS4", "KITSBLANK.xlsx"))
        Return app.ActiveWorkbook
    End Function

    ' A saved workbook, with a Hidden sheet holding the version when one is given.
    Private Shared Function Book(ByVal app As Excel.Application, ByVal version As String) As String
        Dim wb As Excel.Workbook = app.Workbooks.Add()
        If version IsNot Nothing Then
            Dim ws As Excel.Worksheet = wb.Worksheets.Add()
            ws.Name = "Hidden"
            ws.Range("A2").Value = "Version"
            ws.Range("B2").Value = version
        End If
        Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xlsx")
        wb.SaveAs(file)
        wb.Close(False)
        Return file
    End Function

    Private Shared Function SheetNames(ByVal wb As Excel.Workbook) As String()
        Return wb.Worksheets.Cast(Of Excel.Worksheet).Select(Function(s) s.Name).OrderBy(Function(n) n).ToArray()
    End Function

    <DllImport("libc")>
    Private Shared Function readlink(ByVal path As String, ByVal buf As Byte(), ByVal size As IntPtr) As IntPtr
    End Function

    ' The files this process holds open.
    Friend Shared Function OpenFiles() As List(Of String)
        Dim names As New List(Of String)
        For Each fd As String In Directory.GetFileSystemEntries("/proc/self/fd")
            Dim buf(4095) As Byte
            Dim n As Integer = CInt(readlink(fd, buf, New IntPtr(buf.Length)))
            If n > 0 Then names.Add(Text.Encoding.UTF8.GetString(buf, 0, n))
        Next
        Return names
    End Function

    <Fact>
    Public Sub KitsBlankStartsANewReport()
        Using New MeterStandIn(MeterJson)
            WithAddIn(Sub(app)
                          Dim report As Excel.Workbook = NewReport(app)
                          Assert.Equal("Meter found on COM 1", Port)
                          Assert.Equal({"Hidden", "Live Data", "Loss Testing", "Meter Reading"}, SheetNames(report))
                          Dim hidden As Excel.Worksheet = report.Worksheets("Hidden")
                          Assert.Equal(Excel.XlSheetVisibility.xlSheetVeryHidden, hidden.Visible)
                          Dim row As Integer = Enumerable.Range(1, 200).First(Function(i) CStr(hidden.Range("A" & i).Value) = "Version")
                          Assert.Equal("V4.15", hidden.Range("B" & row).Value)
                          Assert.True(app.CommandBars("Sollemex").Controls.Count > 0)
                          Assert.Empty(Boxes)
                      End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub ASavedReportLoadsAgain()
        Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xlsx")
        Using New MeterStandIn(MeterJson)
            WithAddIn(Sub(app) NewReport(app).SaveAs(file))
            WithAddIn(Sub(app)
                          Dim report As Excel.Workbook = app.Workbooks.Open(file)
                          Assert.Equal({"Hidden", "Live Data", "Loss Testing", "Meter Reading"}, SheetNames(report))
                          ' The test setup's wavelengths come back from the Hidden sheet, and the meter is linked.
                          Dim liveData As Excel.Worksheet = report.Worksheets("Live Data")
                          Assert.Equal({1310.0, 1550.0}, {CDbl(liveData.Range("L11").Value), CDbl(liveData.Range("M11").Value)})
                          Assert.Equal("Connected", CStr(CType(report.Worksheets("Meter Reading"), Excel.Worksheet).Range("D9").Value))
                          Assert.Empty(Boxes)
                      End Sub)
        End Using
    End Sub

    ' A sheet renamed while active is saved under its new name; a sheet of the user's own, active at a save, renames nothing.
    <Fact>
    Public Sub ASheetRenamedWhileActiveLoadsAgainUnderItsNewName()
        Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xlsx")
        Using New MeterStandIn(MeterJson)
            WithAddIn(Sub(app)
                          Dim report As Excel.Workbook = NewReport(app)
                          CType(app.ActiveSheet, Excel.Worksheet).Name = "MR2"
                          report.SaveAs(file)
                          report.Close()
                          report = app.Workbooks.Open(file)
                          Assert.NotEqual(0, CType(report.Worksheets("MR2"), Excel.Worksheet).OLEObjects.Count)
                          Dim notes As Excel.Worksheet = report.Worksheets.Add()
                          notes.Name = "Notes"
                          notes.Activate()
                          report.SaveAs(file)
                          report.Close()
                          report = app.Workbooks.Open(file)
                          Assert.NotEqual(0, CType(report.Worksheets("MR2"), Excel.Worksheet).OLEObjects.Count)
                          Assert.Equal(0, CType(report.Worksheets("Notes"), Excel.Worksheet).OLEObjects.Count)
                      End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub AnotherVersionIsRefusedAndAPlainWorkbookLeftAlone()
        Dim app As New Excel.Application
        Dim older As String = Book(app, "V3.00"), plain As String = Book(app, Nothing)
        WithAddIn(Sub()
                      app.Workbooks.Open(older)
                      app.Workbooks.Open(plain)
                      Assert.Equal("This is KITS workbook version V3.00, which is not supported by this release.", Boxes(0))
                      ' No report was made, and no bar or menu of the add-in came up (Excel's menu bar holds its File menu alone).
                      Assert.Equal(2, app.Workbooks.Count)
                      Assert.Equal(1, app.CommandBars("Worksheet Menu Bar").Controls.Count)
                      Assert.Equal(1, app.CommandBars.Count)
                  End Sub, app)
    End Sub

    <Fact>
    Public Sub ASecondReportIsClosedAndQuittingReleasesMeterAndWorkbook()
        Dim file As String = Book(New Excel.Application, "V4.15")
        Dim app As New Excel.Application
        Using meter As New MeterStandIn(MeterJson)
            WithAddIn(Sub()
                          NewReport(app)
                          app.Workbooks.Open(file)
                          Assert.Single(Boxes)
                          Assert.Equal(1, app.Workbooks.Count)
                          Assert.Contains(meter.Device, OpenFiles())
                      End Sub, app)
            Assert.Equal(0, app.Workbooks.Count)
            Assert.DoesNotContain(meter.Device, OpenFiles())
        End Using
    End Sub
End Class
