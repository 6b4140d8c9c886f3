Imports System.IO
Imports System.Windows.Forms
Imports Excel = Microsoft.Office.Interop.Excel
Imports Xunit

' The report as a whole, through the add-in in the stand-in Excel: the startup's setup chain,
' secure data kept in the saved file, the meter released on close, Save Csv files checked.
Public Class ReportAsAWhole
    ''' <summary>
    ''' Builds a unique path in the temp folder from a GUID in "N" format (32 hex digits, no
    ''' hyphens) plus the given extension, such as ".xlsx". No file is created here; SaveAs or the
    ''' writer that is handed the path creates it.
    ''' </summary>
    Private Shared Function TempFile(ByVal ext As String) As String
        Return Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ext)
    End Function

    ''' <summary>
    ''' Looks a variable up on the report's Hidden sheet. It scans column A from row 1 to row 300
    ''' for an exact match of the name and returns column B of that row. An empty cell reads as ""
    ''' through CStr, so it never matches a real name. If no row up to 300 matches, First throws.
    ''' </summary>
    Private Shared Function Hidden(ByVal wb As Excel.Workbook, ByVal name As String) As String
        Dim ws As Excel.Worksheet = wb.Worksheets("Hidden")
        Dim row As Integer = Enumerable.Range(1, 300).First(Function(i) CStr(ws.Range("A" & i).Value) = name)
        Return CStr(ws.Range("B" & row).Value)
    End Function

    ''' <summary>
    ''' A28 on Live Data holds the Test Data heading. The tests compare its text to tell whether the
    ''' add-in took the loaded data as secure or not.
    ''' </summary>
    Private Shared Function TestDataHead(ByVal wb As Excel.Workbook) As String
        Return CStr(CType(wb.Worksheets("Live Data"), Excel.Worksheet).Range("A28").Value)
    End Function

    <Fact>
    Public Sub TheStartupChainStepsThroughTheSetupsWithTheMetersSources()
        ' Records each dialog the startup chain shows, in order. A test setup adds whether Next is
        ' visible, whether OK is enabled and the first wavelength's caption; a pass/fail setup
        ' adds "pass/fail".
        Dim shown As New List(Of String)
        AddInStart.Answers("frmTestSetup") = Sub(f)
                                                 shown.Add(String.Format("next {0}, ok {1}, {2}", AddInStart.Ctl(Of Button)(f, "cmdNext").Visible, AddInStart.Ctl(Of Button)(f, "cmdOK").Enabled, AddInStart.Ctl(Of CheckBox)(f, "chkWavelength1").Text))
                                                 ' Presses Next while it is visible and OK otherwise,
                                                 ' so each test setup moves the chain forward.
                                                 AddInStart.Ctl(Of Button)(f, If(AddInStart.Ctl(Of Button)(f, "cmdNext").Visible, "cmdNext", "cmdOK")).PerformClick()
                                             End Sub
        ' Pass/fail by simple limits; the first time back to the test setup, then OK.
        AddInStart.Answers("frmPassFailSetup") = Sub(f)
                                                     AddInStart.Ctl(Of RadioButton)(f, "optSimpleLimit").PerformClick()
                                                     shown.Add("pass/fail")
                                                     ' Prev is pressed only on the first pass/fail visit,
                                                     ' when shown holds two entries, and only if Prev is
                                                     ' visible; every other visit presses OK. This is why
                                                     ' the expected list in the assert below has the test
                                                     ' setup and pass/fail pair twice.
                                                     AddInStart.Ctl(Of Button)(f, If(shown.Count = 2 And AddInStart.Ctl(Of Button)(f, "cmdPrev").Visible, "cmdPrev", "cmdOK")).PerformClick()
                                                 End Sub
        Try
            ' Four meter wavelengths but three source devices, with 1310 not a source. The asserts
            ' expect Live Data and the Hidden variables to carry the three sources (850, 1300,
            ' 1550), not the four wavelengths.
            Using New MeterStandIn("{""instrument_type"": 4, ""serial_number"": 7301, ""firmware"": 1040, ""wavelengths"": [850, 1300, 1310, 1550], ""source_devices"": [850, 1300, 1550], ""current_device"": 1}")
                AddInStart.WithAddIn(
                    Sub(app)
                        Dim report As Excel.Workbook = AddInStart.NewReport(app)
                        report.SaveAs(TempFile(".xlsx"))
                        Assert.Equal({"next True, ok False, 850 nm", "pass/fail", "next True, ok False, 850 nm", "pass/fail"}, shown)
                        Dim liveData As Excel.Worksheet = report.Worksheets("Live Data")
                        Assert.Equal({"850", "1300", "1550"}, {"L11", "M11", "N11"}.Select(Function(a) CStr(liveData.Range(a).Value)))
                        ' "Pass Fail Formula" reads 2 after optSimpleLimit was picked, the same
                        ' code the form tests use for the simple limit.
                        Assert.Equal({"3", "1550", "2"}, {"Number of Wavelengths", "Wavelength 3", "Pass Fail Formula"}.Select(Function(n) Hidden(report, n)))
                    End Sub)
            End Using
        Finally
            ' Answers is shared by every test that drives the add-in, so these handlers are
            ' removed even when an assert fails.
            AddInStart.Answers.Remove("frmTestSetup")
            AddInStart.Answers.Remove("frmPassFailSetup")
        End Try
    End Sub

    <Fact>
    Public Sub SecuredTestDataLoadsSecureUntilTheFileIsChanged()
        Dim file As String = TempFile(".xlsx")
        Using New MeterStandIn(AddInStart.MeterJson)
            AddInStart.WithAddIn(
                Sub(app)
                    ' The startup dialog secures a new report's test data.
                    AddInStart.NewReport(app).SaveAs(file)
                    app.ActiveWorkbook.Close()
                    Assert.Equal("Test Data (Data Is Secure)", TestDataHead(app.Workbooks.Open(file)))
                    app.ActiveWorkbook.Close()
                    ' A result (fibre 1's power at B) changed in the file, outside the add-in.
                    Dim plain As Excel.Workbook = New Excel.Application().Workbooks.Open(file)
                    ' The change is made through a second Excel application with no add-in
                    ' running, so the add-in only sees the saved result when the file is opened
                    ' again.
                    Dim liveData As Excel.Worksheet = plain.Worksheets("Live Data")
                    liveData.Unprotect()
                    liveData.Range("I32").Value = -7.5
                    plain.SaveAs(file)
                    ' One reading changed outside the add-in is enough to turn the heading from
                    ' Secure to NOT Secure.
                    Assert.Equal("Test Data (Data Is NOT Secure)", TestDataHead(app.Workbooks.Open(file)))
                End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub ClosingAndLoadingAgainKeepsOnePortOpen()
        Dim file As String = TempFile(".xlsx")
        Using meter As New MeterStandIn(AddInStart.MeterJson)
            AddInStart.WithAddIn(
                Sub(app)
                    AddInStart.NewReport(app).SaveAs(file)
                    app.ActiveWorkbook.Close()
                    Dim report As Excel.Workbook = app.Workbooks.Open(file)
                    ' After the close and reopen, exactly one open handle may point at the meter's
                    ' pseudo-terminal, so reopening must not open the port a second time.
                    Assert.Single(AddInStart.OpenFiles().Where(Function(f) f = meter.Device))
                    Assert.Equal("Connected", CStr(CType(report.Worksheets("Meter Reading"), Excel.Worksheet).Range("D9").Value))
                End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub ALargeSaveCsvFilePassesTheCheckAndAChangedCopyIsRefused()
        Dim csv As String = TempFile(".csv"), changed As String = TempFile(".csv")
        Dim side As String = "{""source_power"": -5.02, ""reference"": -5.13, ""reading"": -7.81, ""return_loss"": 41.52, ""rl_offset"": 0.35}"
        ' A two-way memory cell at 850, 1300 and 1550 nm, with the same side readings for local
        ' and remote.
        Dim cell As String = "{""type"": 6, ""remote_serial"": 7456, ""values"": [" & String.Join(", ", {850, 1300, 1550}.Select(Function(w) "{""wavelength"": " & w & ", ""local"": " & side & ", ""remote"": " & side & "}")) & "]}"
        ' The file dialogs get the file's name; the load itself is cancelled once the check is done.
        AddInStart.FileName(csv)
        ' The authentication check runs before this dialog, so cancelling it still leaves the
        ' heading set by the check.
        AddInStart.Answers("frmCsvLoad") = Sub(f) AddInStart.Ctl(Of Button)(f, "cmdCancel").PerformClick()
        AddInStart.Modes = New String() {}
        Try
            ' 500 copies of the cell fill the meter memory that Save Csv reads.
            Using New MeterStandIn("{""instrument_type"": 4, ""serial_number"": 7123, ""firmware"": 1040, ""wavelengths"": [1310, 1550], ""source_devices"": [1310, 1550], ""current_device"": 1, ""memory"": [" & String.Join(", ", Enumerable.Repeat(cell, 500)) & "]}")
                ' LanraRia's Save Csv of 500 two-way cells.
                Reflection.Assembly.Load("LanraRia").GetType("LanraRia.SaveCsvMain").GetMethod("Main", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).Invoke(Nothing, New Object() {New String() {}})
                ' The check is run on a file longer than 65535 bytes, the largest 16-bit unsigned
                ' value.
                Assert.True(New FileInfo(csv).Length > 65535)
                AddInStart.WithAddIn(
                    Sub(app)
                        Dim report As Excel.Workbook = AddInStart.NewReport(app)
                        AddInStart.Click(app, "Load CSV Report...")
                        Assert.Equal("Test Data (Data Is Secure)", TestDataHead(report))
                        ' Changes one reading, at cell 250 and 850 nm, from -7.81 to -7.91. If the
                        ' pattern stops matching Save Csv's line text, Replace leaves the copy
                        ' identical and the refusal assert fails.
                        File.WriteAllText(changed, File.ReadAllText(csv).Replace("250,,,,7456,,850,-7.81", "250,,,,7456,,850,-7.91"))
                        AddInStart.FileName(changed)
                        AddInStart.Click(app, "Load CSV Report...")
                        ' Keeps the first line of each box that starts with "The input file" and
                        ' expects exactly one: the refusal naming the changed copy. The wording
                        ' must match the box text as it stands.
                        Assert.Equal({"The input file " & changed & " cannot pass authentification check."}, AddInStart.Boxes.Select(Function(b) b.Split(ControlChars.Cr, ControlChars.Lf)(0)).Where(Function(b) b.StartsWith("The input file")))
                        Assert.Equal("Test Data (Data Is NOT Secure)", TestDataHead(report))
                    End Sub)
            End Using
        Finally
            ' Modes is set to {"chkMeterReading"} here, not to a value saved before the test.
            AddInStart.Modes = {"chkMeterReading"}
            ' Both answers are dropped, so neither carries over into later tests that share
            ' AddInStart.Answers.
            AddInStart.Answers.Remove("DialogForm")
            AddInStart.Answers.Remove("frmCsvLoad")
        End Try
    End Sub
End Class
