Imports System.IO
Imports System.Windows.Forms
Imports Microsoft.Office.Core
Imports Excel = Microsoft.Office.Interop.Excel
Imports MSForms = Microsoft.Vbe.Interop.Forms
Imports Xunit

' The Meter Reading, Data Logging and Meter Dump sheets of a new report, worked through their
' on-sheet controls and the Sollemex bar as a user does, on a meter stand-in.
Public Class MeterSheets
    ''' <summary>
    ''' A 7000-series meter: per-wavelength references and return loss, with current_wavelength
    ''' 1310. It has two memory records, a type 2 reading and a type 3 return-loss entry, which the
    ''' Meter Dump test reads at 608.
    ''' </summary>
    Private Const Meter7000 As String = "{""instrument_type"": 4, ""serial_number"": 7301, ""firmware"": 1050, ""return_loss_supported"": true, ""wavelengths"": [1310, 1550], ""current_wavelength"": 1310, ""power"": [-11.27, -15.83], ""reference"": [-4.2, -4.9], ""return_loss"": [40.55, 43.1], ""source_devices"": [1310, 1550], ""current_device"": 1, " &
        """memory"": [{""type"": 2, ""values"": [{""wavelength"": 1310, ""reading"": -14.06, ""reference"": -3.0}]}, {""type"": 3, ""values"": [{""wavelength"": 1550, ""return_loss"": 39.4, ""rl_offset"": 0.3}]}]}"
    ''' <summary>
    ''' A 2000-series meter: a single reference value, a clock, and one dated and tagged memory
    ''' reading that the Meter Dump test expects in E3 and H3.
    ''' </summary>
    Private Const Meter2000 As String = "{""instrument_type"": 1, ""serial_number"": 21717, ""firmware"": 2020, ""wavelengths"": [850, 1300], ""power"": [-19.8, -20.45], ""reference"": -9.5, ""clock"": ""2025-03-04 11:20:00"", " &
        """memory"": [{""type"": 2, ""date"": ""2025-03-03"", ""time"": ""10:15"", ""tag"": ""ODF 1"", ""values"": [{""wavelength"": 1300, ""reading"": -20.61, ""reference"": -9.5}]}]}"

    ' A new report with this work mode ticked, on its sheet.
    Private Shared Function Start(ByVal app As Excel.Application, ByVal mode As String, ByVal sheet As String) As Excel.Worksheet
        ' Modes is the shared field the startup-dialog answer ticks from. It must be set before
        ' NewReport, because opening the blank brings up that dialog. Every test here sets it back
        ' to chkMeterReading in Finally.
        AddInStart.Modes = {mode}
        Dim ws As Excel.Worksheet = AddInStart.NewReport(app).Worksheets(sheet)
        ws.Activate()
        Return ws
    End Function

    Private Shared Function Ctl(Of T)(ByVal ws As Excel.Worksheet, ByVal name As String) As T
        ' Takes the on-sheet control by its OLE object name and casts its Object to the MSForms
        ' type asked for. A wrong type makes the cast fail.
        Return CType(ws.OLEObjects(name).Object, T)
    End Function

    Private Shared Function Cells(ByVal ws As Excel.Worksheet, ByVal ParamArray names As String()) As String()
        ' Appending "" turns an empty cell into "", so an emptied cell such as J2 at 608 compares
        ' as "".
        Return names.Select(Function(n) CStr(ws.Range(n).Value & "")).ToArray()
    End Function

    ' Lets the meter's poll timer and the dialogs run until the condition holds.
    Private Shared Sub WaitUntil(ByVal condition As Func(Of Boolean))
        ' Allows 15 seconds. DoEvents pumps this thread's message loop, so the add-in's timers
        ' tick and its forms get answered. The final Assert turns a timeout into a failure instead
        ' of letting the test run on.
        Dim until As Date = Now.AddSeconds(15)
        While Not condition() AndAlso Now < until
            Application.DoEvents()
            Threading.Thread.Sleep(50)
        End While
        Assert.True(condition())
    End Sub

    <Fact>
    Public Sub MeterReadingButtonsChangeTheMeterAndTheDisplay()
        Using New MeterStandIn(Meter7000)
            Try
                AddInStart.WithAddIn(
                    Sub(app)
                        Dim ws = Start(app, "chkMeterReading", "Meter Reading")
                        ' Moves from the meter's current 1310 to the next wavelength, 1550, which
                        ' H3 shows.
                        Ctl(Of MSForms.SpinButton)(ws, "spbUpDown").RaiseSpinUp()
                        Assert.Equal("1550", CStr(ws.Range("H3").Value))
                        Dim entry = Ctl(Of MSForms.TextBox)(ws, "txtRefValue")
                        entry.Text = "abc"
                        ' "abc" is refused: E3 keeps −4.9, the meter's reference at 1550, and the
                        ' refusal box is recorded.
                        Ctl(Of MSForms.CommandButton)(ws, "cmdDefineRef").RaiseClick()
                        Assert.Equal("-4.9", CStr(ws.Range("E3").Value))
                        Assert.Contains("Type the reference as a number.", AddInStart.Boxes)
                        entry.Text = "-6.5"
                        Ctl(Of MSForms.CommandButton)(ws, "cmdDefineRef").RaiseClick()
                        Assert.Equal("-6.5", CStr(ws.Range("E3").Value))
                        ' Return loss is shown as the meter reads it, above the power meter's range.
                        Ctl(Of MSForms.CommandButton)(ws, "cmdReturnLoss").RaiseClick()
                        WaitUntil(Function() CStr(ws.Range("D4").Value) = "43.1")
                        Ctl(Of MSForms.CommandButton)(ws, "cmdHold").RaiseClick()
                        Assert.Equal("HOLD", CStr(ws.Range("G9").Value))
                        ' The meter is connected at this point, so cmdConnect disconnects it, as
                        ' D9 shows.
                        Ctl(Of MSForms.CommandButton)(ws, "cmdConnect").RaiseClick()
                        Assert.Equal("Not connected", CStr(ws.Range("D9").Value))
                    End Sub)
            Finally
                AddInStart.Modes = {"chkMeterReading"}
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub DataLoggingLogsByHandAndByTimerAndRestoresItsFile()
        Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".log")
        ' The save and open dialogs are given the log file.
        AddInStart.FileName(file)
        Using New MeterStandIn(Meter7000)
            Try
                AddInStart.WithAddIn(
                    Sub(app)
                        Dim ws = Start(app, "chkDataLogging", "Data Logging")
                        ' Relative mode shows the reference at 1310, which is −4.2.
                        Ctl(Of MSForms.CheckBox)(ws, "chkRelativeMode").Value = True
                        Assert.Equal("-4.2", CStr(ws.Range("F16").Value))
                        Ctl(Of MSForms.CommandButton)(ws, "cmdNewReading").RaiseClick()
                        ' A wavelength chosen with readings logged asks first.
                        Dim boxes = WelsaNixForms.Answer(DialogResult.Yes)
                        Ctl(Of MSForms.ComboBox)(ws, "cboWavelength").Text = "1550"
                        WelsaNixForms.Answer(DialogResult.OK)
                        Assert.Equal({"Change the wavelength? The readings logged so far stay."}, boxes)
                        Ctl(Of MSForms.CommandButton)(ws, "cmdNewReading").RaiseClick()
                        ' Readings are relative. At 1310, −11.27 − (−4.2) = −7.07, and at 1550,
                        ' −15.83 − (−4.9) = −10.93. F12 and F13 repeat them.
                        Assert.Equal({"-7.07", "-10.93", "-7.07", "-10.93"}, Cells(ws, "D21", "D22", "F12", "F13"))
                        ' The chart's first series covers exactly the two logged rows.
                        Assert.Equal("$D$21:$D$22", CType(ws.ChartObjects("DataLoggingChart1"), Excel.ChartObject).Chart.SeriesCollection(1).Values.Address)
                        Ctl(Of MSForms.CommandButton)(ws, "cmdUndo").RaiseClick()
                        Assert.Equal("1", CStr(ws.Range("C13").Value))

                        ' An auto log of three points by the timer, its bar item held while it runs.
                        ws.Range("C14").Value = 3
                        Ctl(Of MSForms.CommandButton)(ws, "cmdStartAutoLog").RaiseClick()
                        Assert.False(app.CommandBars("Sollemex").Controls(1).Enabled)
                        WaitUntil(Function() app.CommandBars("Sollemex").Controls(1).Enabled)
                        Assert.Equal("3", CStr(ws.Range("C13").Value))
                        ' The log file: eight lines of its details, then the three points.
                        Assert.Equal(3 + 8, IO.File.ReadAllLines(file).Length)
                        Ctl(Of MSForms.CommandButton)(ws, "cmdClearLog").RaiseClick()
                        AddInStart.Click(app, "Restore Log File")
                        ' Restore reads the same file back through the Open dialog. D23 is a third
                        ' −10.93 point at 1550.
                        Assert.Equal({"3", "-10.93"}, Cells(ws, "C13", "D23"))
                    End Sub)
            Finally
                ' Only DialogForm is removed, since FileName's answer is the only entry this test
                ' put into Answers.
                AddInStart.Answers.Remove("DialogForm")
                IO.File.Delete(file)
                AddInStart.Modes = {"chkMeterReading"}
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub MeterDumpReadsBothMemoryLayoutsAndClears()
        Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xlsx")
        Try
            AddInStart.WithAddIn(
                Sub(app)
                    Dim ws As Excel.Worksheet
                    Using New MeterStandIn(Meter2000)
                        ws = Start(app, "chkMeterDump", "Meter Dump")
                        AddInStart.Click(app, "Read Memory")
                        ' In the 2000 layout, J2 heads a "Nom" column and row 3 holds the tag and
                        ' reading of its one memory record.
                        Assert.Equal({"Nom", "ODF 1", "-20.61"}, Cells(ws, "J2", "E3", "H3"))
                        AddInStart.Click(app, "Disconnect")
                    End Using
                    ' The report is saved in the 2000 layout and opened again.
                    app.ActiveWorkbook.SaveAs(file)
                    app.ActiveWorkbook.Close()
                    Using New MeterStandIn(Meter7000)
                        ws = app.Workbooks.Open(file).Worksheets("Meter Dump")
                        ws.Activate()
                        ' The reopened report links the meter itself; the bar drops and takes it again.
                        AddInStart.Click(app, "Disconnect")
                        AddInStart.Click(app, "Connect")
                        AddInStart.Click(app, "Read Memory")
                        ' The 7000-series header row comes back, and the 2000 layout's column goes.
                        Assert.Equal({"Wavelength", "", "-14.06", "39.4"}, Cells(ws, "B2", "J2", "C3", "E4"))
                        AddInStart.Click(app, "Clear")
                        ' Clear leaves the header in A2 and empties the data rows.
                        Assert.Equal({"Slot", "", ""}, Cells(ws, "A2", "A3", "E4"))
                    End Using
                End Sub)
        Finally
            AddInStart.Modes = {"chkMeterReading"}
            IO.File.Delete(file)
        End Try
    End Sub
End Class
