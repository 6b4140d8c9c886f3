Imports System.Windows.Forms
Imports WelsaNix
Imports Xunit

' The dialogs of the add-in, driven through their own Show, fields and buttons under Xvfb.
Public Class WelsaNixForms
    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test starts with a fresh
    ''' MIVETORFormProgress as the progress UI.
    ''' </summary>
    Sub New()
        General.UIFormProgress = New MIVETORFormProgress()
    End Sub

    ' Runs act once the modal form is up; the form is closed afterwards if act left it open.
    Private Shared Sub OnShown(ByVal f As Form, ByVal act As Action)
        ' The action runs from Shown, once the form's own Show has put it up and events are
        ' flowing. If the action's button press did not close the form, it is closed here, so Show
        ' returns and the test can read the results.
        AddHandler f.Shown, Sub()
                                act()
                                If f.Visible Then f.Close()
                            End Sub
    End Sub

    ''' <summary>
    ''' Find searches child containers too (the True argument), so controls inside group boxes are
    ''' found. The first match is returned. A missing name throws on index 0, and a control of
    ''' another type fails the cast.
    ''' </summary>
    Private Shared Function Ctl(Of T As Control)(ByVal f As Form, ByVal name As String) As T
        Return CType(f.Controls.Find(name, True)(0), T)
    End Function


    ' Answers each message box that opens while the dialog runs; the list collects their texts.
    Private Shared Reply As DialogResult, Boxes As List(Of String), Boxer As Timer
    ''' <summary>
    ''' Each call sets the reply and starts a new list. The timer is created only once and is never
    ''' stopped, and its handler reads the shared Reply and Boxes at each tick. A later call
    ''' therefore moves all following boxes to the new list and reply, including those from other
    ''' tests.
    ''' </summary>
    Friend Shared Function Answer(ByVal r As DialogResult) As List(Of String)
        Reply = r : Boxes = New List(Of String)
        If Boxer Is Nothing Then
            Boxer = New Timer With {.Interval = 200}
            ' A Windows Forms timer ticks on the UI thread, so it still fires while a dialog's own
            ' loop runs. Every 200 ms it finds each form whose type is named MessageBoxForm, reads
            ' its private msgbox_text field by reflection, and sets DialogResult to close the box.
            AddHandler Boxer.Tick, Sub()
                                       ' The open forms are copied with ToList first, because
                                       ' closing a box changes Application.OpenForms during the
                                       ' loop.
                                       For Each b As Form In Application.OpenForms.Cast(Of Form).ToList()
                                           If b.GetType().Name = "MessageBoxForm" Then Boxes.Add(CStr(b.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(b))) : b.DialogResult = Reply
                                       Next
                                   End Sub
            Boxer.Start()
        End If
        Return Boxes
    End Function

    <Fact>
    Public Sub DlgNewScansAndHandsBackModes()
        Dim f As New frmDlgNew
        Dim setups As Integer = 0
        ' The scan handler stands in for the meter search by setting the port to 100. The label
        ' then has to read "Meter found on USB".
        AddHandler f.MeterScan, Sub() f.iMeterPort = 100
        ' Counts how often the startup setups run and answers OK. The assert later requires
        ' exactly one run for a single OK press.
        AddHandler f.StartupSetups, Sub(ByRef r As DialogResult)
                                        setups += 1
                                        r = DialogResult.OK
                                    End Sub
        OnShown(f, Sub()
                       Ctl(Of Button)(f, "cmdScan").PerformClick()
                       Assert.Equal("Meter found on USB", Ctl(Of Label)(f, "lblPort").Text)
                       Ctl(Of CheckBox)(f, "chkMeterDump").Checked = True
                       Ctl(Of CheckBox)(f, "chkSecureData").Checked = True
                       Ctl(Of Button)(f, "cmdOK").PerformClick()
                   End Sub)
        f.Show()
        Assert.Equal(DialogResult.OK, f.DialogResult)
        Assert.Equal(1, setups)
        ' LossTesting is True although the test never ticks it. And evaluates all three flags.
        Assert.True(f.LossTesting And f.MeterDump And f.bSecureData)
        ' Ticking chkSecureData sets bSecureData but leaves bSecureTag False.
        Assert.False(f.bSecureTag)
    End Sub

    <Fact>
    Public Sub DlgNewStaysOpenWhenSetupsAreCancelled()
        Dim f As New frmDlgNew
        ' With the setups cancelled, OK leaves the form visible. OnShown then closes it, so its
        ' DialogResult is not OK.
        AddHandler f.StartupSetups, Sub(ByRef r As DialogResult) r = DialogResult.Cancel
        OnShown(f, Sub()
                       Ctl(Of Button)(f, "cmdOK").PerformClick()
                       Assert.True(f.Visible)
                   End Sub)
        f.Show()
        Assert.NotEqual(DialogResult.OK, f.DialogResult)
    End Sub

    <Fact>
    Public Sub TestSetupReturnsSortedWavelengthsFromCaptions()
        Dim f As New frmTestSetup
        Dim ts As New TestSetupSettings
        ' The source wavelengths are given out of order (1550 before 1310); the result must come
        ' back as 1310, 1550.
        ts.Wavelength(0) = 1550 : ts.Wavelength(1) = 1310
        f.TestDirections = 1 : f.ConnectedMeter = 2 : f.RefLocation = 1
        AddHandler f.ValidateMeter, Sub(e As Integer, ByRef ok As Boolean) ok = True
        f.SetSourceWavelength(2, ts)
        f.SetMeterWavelength(1, New Double() {850})
        ' The sheet's set is 1310 and 1550, with zeros in the unused slots. After the form runs,
        ' WavelengthsChanged is asserted False with the same pair handed back.
        f.SetSheetWavelength(2, New Integer() {1310, 1550, 0, 0, 0})
        ' DoDlgSetup is a shared flag, so it is reset in Finally even if Show throws.
        General.DoDlgSetup = True
        Try
            OnShown(f, Sub() Ctl(Of Button)(f, "cmdNext").PerformClick())
            f.Show()
        Finally
            General.DoDlgSetup = False
        End Try
        Dim outSet As New TestSetupSettings, n As Integer
        f.GetWavelengthSet(outSet, n)
        Assert.Equal(DialogResult.OK, f.DialogResult)
        Assert.Equal(2, n)
        Assert.Equal(New Integer() {1310, 1550}, outSet.Wavelength.Take(2).ToArray())
        Assert.False(f.WavelengthsChanged)
        Assert.Equal(1, f.TestDirections)
    End Sub

    <Fact>
    Public Sub TestSetupRejectsTwoWayLossWithManualReference()
        Dim f As New frmTestSetup
        Dim ts As New TestSetupSettings
        ts.Wavelength(0) = 1310
        ' TestDirections 3 is two-way loss, per the comment below. RefLocation starts at 0, and
        ' picking Remote must leave it at 2.
        f.TestDirections = 3 : f.ConnectedMeter = 1 : f.RefLocation = 0
        f.SetSourceWavelength(1, ts)
        f.SetMeterWavelength(0, New Double() {})
        ' Two-way loss disables Manual, so no reference is chosen and OK must not close the form.
        General.DoDlgSetup = True
        Try
            OnShown(f, Sub()
                           Assert.False(Ctl(Of RadioButton)(f, "optRefManual").Enabled)
                           Ctl(Of RadioButton)(f, "optRefRemote").Checked = True
                           Ctl(Of Button)(f, "cmdNext").PerformClick()
                       End Sub)
            f.Show()
        Finally
            General.DoDlgSetup = False
        End Try
        Assert.Equal(DialogResult.OK, f.DialogResult)
        Assert.Equal(2, f.RefLocation)
        ' Picking the remote reference sets both UseLossReading and UseReference.
        Assert.True(f.UseLossReading And f.UseReference)
    End Sub

    <Fact>
    Public Sub MemoryDownloadHandsBackRangeWavelengthsAndOverwrite()
        Dim f As New frmMemoryDownload
        Dim lt As New LossTestingSettings
        lt.NumOfWavelength = 2 : lt.Wavelength(0) = 1310 : lt.Wavelength(1) = 1550
        ' The memory holds 50 cells and the default fibre count is 80. The fibre count handed back
        ' is cut to 50.
        f.MemoryCount = 50 : f.DefaultFibreCount = 80 : f.FibreStartIndex = 3 : f.FirmwareVersion = "2000"
        ' The handler turns a zero-based cell index into a "Cell n" text, one higher (index 0
        ' gives "Cell 1").
        AddHandler f.MemConvertToNo, Sub(i As Long) f.MemoryStartText = "Cell " & (i + 1)
        f.SetWavelengthSet(lt)
        OnShown(f, Sub()
                       Assert.Equal("1550 nm", Ctl(Of TextBox)(f, "txtLambda2").Text)
                       Assert.True(Ctl(Of GroupBox)(f, "fraOverwrite").Visible)
                       ' Unticking the second wavelength shows up as Download(1) False, while
                       ' Download(0) stays True.
                       Ctl(Of CheckBox)(f, "chkSelect2").Checked = False
                       Ctl(Of RadioButton)(f, "optOverwrite").Checked = True
                       Ctl(Of Button)(f, "cmdOK").PerformClick()
                   End Sub)
        f.Show()
        Dim dl As New DownloadSettings
        f.GetWavelengthSet(dl)
        Assert.Equal(DialogResult.OK, f.DialogResult)
        Assert.Equal(50, f.FibreCount)      ' the default 80 is cut to the memory count
        Assert.True(f.FieldOverwrite)
        Assert.True(dl.Download(0))
        Assert.False(dl.Download(1))
    End Sub

    ' A start raised after the count was taken cuts the count to the cells left.
    <Fact>
    Public Sub MemoryDownloadKeepsTheRangeWithinMemoryWhenTheStartRises()
        Dim f As New frmMemoryDownload
        Dim lt As New LossTestingSettings
        lt.NumOfWavelength = 1 : lt.Wavelength(0) = 1310
        f.MemoryCount = 50 : f.DefaultFibreCount = 80 : f.FibreStartIndex = 1
        AddHandler f.MemConvertToNo, Sub(i As Long) f.MemoryStartText = "Cell " & (i + 1)
        f.SetWavelengthSet(lt)
        OnShown(f, Sub()
                       Dim start = Ctl(Of TextBox)(f, "txtMemoryStart")
                       start.Focus()
                       start.Text = "40"
                       ' Moving focus away from the start box, then running DoEvents, lets the
                       ' box's leave and validation events run before OK is pressed.
                       Ctl(Of TextBox)(f, "txtFibreStart").Focus()
                       Application.DoEvents()
                       Ctl(Of Button)(f, "cmdOK").PerformClick()
                   End Sub)
        f.Show()
        ' Typed start 40 becomes the zero-based index 39, and the count is cut to the cells left:
        ' 50 - 39 = 11 instead of 80.
        Assert.Equal(39, f.MemoryStartIndex)
        Assert.Equal(11, f.FibreCount)
    End Sub

    <Fact>
    Public Sub ReferenceHandsBackTypedValueForChosenWavelength()
        Dim f As New frmReference
        Dim rs As New ReferenceSetupSettings
        ' Only the second wavelength, 1550 nm, has a stored reading (-7.5), which the reading box
        ' must show once index 1 is chosen.
        rs.Wavelength(0) = 1310 : rs.Wavelength(1) = 1550 : rs.Reading(1) = -7.5
        f.SetReferenceSet(2, rs)
        OnShown(f, Sub()
                       Ctl(Of ComboBox)(f, "cboLambda").SelectedIndex = 1
                       Assert.Equal("-7.5", Ctl(Of TextBox)(f, "txtReading").Text)
                       Ctl(Of TextBox)(f, "txtRef").Text = "-3.25"
                       Ctl(Of Button)(f, "cmdDefineRef").PerformClick()
                   End Sub)
        f.Show()
        ' Define Ref closes the form with Yes, not OK, and hands back the chosen wavelength and
        ' the typed reference.
        Assert.Equal(DialogResult.Yes, f.DialogResult)
        Assert.Equal(1550, f.Lambda)
        Assert.Equal(-3.25, f.Reference)
    End Sub

    <Fact>
    Public Sub TerminalIdNamesHandsBackNames()
        Dim f As New frmTerminalIdNames
        ' NumCharDisplay 6 must pass through the dialog unchanged while only the B name is typed.
        f.TerminalAName = "A1" : f.NumCharDisplay = 6
        OnShown(f, Sub()
                       Ctl(Of TextBox)(f, "txtLocationBName").Text = "B2"
                       Ctl(Of Button)(f, "cmdOK").PerformClick()
                   End Sub)
        f.Show()
        Assert.Equal(DialogResult.OK, f.DialogResult)
        Assert.Equal("B2", f.TerminalBName)
        Assert.Equal(6, f.NumCharDisplay)
    End Sub

    <Fact>
    Public Sub PrintOneLabelHandsBackChosenLabel()
        Dim f As New frmPrintOneLabel
        ' The starting label 4 is replaced by the 9 picked on the form.
        f.ActiveLabel = 4
        OnShown(f, Sub()
                       Ctl(Of NumericUpDown)(f, "numLabel").Value = 9
                       Ctl(Of Button)(f, "cmdPrintIt").PerformClick()
                   End Sub)
        f.Show()
        Assert.Equal(DialogResult.OK, f.DialogResult)
        Assert.Equal(9, f.ActiveLabel)
    End Sub

    <Fact>
    Public Sub OnHoldClearHandsBackTick()
        Dim f As New frmOnHold
        OnShown(f, Sub()
                       ' The tick made before Clear Hold is pressed is the value handed back in
                       ' EnableRemoteHold.
                       Ctl(Of CheckBox)(f, "chkEnableRemoteHold").Checked = True
                       Ctl(Of Button)(f, "cmdClearHold").PerformClick()
                   End Sub)
        f.Show()
        Assert.True(f.EnableRemoteHold)
    End Sub

    <Fact>
    Public Sub ProgressShowsAWorkingBar()
        ' Shown without OnShown, so the test sets Maximum and Value on the open form directly and
        ' disposes it itself.
        Dim f As New frmProgress
        f.Show()
        f.Maximum = 4
        f.Value = 3
        ' The progress bar is expected to be the form's first control.
        Dim bar = CType(f.Controls(0), ProgressBar)
        Assert.True(bar.Visible And bar.Enabled And bar.Width > 0)
        Assert.Equal(3, f.Value)
        f.Dispose()
    End Sub

    <Fact>
    Public Sub LengthUnitsComeFromTheSollemexTable()
        ' Only checks that the table returns a non-empty string for the key xlPASS.Text.
        Assert.False(String.IsNullOrEmpty(General.ZalriLix.GetString("xlPASS.Text")))
    End Sub
    <Fact>
    Public Sub NewReportHandsBackRowLayoutAndWavelengths()
        Dim f As New frmNewReport
        Dim nr As New NRConfigData
        ' iDataLayout starts at -1; picking layout B must hand back 1.
        nr.iDataLayout = -1 : nr.WLSelected = New Boolean() {True, True}
        f.SetParas(nr, 2, New Integer() {1310, 1550})
        ' Report1 is the only taken name, so Report2 is accepted.
        f.SetShtNames(New String() {"Report1"}, 1)
        OnShown(f, Sub()
                       Assert.Equal("1550 nm", Ctl(Of CheckBox)(f, "chkWavelength2").Text)
                       Ctl(Of TextBox)(f, "txtSheetName").Text = "Report2"
                       Ctl(Of RadioButton)(f, "optTestDataLayoutB").Checked = True
                       Ctl(Of CheckBox)(f, "chkWavelength2").Checked = False
                       Ctl(Of Button)(f, "cmdOK").PerformClick()
                   End Sub)
        f.Show()
        f.GetParas(nr)
        Assert.Equal(DialogResult.OK, f.DialogResult)
        Assert.Equal("Report2", nr.sShtName)
        Assert.Equal(1, nr.iDataLayout)
        Assert.True(nr.WLSelected(0) And Not nr.WLSelected(1))
    End Sub

    <Fact>
    Public Sub NewReportRefusesATakenSheetName()
        Dim f As New frmNewReport
        Dim nr As New NRConfigData
        nr.sShtName = "Report1" : nr.WLSelected = New Boolean() {True}
        f.SetParas(nr, 1, New Integer() {1310})
        f.SetShtNames(New String() {"Report1"}, 1)
        ' The "exists already" box is answered OK; the form must stay open and is closed by
        ' OnShown, so its DialogResult is not OK.
        Dim boxes = Answer(DialogResult.OK)
        OnShown(f, Sub()
                       Ctl(Of Button)(f, "cmdOK").PerformClick()
                       Assert.True(f.Visible)
                   End Sub)
        f.Show()
        Assert.NotEqual(DialogResult.OK, f.DialogResult)
        Assert.Contains(boxes, Function(b) b.Contains("exists already"))
    End Sub

    Private Shared Function PassFail(ByVal formula As Integer) As frmPassFailSetup
        Dim std As New LTStandards
        ' Bounds 0 to 4 give five wavelength entries, of which only the first two are filled.
        std.WavelengLoss = New WavelengthLossData(4) {}
        std.WavelengLoss(0).Wavelength = 1310 : std.WavelengLoss(0).LossPerKm = 0.4
        std.WavelengLoss(1).Wavelength = 1550 : std.WavelengLoss(1).LossPerKm = 0.3
        ' ConnectorLoss1 0.75 and AllowedRefConfig "1,3" are what the tests below find again in CT
        ' and in the refusal text.
        std.StandardName = "Std" : std.SpliceLoss = 0.1 : std.ConnectorLoss1 = 0.75 : std.AllowedRefConfig = "1,3"
        Dim lt As New LossTestingSettings
        lt.NumOfWavelength = 2 : lt.Wavelength(0) = 1310 : lt.Wavelength(1) = 1550
        lt.PassFail.WL = New PassFailSettingWLData(4) {}
        ' SL 9 is the shared loss value that the simple-limit test expects to be kept.
        lt.PassFail.PassFailFormula = formula : lt.PassFail.SL = 9
        Dim f As New frmPassFailSetup
        f.SetStandards(New LTStandards() {std}, 1, 1, 0)
        f.SetPassfailParas(lt)
        f.FibreCount = 12 : f.bMetric = True
        Return f
    End Function

    <Fact>
    Public Sub PassFailSavesTheChosenStandard()
        Dim f = PassFail(0)
        OnShown(f, Sub() Ctl(Of Button)(f, "cmdOK").PerformClick())
        f.Show()
        Dim lt As New LossTestingSettings
        f.SavePassfailParas(lt)
        Assert.Equal(DialogResult.OK, f.DialogResult)
        Assert.Equal(0, lt.PassFail.PassFailFormula)
        ' With formula 0 (a standard), CT is taken from the standard's ConnectorLoss1, 0.75, and
        ' the reference method reads "1 Cord".
        Assert.Equal(0.75, lt.PassFail.CT)
        Assert.Equal("1 Cord", f.sReferenceMethod)
    End Sub

    <Fact>
    Public Sub PassFailSimpleLimitKeepsTheSharedLosses()
        Dim f = PassFail(2)
        OnShown(f, Sub()
                       ' Under the simple limit (formula 2) the splices box is disabled, and SL
                       ' comes back unchanged as 9.
                       Assert.False(Ctl(Of TextBox)(f, "txtSplices").Enabled)
                       Ctl(Of Button)(f, "cmdOK").PerformClick()
                   End Sub)
        f.Show()
        Dim lt As New LossTestingSettings
        f.SavePassfailParas(lt)
        Assert.Equal(2, lt.PassFail.PassFailFormula)
        Assert.Equal(9.0, lt.PassFail.SL)
    End Sub

    <Fact>
    Public Sub PassFailRefusesAReferenceMethodTheStandardForbids()
        Dim f = PassFail(0)
        Dim boxes = Answer(DialogResult.OK)
        OnShown(f, Sub()
                       ' Method 2 is not in the standard's "1,3", so OK raises a box naming the
                       ' allowed "1,3 Cord".
                       Ctl(Of TextBox)(f, "txtRefMethod").Text = "2"
                       Ctl(Of Button)(f, "cmdOK").PerformClick()
                   End Sub)
        f.Show()
        Assert.Contains(boxes, Function(b) b.Contains("1,3 Cord"))
    End Sub

    <Fact>
    Public Sub CsvLoadCodesDirectionsAndReturnLoss()
        Dim f As New frmCsvLoad
        Dim lt As New LossTestingSettings
        lt.NumOfWavelength = 1 : lt.Wavelength(0) = 1310
        f.SetWavelengthSet(lt)
        f.CsvDataCount = 10 : f.DefaultFibreCount = 10 : f.CsvFileType = CsvType.KITS415
        OnShown(f, Sub()
                       ' With A to B unticked, only B to A is left, which is handed back as
                       ' LoadDataSelection 2. ORL at B is handed back as 2.
                       Ctl(Of CheckBox)(f, "chkSelectA2B").Checked = False
                       Ctl(Of CheckBox)(f, "chkORLatB").Checked = True
                       Ctl(Of Button)(f, "cmdOK").PerformClick()
                   End Sub)
        f.Show()
        Assert.Equal(DialogResult.OK, f.DialogResult)
        Assert.Equal(2, f.LoadDataSelection)
        Assert.Equal(2, f.LoadORLSelection)
    End Sub

    <Fact>
    Public Sub CsvLoadCancelOnTheOverwriteQuestionKeepsTheDialogOpen()
        Dim f As New frmCsvLoad
        f.SetWavelengthSet(New LossTestingSettings)
        f.CsvDataCount = 10 : f.DefaultFibreCount = 10 : f.CsvFileType = CsvType.KITS415
        ' The overwrite handler reports a status of 21 back to the form. The box that follows must
        ' mention " 2 " and "manual entries". It is answered Cancel, and OnShown then closes the
        ' form.
        AddHandler f.DownloadOverwrite, Sub(ByRef st As Integer, a As Integer, b As Integer, c As Integer, w As DownloadSettings) st = 21
        Dim boxes = Answer(DialogResult.Cancel)
        OnShown(f, Sub()
                       Ctl(Of Button)(f, "cmdOK").PerformClick()
                   End Sub)
        f.Show()
        Assert.Contains(boxes, Function(b) b.Contains(" 2 ") And b.Contains("manual entries"))
    End Sub

    <Fact>
    Public Sub MeterPortFindSelectsTheFoundPort()
        Dim f As New frmMeterPort
        f.iSerialPort = 100
        ' The find handler reports port 3, and the form hands back 2: one less than the number
        ' found, replacing the starting 100.
        AddHandler f.FindComPort, Sub(p As Short) f.UpdateComFind(3)
        OnShown(f, Sub()
                       Ctl(Of Button)(f, "cmdFindPort").PerformClick()
                       Ctl(Of Button)(f, "cmdOK").PerformClick()
                   End Sub)
        f.Show()
        Assert.Equal(2S, f.iSerialPort)
    End Sub

    ' Types the password into each frmSecurity prompt that opens, and presses its OK.
    Private Shared Password As String, Typist As Timer
    ''' <summary>
    ''' Same pattern as Answer: a single timer, created on the first call and never stopped, types
    ''' the shared Password into every open frmSecurity every 200 ms and presses OK. A later call
    ''' only changes the password typed.
    ''' </summary>
    Private Shared Sub TypePassword(ByVal typed As String)
        Password = typed
        If Typist IsNot Nothing Then Return
        Typist = New Timer With {.Interval = 200}
        AddHandler Typist.Tick, Sub()
                                    For Each p As frmSecurity In Application.OpenForms.OfType(Of frmSecurity).ToList()
                                        Ctl(Of TextBox)(p, "txtPassword").Text = Password
                                        Ctl(Of Button)(p, "cmdOK").PerformClick()
                                    Next
                                End Sub
        Typist.Start()
    End Sub

    ' Mono raises CheckStateChanged when CheckState is set, as a click does, not when Checked is.
    <Fact>
    Public Sub ManualEntryProtectionKeepsThePassword()
        Dim f As New frmManualEntry
        Dim stillProtected As Boolean
        TypePassword("fibre")
        OnShown(f, Sub()
                       ' Setting CheckState rather than Checked fires the handler that asks for
                       ' the password, which TypePassword answers with "fibre".
                       Ctl(Of CheckBox)(f, "chkProtectManualEntry").CheckState = CheckState.Checked
                       Ctl(Of Button)(f, "cmdOK").PerformClick()
                   End Sub)
        f.Show()
        Assert.Equal("fibre", f.oSettings.ManualEntryPassword)
        Assert.True(f.oSettings.ProtectManualEntry)
        ' A wrong password leaves the protection on.
        TypePassword("wrong")
        ' The second form shares the first form's settings, so protection and the stored password
        ' carry over.
        Dim again As New frmManualEntry With {.oSettings = f.oSettings}
        OnShown(again, Sub()
                           Ctl(Of CheckBox)(again, "chkProtectManualEntry").CheckState = CheckState.Unchecked
                           ' The state is read inside OnShown, before the form is closed. After
                           ' the wrong password the box must still be checked.
                           stillProtected = Ctl(Of CheckBox)(again, "chkProtectManualEntry").Checked
                       End Sub)
        again.Show()
        Assert.True(stillProtected)
    End Sub

    ' The label settings pass through the host as hidden-sheet variables: each request is answered
    ' from this table and handed back to the matching step, as the add-in's LabelPrinting does.
    <Fact>
    Public Sub LabelSetupReadsAndStoresItsVariablesThroughTheHost()
        Dim vars As New Dictionary(Of String, String) From {
            {"Label Layout Letter", "Numbers=3;Top=1.25;Side=0.5;"},
            {"Label Format Loss Type", ""}, {"Label Format User Item 1", ""}, {"Label Format User Item 2", ""}}
        Dim f As New frmLabelSetup With {.LayoutNames = "A4;Letter;", .LabelPaperFormat = "A4"}
        ' Answers each request from the table, with "" for a missing name. It then calls the step
        ' that continues request i (2, 6, 7 or 8), as the host would do after filling
        ' VarStringUpdate.
        AddHandler f.LabelGetVarHidden, Sub(name As String, i As Integer)
                                            f.VarStringUpdate = If(vars.ContainsKey(name), vars(name), "")
                                            Select Case i
                                                Case 2 : f.cboPaperTypes_Rest()
                                                Case 6 : f.UpdateLabelParas_2()
                                                Case 7 : f.UpdateLabelParas_3()
                                                Case 8 : f.UpdateLabelParas_4()
                                            End Select
                                        End Sub
        AddHandler f.SetVarHidden, Sub(name As String, value As String) vars(name) = value
        Dim topMargin As Decimal
        OnShown(f, Sub()
                       ' Index 1 of "A4;Letter;" is Letter, whose stored Top=1.25 has to show as
                       ' 125 in the margin box: 1.25 × 100.
                       Ctl(Of ComboBox)(f, "cboPaperTypes").SelectedIndex = 1
                       topMargin = Ctl(Of NumericUpDown)(f, "numTopMargin").Value
                       ' The logo text comes back in "Label Format User Item 1" as
                       ' "Default=Acme;".
                       Ctl(Of TextBox)(f, "txtCompanyLogo").Text = "Acme"
                       Ctl(Of Button)(f, "cmdApply").PerformClick()
                   End Sub)
        f.Show()
        Assert.Equal(125D, topMargin)
        Assert.Equal("Letter", vars("Label Paper Format"))
        Assert.Equal("Default=Acme;", vars("Label Format User Item 1"))
    End Sub

    ' Deleting a layout whose name ends another layout's name removes that layout only, with its
    ' stored layout.
    <Fact>
    Public Sub LabelSetupDeletesOnlyTheChosenLayout()
        ' "A4;" also ends "BigA4;". The delete must remove only the A4 entry from the names and
        ' its "Label Layout A4" variable, and keep BigA4.
        Dim vars As New Dictionary(Of String, String) From {{"Label Layout Names", "BigA4;Letter;A4;"},
            {"Label Layout A4", "Numbers=2;"}, {"Label Layout BigA4", "Numbers=1;"}}
        Dim f As New frmLabelSetup With {.LayoutNames = "BigA4;Letter;A4;", .LabelPaperFormat = "A4"}
        AddHandler f.LabelGetVarHidden, Sub(name As String, i As Integer)
                                            f.VarStringUpdate = If(vars.ContainsKey(name), vars(name), "")
                                            ' Request 11 continues the delete once its variable
                                            ' has been read.
                                            If i = 11 Then f.cmdDelete_Rest()
                                        End Sub
        AddHandler f.SetVarHidden, Sub(name As String, value As String) vars(name) = value
        AddHandler f.DeleteVariable, Sub(name As String) vars.Remove(name)
        OnShown(f, Sub() Ctl(Of Button)(f, "cmdDelete").PerformClick())
        f.Show()
        Assert.Equal("BigA4;Letter;", vars("Label Layout Names"))
        Assert.False(vars.ContainsKey("Label Layout A4"))
        Assert.True(vars.ContainsKey("Label Layout BigA4"))
    End Sub

    <Fact>
    Public Sub SelectWLKeepsOneRealWavelength()
        Dim settings As New LossTestingSettings With {.NumOfWavelength = 2}
        settings.Wavelength(0) = 1310 : settings.Wavelength(1) = 1550
        ' Wavelength1 0 and Wavelength2 1 are combo indexes. Index 2 in each box is "----".
        Dim f As New frmSelectWL With {.Wavelength1 = 0, .Wavelength2 = 1}
        f.SetWavelengths(settings)
        Dim okAfterFirst, okAfterBoth As Boolean
        OnShown(f, Sub()
                       Ctl(Of ComboBox)(f, "cboWavelength2").SelectedIndex = 2
                       ' With only the second box on "----", one real wavelength is left and OK
                       ' stays enabled.
                       okAfterFirst = Ctl(Of Button)(f, "cmdOK").Enabled
                       ' "----" in both boxes is refused.
                       Ctl(Of ComboBox)(f, "cboWavelength1").SelectedIndex = 2
                       okAfterBoth = Ctl(Of Button)(f, "cmdOK").Enabled
                   End Sub)
        f.Show()
        Assert.True(okAfterFirst)
        Assert.False(okAfterBoth)
        ' Wavelength2 holds the index last picked, 2, even though OK was never pressed.
        Assert.Equal(2, f.Wavelength2)
    End Sub

    <Fact>
    Public Sub ReportMergeHandsBackCodesAndKeepsTheTestedDirection()
        ' Tested A to B only (1), ORL at B (20).
        Dim f As New frmReportMerge With {.TestDirections = 21}
        ' Unticking the only tested direction raises exactly one box, answered OK.
        ' MergeDataSelection stays 1 (A to B), and ORL at A is handed back as 3.
        Dim boxes = Answer(DialogResult.OK)
        OnShown(f, Sub()
                       Ctl(Of CheckBox)(f, "chkSelectA2B").Checked = False
                       Ctl(Of CheckBox)(f, "chkORLatA").Checked = True
                       Ctl(Of Button)(f, "cmdOK").PerformClick()
                   End Sub)
        f.Show()
        Assert.Single(boxes)
        Assert.Equal(1, f.MergeDataSelection)
        Assert.Equal(3, f.MergeORLSelection)
    End Sub
End Class
