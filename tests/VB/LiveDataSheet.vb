Imports System.IO
Imports System.Windows.Forms
Imports Excel = Microsoft.Office.Interop.Excel
Imports Xunit

' Live Data and Loss Testing as a user works them in the stand-in Excel: a new report, cells
' selected, edited and double-clicked, the bars' items clicked, the add-in's dialogs answered.
Public Class LiveDataSheet
    Private Const Meter As String = "{""instrument_type"": 4, ""serial_number"": 7123, ""firmware"": 1040, ""wavelengths"": [1310, 1550], ""power"": [-11.2, -12.6], ""reference"": [-3.1, -3.4], ""source_devices"": [1310, 1550], ""current_device"": 1}"

    ' The cells' numbers, to two places.
    Private Shared Function Nums(ByVal ws As Excel.Worksheet, ParamArray cells As String()) As Double()
        ' Rounds each cell to two places so that sums compare exactly. For example, a difference
        ' that comes out as 8.0999999 is compared as 8.1, and the expected arrays can hold plain
        ' literals.
        Return cells.Select(Function(a) Math.Round(CDbl(ws.Range(a).Value), 2)).ToArray()
    End Function

    <Fact>
    Public Sub SelectingACellCapturesTheReadingAndAnEditUnsecuresTheData()
        Try
            ' Clicks OK without ticking chkProtectManualEntry, so Manual Entry leaves the sheet
            ' unprotected and L32 can be written at 352.
            AddInStart.Answers("frmManualEntry") = Sub(f) AddInStart.Ctl(Of Button)(f, "cmdOK").PerformClick()
            Using New MeterStandIn(Meter)
                AddInStart.WithAddIn(
                    Sub(app)
                        Dim ws As Excel.Worksheet = AddInStart.NewReport(app).Worksheets("Live Data")
                        ws.Activate()
                        ' The meter is at A: its power and the B-to-A reference, at each fibre's wavelength.
                        ws.Range("L32").Select()
                        ' Each selection captures one row at that row's wavelength: L32 takes the
                        ' first pair from the meter string and L33 the second. M32 is K32 − L32,
                        ' so −3.1 − (−11.2) = 8.1.
                        ws.Range("L33").Select()
                        Assert.Equal({-3.1, -11.2, 8.1, -3.4, -12.6}, Nums(ws, "K32", "L32", "M32", "K33", "L33"))
                        Assert.Equal({"Meter", "Two-way", "Two-way"}, {CStr(ws.Range("Q14").Value), CStr(ws.Range("R15").Value), CStr(ws.Range("H16").Value)})
                        ' Secure data locks the results until Manual Entry, left unprotected, opens them to the user.
                        Assert.True(CBool(ws.Range("L32").Locked))
                        ' Click looks the caption up in every visible bar and menu, ignoring "&".
                        ' It fails the test with a list of the captions it found if there is none.
                        AddInStart.Click(app, "Manual Entry")
                        Assert.False(CBool(ws.Range("L32").Locked))
                        ' The write goes through the add-in's change handling. The box it shows is
                        ' collected in Boxes, which is filled by the answer Connect installed, and
                        ' the title in A28 changes.
                        ws.Range("L32").Value = -10
                        Assert.Contains("A manual input in cell L32 is detected. This workbook will be set as NOT secure.", AddInStart.Boxes)
                        Assert.Equal("Test Data (Data Is NOT Secure)", CStr(ws.Range("A28").Value))
                    End Sub)
            End Using
        Finally
            ' Answers is a shared dictionary that every later test reads. Clearing it here keeps
            ' this test's answer from clicking another test's frmManualEntry.
            AddInStart.Answers.Clear()
        End Try
    End Sub

    <Fact>
    Public Sub TheBarSavesLoadsAndProtectsManualEntry()
        Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".csv")
        ' Set from inside the frmManualEntry answer. It shows that the Manual Entry click really
        ' brought up that form, which the lock check alone could not tell.
        Dim manualEntry As Boolean
        Try
            ' One DialogForm answer serves both dialogs: it types this path and presses Save or
            ' Open. So the Save at 385 and the Load at 389 use the same file.
            AddInStart.FileName(file)
            AddInStart.Answers("frmCsvLoad") = Sub(f) AddInStart.Ctl(Of Button)(f, "cmdOK").PerformClick()
            AddInStart.Answers("frmManualEntry") = Sub(f)
                                                        manualEntry = True
                                                        ' With protection ticked, Manual Entry keeps the
                                                        ' results locked, which is checked at 393. Compare
                                                        ' this with the unprotected run in the previous
                                                        ' test.
                                                        AddInStart.Ctl(Of CheckBox)(f, "chkProtectManualEntry").CheckState = CheckState.Checked
                                                        AddInStart.Ctl(Of Button)(f, "cmdOK").PerformClick()
                                                    End Sub
            ' Any step that shows the security form gets this password and OK. Without an answer
            ' here, the form would stay open and block the clicks.
            AddInStart.Answers("frmSecurity") = Sub(f)
                                                     AddInStart.Ctl(Of TextBox)(f, "txtPassword").Text = "fibre"
                                                     AddInStart.Ctl(Of Button)(f, "cmdOK").PerformClick()
                                                 End Sub
            Using New MeterStandIn(Meter)
                AddInStart.WithAddIn(
                    Sub(app)
                        Dim ws As Excel.Worksheet = AddInStart.NewReport(app).Worksheets("Live Data")
                        ws.Activate()
                        ' Emptied after the report is set up, so the Assert.Empty at 394 covers
                        ' only the save, clear, load and Manual Entry steps.
                        AddInStart.Boxes.Clear()
                        ' Captures the meter reading into row 32, so the saved CSV has data to
                        ' bring back.
                        ws.Range("L32").Select()
                        AddInStart.Click(app, "Save CSV Report...")
                        ' Empties L32 first, so the numbers checked at 390 can come only from the
                        ' file just loaded.
                        AddInStart.Click(app, "Clear Test Data")
                        Assert.Null(ws.Range("L32").Value)
                        ' The add-in's own report is read, checked and filled back.
                        AddInStart.Click(app, "Load CSV Report...")
                        Assert.Equal({-3.1, -11.2}, Nums(ws, "K32", "L32"))
                        AddInStart.Click(app, "Manual Entry")
                        Assert.True(manualEntry)
                        Assert.True(CBool(ws.Range("L32").Locked))
                        ' No box at all means the add-in's own CSV passed its check. The
                        ' hand-written file in the next test does not.
                        Assert.Empty(AddInStart.Boxes)
                    End Sub)
            End Using
        Finally
            AddInStart.Answers.Clear()
            IO.File.Delete(file)
        End Try
    End Sub

    ' A Save Csv file of a 7000-series meter, written by the test in LanraRia's layout: the checker and the fillers know it by the type the reader gives it.
    <Fact>
    Public Sub A7000MetersSaveCsvLoadsBothEnds()
        Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".csv")
        ' The single data row gives the local and remote power of both wavelengths. Pwr1 −7.62
        ' goes to L32 and RemPwr1 −7.7 to I32. Pwr2 −8.04 and RemPwr2 −8.21 go to L33 and I33. Mem
        ' 2 goes to U32.
        IO.File.WriteAllLines(file, {"Save csv output from KI Meter. SN: 7123     Time in 24h format.  Wavelengths in nm.  Optical Power values in dBm.", "",
            "Mem, Date, Time, ID_Tag, RemSN, Length, Wl1, Pwr1, Ref1, Orl1, RemPwr1, RemRef1, RemOrl1, Wl2, Pwr2, Ref2, Orl2, RemPwr2, RemRef2, RemOrl2",
            "2,,,,7456,,1310,-7.62,-5.05,42.1,-7.7,-5.2,41.85,1550,-8.04,-5.4,44.5,-8.21,-5.6,43.9"})
        Try
            AddInStart.FileName(file)
            ' Accepts the load options as offered. The file's path itself comes from the
            ' DialogForm answer set just above.
            AddInStart.Answers("frmCsvLoad") = Sub(f) AddInStart.Ctl(Of Button)(f, "cmdOK").PerformClick()
            Using New MeterStandIn(Meter)
                AddInStart.WithAddIn(
                    Sub(app)
                        Dim ws As Excel.Worksheet = AddInStart.NewReport(app).Worksheets("Live Data")
                        ws.Activate()
                        AddInStart.Click(app, "Load CSV Report...")
                        ' The file carries no authenticity trailer: the add-in says so and loads it unsecured.
                        Assert.Contains(AddInStart.Boxes, Function(b) b.Contains("cannot pass authentification check"))
                        Assert.Equal({-7.62, -7.7, -8.04, -8.21}, Nums(ws, "L32", "I32", "L33", "I33"))
                        Assert.Equal("2", CStr(ws.Range("U32").Value))
                    End Sub)
            End Using
        Finally
            AddInStart.Answers.Clear()
            IO.File.Delete(file)
        End Try
    End Sub

    <Fact>
    Public Sub LossTestingsWavelengthChoiceOpensOnceAndItsFilledCellsWarn()
        Dim shown As Integer
        Try
            AddInStart.Answers("frmSelectWL") = Sub(f)
                                                     shown += 1
                                                     ' The user swaps the two wavelengths; a dialog opened again is cancelled.
                                                     If shown > 1 Then AddInStart.Ctl(Of Button)(f, "cmdCancel").PerformClick() : Return
                                                     ' With the meter's wavelengths 1310 and 1550, index
                                                     ' 1 is 1550 and index 0 is 1310. So R17 reads 1550
                                                     ' and AB17 reads 1310 at 456, which is the swap.
                                                     AddInStart.Ctl(Of ComboBox)(f, "cboWavelength1").SelectedIndex = 1
                                                     AddInStart.Ctl(Of ComboBox)(f, "cboWavelength2").SelectedIndex = 0
                                                     AddInStart.Ctl(Of Button)(f, "cmdOK").PerformClick()
                                                 End Sub
            Using New MeterStandIn(Meter)
                AddInStart.WithAddIn(
                    Sub(app)
                        Dim report As Excel.Workbook = AddInStart.NewReport(app)
                        ' Loss Testing takes the job details Live Data leaves with.
                        report.Worksheets("Live Data").Activate()
                        ' Written while Live Data is active. D4 on Loss Testing is checked only
                        ' after the switch to that sheet.
                        report.Worksheets("Live Data").Range("B4").Value = "J-17"
                        Dim ws As Excel.Worksheet = report.Worksheets("Loss Testing")
                        ws.Activate()
                        ' Cleared after the sheet switch, so the Empty at 457 and the exact list
                        ' at 459 see only the double-click and the K30 write.
                        AddInStart.Boxes.Clear()
                        Assert.Equal("J-17", CStr(ws.Range("D4").Value))
                        Assert.True(CType(ws, Excel.WorksheetClass).RaiseBeforeDoubleClick(ws.Range("R17")))
                        Assert.Equal(1, shown)
                        Assert.Equal({1550.0, 1310.0}, Nums(ws, "R17", "AB17"))
                        Assert.Empty(AddInStart.Boxes)
                        ' K30 is one of the cells the program fills. Writing 1 there must raise
                        ' exactly the one warning, which is why Equal is used and not Contains.
                        ws.Range("K30").Value = 1
                        Assert.Equal({"These cells are filled in by the program. Change them from the Live Data sheet."}, AddInStart.Boxes)
                    End Sub)
            End Using
        Finally
            AddInStart.Answers.Clear()
        End Try
    End Sub
End Class
