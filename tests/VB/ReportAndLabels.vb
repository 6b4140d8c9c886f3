Imports System.IO
Imports System.Windows.Forms
Imports Microsoft.Office.Core
Imports Excel = Microsoft.Office.Interop.Excel
Imports Xunit

' The KITS menu's help items, the New Report sheet and the Label Printing sheet, run from a new
' report as the host runs them: menu items and bar buttons clicked by caption, the add-in's forms
' answered by the test, results downloaded from the meter's memory into Live Data.
Public Class ReportAndLabels
    ' Two fibres in memory, autotest both ways at 1310 and 1550 nm: fibre 1 loses 0.5 dB A to B and
    ' 0.2 dB B to A at 1310 nm, fibre 2 loses 2.1 dB A to B at 1310 nm.
    Private Const Meter As String = "{""instrument_type"": 4, ""serial_number"": 7301, ""firmware"": 1040, ""wavelengths"": [1310, 1550], ""source_devices"": [1310, 1550], ""current_device"": 1, ""memory"": [" &
        "{""type"": 6, ""remote_serial"": 7456, ""values"": [{""wavelength"": 1310, ""local"": {""source_power"": -5, ""reference"": -5.0, ""reading"": -5.3, ""return_loss"": 41.5}, ""remote"": {""source_power"": -5, ""reference"": -5.1, ""reading"": -5.5, ""return_loss"": 40.9}}," &
        "{""wavelength"": 1550, ""local"": {""source_power"": -5, ""reference"": -5.4, ""reading"": -5.7, ""return_loss"": 43.2}, ""remote"": {""source_power"": -5, ""reference"": -5.5, ""reading"": -5.8, ""return_loss"": 42.8}}]}," &
        "{""type"": 6, ""remote_serial"": 7456, ""values"": [{""wavelength"": 1310, ""local"": {""source_power"": -5, ""reference"": -5.0, ""reading"": -7.0, ""return_loss"": 41.5}, ""remote"": {""source_power"": -5, ""reference"": -5.1, ""reading"": -7.1, ""return_loss"": 40.9}}," &
        "{""wavelength"": 1550, ""local"": {""source_power"": -5, ""reference"": -5.4, ""reading"": -7.2, ""return_loss"": 43.2}, ""remote"": {""source_power"": -5, ""reference"": -5.5, ""reading"": -7.3, ""return_loss"": 42.8}}]}]}"

    ' A new report of Loss Testing and the given work modes, whose pass/fail is a simple limit of
    ' 1.5 dB (1310 nm) and 1.2 dB (1550 nm), with the meter's memory downloaded into Live Data (the
    ' sheet the start shows); the test's own work modes and form answers are taken back after.
    Private Shared Sub WithResults(ByVal modes As String(), ByVal answers As Dictionary(Of String, Action(Of Form)), ByVal job As Action(Of Excel.Application, Excel.Workbook))
        answers("frmPassFailSetup") = Sub(f)
                                          AddInStart.Ctl(Of RadioButton)(f, "optSimpleLimit").PerformClick()
                                          AddInStart.Ctl(Of TextBox)(f, "txtLimitValue1").Text = "1.5"
                                          AddInStart.Ctl(Of TextBox)(f, "txtLimitValue2").Text = "1.2"
                                          AddInStart.Ctl(Of Button)(f, "cmdOK").PerformClick()
                                      End Sub
        answers("frmMemoryDownload") = Sub(f) AddInStart.Ctl(Of Button)(f, "cmdOK").PerformClick()
        For Each a In answers
            AddInStart.Answers(a.Key) = a.Value
        Next
        Dim startModes As String() = AddInStart.Modes
        AddInStart.Modes = modes
        Try
            Using New MeterStandIn(Meter)
                AddInStart.WithAddIn(
                    Sub(app)
                        Dim report As Excel.Workbook = AddInStart.NewReport(app)
                        AddInStart.Click(app, "Download from Meter Memory...")
                        job(app, report)
                    End Sub)
            End Using
        Finally
            AddInStart.Modes = startModes
            For Each a In answers
                AddInStart.Answers.Remove(a.Key)
            Next
        End Try
    End Sub

    ' The cell of a bound list column's row (row 1 is the list's header).
    Private Shared Function Bound(ByVal ws As Excel.Worksheet, ByVal path As String, Optional ByVal row As Integer = 1) As Object
        Return ws.XmlMapQuery(path).Cells(row, 1).Value
    End Function

    <Fact>
    Public Sub HelpItemsOpenTheManualAndTheAddress()
        Dim said As New StringWriter
        Dim out As TextWriter = Console.Out
        Dim searchPath As String = Environment.GetEnvironmentVariable("PATH")
        Using New MeterStandIn(AddInStart.MeterJson)
            AddInStart.WithAddIn(
                Sub(app)
                    AddInStart.NewReport(app)
                    Console.SetOut(said)
                    ' No desktop opener, whatever this machine has.
                    Environment.SetEnvironmentVariable("PATH", "")
                    Try
                        AddInStart.Click(app, "User Manual")
                        AddInStart.Click(app, "User Guide")
                        AddInStart.Click(app, "Sollemex on the Web")
                    Finally
                        Console.SetOut(out)
                        Environment.SetEnvironmentVariable("PATH", searchPath)
                    End Try
                    ' Without a desktop opener the stand-in says what it would open: the shipped manual,
                    ' from the menu and from the bar, and the string table's address.
                    Dim opened As String() = said.ToString().Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
                    Assert.Equal(3, opened.Length)
                    Assert.All(opened.Take(2), Sub(l) Assert.EndsWith("KITS4\UserGuide.docx", l.Replace("/", "\")))
                    Assert.EndsWith("would open http://localhost/", opened(2))
                End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub NewReportFillsFromLiveDataInEachLayoutAndClears()
        Dim layout As String = "optTestDataLayoutA"
        Dim answers As New Dictionary(Of String, Action(Of Form)) From {
            {"frmNewReport", Sub(f)
                                 AddInStart.Ctl(Of TextBox)(f, "txtSheetName").Text = "Harbour"
                                 AddInStart.Ctl(Of RadioButton)(f, layout).Checked = True
                                 AddInStart.Ctl(Of Button)(f, "cmdOK").PerformClick()
                             End Sub}}
        WithResults({}, answers,
            Sub(app, report)
                AddInStart.Click(app, "Add New Report Sheet")
                Dim ws As Excel.Worksheet = report.Worksheets("Harbour")
                AddInStart.Click(app, "Fill Report")
                ' One column per result: a Test Data list for each wavelength, one row a fibre.
                Assert.Equal("Report-" & Date.Today.ToString("yyyyMMdd"), Bound(ws, "/KITS/Project_x0020_Data/Report_x0020_No"))
                Assert.Equal({1310.0, 1550.0}, {CDbl(Bound(ws, "/KITS/Test_x0020_Data/Test_x0020_Wavelength", 2)), CDbl(Bound(ws, "/KITS/Test_x0020_Data2/Test_x0020_Wavelength", 2))})
                Assert.Equal(0.5, CDbl(Bound(ws, "/KITS/Test_x0020_Data/AB_x0020_Link_x0020_Loss", 2)), 2)
                Assert.Equal(2.1, CDbl(Bound(ws, "/KITS/Test_x0020_Data/AB_x0020_Link_x0020_Loss", 3)), 2)
                Assert.Equal({"PASS", "FAIL"}, {Bound(ws, "/KITS/Test_x0020_Result/Pass_x0020_Fail_x0020_Test", 2), Bound(ws, "/KITS/Test_x0020_Result/Pass_x0020_Fail_x0020_Test", 3)})

                ' One row a fibre and wavelength: the list grows to 15 fibres x 2 wavelengths.
                layout = "optTestDataLayoutB"
                AddInStart.Click(app, "Report Setup")
                AddInStart.Click(app, "Fill Report")
                Assert.Equal(31, ws.XmlMapQuery("/KITS/Test_x0020_Data/Fibre_x0020_ID1").Count)
                Assert.Equal({1.0, 1310.0, 1550.0}, {CDbl(Bound(ws, "/KITS/Test_x0020_Data/Fibre_x0020_ID1", 2)), CDbl(Bound(ws, "/KITS/Test_x0020_Data/Test_x0020_Wavelength", 2)), CDbl(Bound(ws, "/KITS/Test_x0020_Data/Test_x0020_Wavelength", 3))})
                Assert.Equal(0.2, CDbl(Bound(ws, "/KITS/Test_x0020_Data/BA_x0020_Link_x0020_Loss", 2)), 2)
                Assert.Equal("FAIL", Bound(ws, "/KITS/Test_x0020_Data/Pass_x0020_Fail_x0020_Test", 4))

                AddInStart.Click(app, "Clear Report")
                ' The template's labels are the list's header row, and stay.
                Assert.Equal("Loss A to B", Bound(ws, "/KITS/Test_x0020_Data/AB_x0020_Link_x0020_Loss"))
                Assert.Null(Bound(ws, "/KITS/Test_x0020_Data/AB_x0020_Link_x0020_Loss", 2))
                Assert.Null(Bound(ws, "/KITS/Test_x0020_Data/Mem_x0020_Location_x0020_A", 2))
                Assert.Null(Bound(ws, "/KITS/Project_x0020_Data/Report_x0020_No"))
                Assert.DoesNotContain(AddInStart.Boxes, Function(b) b.Contains("Error"))
            End Sub)
    End Sub

    ' The formats file the build put beside the add-in, written where the add-in reads it (beside
    ' a copy of the assembly, when the test runner runs one); its shipped text is returned.
    Private Shared Function PlaceFormats(ByRef formats As String) As String
        Dim shipped As String = File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Programs", "LBFormats.txt"))
        formats = Path.Combine(Path.GetDirectoryName(GetType(TaltaDor.Connect).Assembly.Location), "Programs", "LBFormats.txt")
        Directory.CreateDirectory(Path.GetDirectoryName(formats))
        File.WriteAllText(formats, shipped)
        Return shipped
    End Function

    <Fact>
    Public Sub LabelsTakeLiveDataInTheLayoutSavedBySetup()
        Dim formats As String = ""
        Dim shipped As String = PlaceFormats(formats)
        Dim saved As String = ""
        Dim answers As New Dictionary(Of String, Action(Of Form)) From {
            {"frmLabelSetup", Sub(f)
                                  ' A new layout of 4 labels a row, saved by New..., then changed
                                  ' to 3 a row and applied on the Layout page with the loss B to A.
                                  AddInStart.Ctl(Of NumericUpDown)(f, "numLabelsPerRow").Value = 4
                                  AddInStart.Ctl(Of Button)(f, "cmdNew").PerformClick()
                                  saved = File.ReadAllText(formats)
                                  AddInStart.Ctl(Of NumericUpDown)(f, "numLabelsPerRow").Value = 3
                                  AddInStart.Ctl(Of ComboBox)(f, "cboLossTypes").Text = "Loss B to A"
                                  AddInStart.Ctl(Of Button)(f, "cmdApply").PerformClick()
                              End Sub},
            {"Form", Sub(f)
                         ' The name asked for by New...
                         f.Controls.OfType(Of TextBox).First().Text = "Quad"
                         f.Controls.OfType(Of Button).First(Function(b) b.DialogResult = DialogResult.OK).PerformClick()
                     End Sub},
            {"frmPrintOneLabel", Sub(f)
                                     AddInStart.Ctl(Of NumericUpDown)(f, "numLabel").Value = 2
                                     AddInStart.Ctl(Of Button)(f, "cmdPrintIt").PerformClick()
                                 End Sub}}
        Try
            WithResults({"chkLabelPrinting"}, answers,
                Sub(app, report)
                    Dim ws As Excel.Worksheet = report.Worksheets("Label Printing")
                    ws.Activate()
                    AddInStart.Click(app, "Label Setup")
                    Assert.Contains("Label Layout Quad" & vbCrLf & "Numbers=4;", saved)
                    Assert.Contains("Label Layout Quad" & vbCrLf & "Numbers=3;", File.ReadAllText(formats))

                    AddInStart.Click(app, "Make Labels")
                    ' One label a fibre, three a row in every second column and row.
                    Assert.Equal("Fiber No.1 PASS Loss B to A (1310nm) = 0.20dB Loss B to A (1550nm) = 0.20dB", CStr(ws.Range("B3").Value).Trim())
                    Assert.StartsWith("Fiber No.2 FAIL", CStr(ws.Range("D3").Value).Trim())
                    Assert.StartsWith("Fiber No.4 ", CStr(ws.Range("B5").Value).Trim())

                    AddInStart.Click(app, "Print Labels")
                    Assert.Equal("$B$3:$F$11", ws.PageSetup.PrintArea)
                    AddInStart.Click(app, "Print One Label")
                    Assert.Equal("$D$3", app.ActiveCell.Address)
                    AddInStart.Click(app, "Clear Labels")
                    Assert.Null(ws.Range("B3").Value)
                    Assert.Equal({"OnClearLabels1: To be reviewed."}, AddInStart.Boxes)
                End Sub)
        Finally
            File.WriteAllText(formats, shipped)
        End Try
    End Sub

    <Fact>
    Public Sub LabelsWithoutLiveDataAreLaidOutWithNoValues()
        ' Only Label Printing ticked: the report has no Live Data sheet to take values from.
        AddInStart.Answers("frmDlgNew") = Sub(f)
                                              AddInStart.Ctl(Of CheckBox)(f, "chkLossTesting").Checked = False
                                              AddInStart.Ctl(Of CheckBox)(f, "chkLabelPrinting").Checked = True
                                              AddInStart.Ctl(Of Button)(f, "cmdOK").PerformClick()
                                          End Sub
        PlaceFormats("")
        Try
            Using New MeterStandIn(AddInStart.MeterJson)
                AddInStart.WithAddIn(
                    Sub(app)
                        Dim ws As Excel.Worksheet = AddInStart.NewReport(app).Worksheets("Label Printing")
                        AddInStart.Click(app, "Make Labels")
                        Assert.Empty(AddInStart.Boxes)
                        ' Fifteen labels, two a row, the last in B17.
                        Assert.Equal({"Fiber No.", "Fiber No."}, {CStr(ws.Range("B3").Value).Trim(), CStr(ws.Range("B17").Value).Trim()})
                    End Sub)
            End Using
        Finally
            AddInStart.Answers.Remove("frmDlgNew")
        End Try
    End Sub
End Class
