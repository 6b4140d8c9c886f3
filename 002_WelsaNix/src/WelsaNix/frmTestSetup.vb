Imports System.Math

Namespace WelsaNix
Public Class frmTestSetup

    Const ModNum As Integer = 21

    ''' <summary>
    ''' Loss code in the units digit and ORL code in the tens digit; see RevalDirections.
    ''' </summary>
    Public TestDirections As Integer
    ''' <summary>
    ''' 0 manual, 1 local, 2 remote, as set in ApplyTestSetup.
    ''' </summary>
    Public RefLocation As Integer
    ''' <summary>
    ''' 1 for meter at A, 2 for meter at B.
    ''' </summary>
    Public ConnectedMeter As Integer
    Public UseLossReading As Boolean
    Public UseReference As Boolean
    Public UseORLReading As Boolean
    Public EnableRemoteHold As Boolean
    Public KeepSourceOn As Boolean
    Public WavelengthsChanged As Boolean

    Private TestSet As New TestSetupSettings

    Private wlCnt As Integer
    Private AlterSet() As Double
    Private AlterCnt As Integer
    Private SheetWLSet(4) As Double
    Private SheetWLCnt As Integer
    Private chkWavelengthText As String
    ''' <summary>
    ''' iMeterEnd is 1 for A and 2 for B; the handler answers through bValid.
    ''' </summary>
    Public Event ValidateMeter(ByVal iMeterEnd As Integer, ByRef bValid As Boolean)
   

    Public Sub SetSourceWavelength(ByVal NumOfWav As Integer, ByVal TestSetting As TestSetupSettings)
        Dim i As Integer

        wlCnt = NumOfWav
        ' At most four source wavelengths are kept; TestSet entries past the count are left as
        ' they were.
        If wlCnt > 4 Then wlCnt = 4
        For i = 0 To wlCnt - 1
            TestSet.Wavelength(i) = TestSetting.Wavelength(i)
        Next
    End Sub

    Public Sub SetMeterWavelength(ByVal NumOfWav As Integer, ByVal TestSetting() As Double)
        Dim i, j, k As Integer
        Dim t As Double

        ' Upper bound NumOfWav + 4 leaves room for up to four nonzero source wavelengths appended
        ' below. SetSourceWavelength must run first, since TestSet supplies them.
        ReDim AlterSet(NumOfWav + 4)
        AlterCnt = NumOfWav
        For i = 0 To AlterCnt - 1
            AlterSet(i) = TestSetting(i)
        Next

        For i = 0 To 3
            ' Zero source entries are not added to the list.
            If TestSet.Wavelength(i) <> 0 Then
                AlterSet(AlterCnt) = TestSet.Wavelength(i)
                AlterCnt = AlterCnt + 1
            End If
        Next

        ' Ascending sort, then an in-place pass keeps the first of each run of equal values. Meter
        ' {1550, 1310} plus source {1310} sorts to {1310, 1310, 1550} and ends as {1310, 1550}
        ' with AlterCnt 2.
        For i = 0 To AlterCnt - 2
            For j = i + 1 To AlterCnt - 1
                If AlterSet(j) < AlterSet(i) Then
                    t = AlterSet(j)
                    AlterSet(j) = AlterSet(i)
                    AlterSet(i) = t
                End If
            Next
        Next

        ' remove duplicate entries
        i = 0
        For j = 1 To AlterCnt - 1
            If AlterSet(i) <> AlterSet(j) Then
                i = i + 1
                AlterSet(i) = AlterSet(j)
            End If
        Next
        ' With AlterCnt 0 on entry the loop is skipped and AlterCnt ends at 1, holding AlterSet(0)
        ' = 0.
        AlterCnt = i + 1
    End Sub

    Public Sub SetSheetWavelength(ByVal NumOfWav As Integer, ByVal SheetSetting() As Integer)
        Dim i As Integer

        SheetWLCnt = NumOfWav
        For i = 0 To SheetWLCnt - 1
            ' SheetWLSet has five slots (0 to 4), so NumOfWav above 5 throws here.
            SheetWLSet(i) = SheetSetting(i)
        Next
    End Sub

    Public Sub GetWavelengthSet(ByRef TestSetting As TestSetupSettings, ByRef iNewNumOfWL As Integer)
        Dim i As Integer

        For i = 0 To wlCnt - 1
            TestSetting.Wavelength(i) = TestSet.Wavelength(i)
        Next
        ' wlCnt is the count from SetSourceWavelength or from the last VerifyAndSave that got past
        ' the empty-selection check.
        iNewNumOfWL = wlCnt
    End Sub

    Private Function ValidateRefLogic() As Boolean

        ' Determine on what end of the line is the remote reference
        Dim Checker As Integer
        Dim RefMode As Integer
        Dim MeterDirection As Integer

        ValidateRefLogic = False

        UseReference = False
        UseLossReading = False

        ' RefCheck joins the meter end (1 = A, 2 = B) with the reference (0 manual, 1 local, 2
        ' remote), so meter at B with a local reference gives 21. Values without a Case leave both
        ' flags False.
        Dim RefCheck As Integer = ConnectedMeter * 10 + RefLocation
        ' RefMode is the loss digit and MeterDirection the ORL digit of TestDirections. Example:
        ' TestDirections 12 (loss B to A, ORL at A) with meter at A and local reference gives
        ' RefCheck 11 and Checker 11, so all three flags end True.
        RefMode = TestDirections Mod 10

        MeterDirection = TestDirections \ 10

        ' Determine if meter is connected to a reference
        ' Meter connected to A or B or Both and being tested Both Ways or A to B (Meter must be at B)

        If RefMode = 1 Then
            ' Meter tested from A to B

            ' Determine if Meter is connected to a reference or Source A is the reference
            ' connection A B or Both=0, 1 or 2 and Ref location A B E=0, 1, or 2
            Select Case RefCheck
                Case 10 'A0
                    ' Spec Expected
                    UseReference = False
                    UseLossReading = False
                Case 11 'A1
                    ' Manual Reference
                    UseReference = False
                    UseLossReading = False
                    ' engineering check
                Case 12 'A2
                    ' Both Remote & Source A reference is selected
                    UseReference = True
                    UseLossReading = False
                Case 20 'B0
                    ' Meter is at B,unit tested from A to B reference source but display set for A
                    ' a source at A is not there so check reading set at B need a loss test
                    UseReference = False
                    UseLossReading = True
                Case 21 ' B1
                    ' Both Remote & Source B reference is selected
                    'maybe should we take the B reading instead?
                    UseReference = True
                    UseLossReading = True
                    ' engineering checks
                Case 22 'B2
                    ' you are not going to shot noise the test to death you chose to guess
                    ' meter is at A but supposed to test from A to B need a loss test
                    UseReference = False
                    UseLossReading = True
                Case 13, 14, 15, 16, 17, 18, 19
                    ' Both Remote=1 or Local B =2 is selected but we are testing from A to B
            End Select

        ElseIf RefMode = 2 Then
            ' Meter is tested from B to A

            ' Determine if Meter is connected to a reference or B is the reference
            ' connection A B or Both=0, 1 or 2 and Ref location A B E=0, 1, or 2
            Select Case RefCheck
                Case 10 'A0
                    ' meter at A unit tested from B to A optical reference at B meter set for A
                    ' need to do a loss test an ORL at A
                    UseReference = False
                    UseLossReading = True
                Case 11 'A1
                    ' use remote or B reference
                    'a reference reading should be done from B
                    'a loss test done from A
                    UseReference = True
                    UseLossReading = True
                    ' engineering check
                Case 12 'A2
                    ' Both Remote & Source A reference is selected
                    UseReference = False
                    UseLossReading = True
                Case 20 'B0
                    ' meter is at B, no change
                    ' use internal reference from B, no loss test required
                    UseReference = False
                    UseLossReading = False
                Case 21 ' B1
                    ' Both remote & B source reference, not enough info
                    ' or just use the local reference
                    ' both self reference should take the reading from B
                    UseReference = False
                    UseLossReading = False
                    ' engineering checks
                Case 22 'B2
                    ' need to do ORL at B
                    ' take reference reading from B
                    UseReference = True
                    UseLossReading = False
                Case 13, 14, 15, 16, 17, 18, 19
                    ' Both Remote=1 or Local A =0 is selected but we are testing from B to A
            End Select

            ' tested both ways
        ElseIf ((RefMode = 0) Or (RefMode = 3)) Then
            ' Meter is connected to a reference
            ' connection A B or Both=0, 1 or 2 and Ref location A B E=0, 1, or 2

            UseLossReading = True
            If RefLocation <> 0 Then
                ' meter is connected to loss reference
                ' reference reading will be done from the non-self reference 
                ' a loss reading will be done from one end or both ends
                UseReference = True
            End If
        Else
            ' are not testing the meter looking at ORL from the same end that the source is at any time
            UseLossReading = False
            UseReference = False
        End If

        ' Checker pairs the meter end with the ORL digit. 11 and 13 are meter at A with ORL at A
        ' or at both ends; 22 and 23 are meter at B with ORL at B or at both ends. Every other
        ' value gives no ORL reading.
        Checker = ConnectedMeter * 10 + MeterDirection
        Select Case Checker
            Case 10
                UseORLReading = False
            Case 11
                UseORLReading = True
            Case 12
                ' Take remote reading and local reading 
                UseORLReading = False 'Meter reads A (Local) no reading from meter to read
            Case 13
                UseORLReading = True ' Get local Meter A reading
            Case 20
                UseORLReading = False
            Case 21
                UseORLReading = False
            Case 22
                UseORLReading = True
            Case 23
                UseORLReading = True

            Case Else
                UseORLReading = False
        End Select
        ' The setup passes if at least one of loss, reference or ORL readings is needed; all False
        ' makes ApplyTestSetup reject it.
        If UseORLReading Or UseLossReading Or UseReference Then ValidateRefLogic = True
    End Function

    Private Function RevalDirections() As Boolean
        Dim MeterDirection As Integer
        Dim ORLDirection As Integer

        ' Two-way is tested first, so the A to B and B to A boxes are ignored while it is checked,
        ' whatever their state.
        If chkLossTest2Way.Checked Then
            MeterDirection = 3
        ElseIf chkLossTestAtoB.Checked And Not chkLossTestBtoA.Checked Then
            MeterDirection = 1
        ElseIf Not chkLossTestAtoB.Checked And chkLossTestBtoA.Checked Then
            MeterDirection = 2
        ElseIf chkLossTestAtoB.Checked And chkLossTestBtoA.Checked Then
            MeterDirection = 0
        Else
            MeterDirection = 4
        End If

        If chkORLTestAtA.Checked And Not chkORLTestAtB.Checked Then
            ORLDirection = 1
        ElseIf Not chkORLTestAtA.Checked And chkORLTestAtB.Checked Then
            ORLDirection = 2
        ElseIf chkORLTestAtA.Checked And chkORLTestAtB.Checked Then
            ORLDirection = 3
        Else
            ORLDirection = 0
        End If

        If MeterDirection = 4 And ORLDirection = 0 Then
            ' With no loss and no ORL test selected, TestDirections keeps its previous value.
            RevalDirections = False
        Else
            RevalDirections = True
            ' TestDirections keeps the loss code in the units digit (0 both single directions, 1 A
            ' to B, 2 B to A, 3 two-way, 4 none) and the ORL code in the tens digit (0 none, 1 at
            ' A, 2 at B, 3 both). A to B with ORL at both ends gives 31.
            TestDirections = MeterDirection + 10 * ORLDirection
        End If
    End Function

    ''' <summary>
    ''' A single loss direction forces the meter to the receiving end: A to B puts it at B (2), B to
    ''' A at A (1). ConnectedMeter is set here without raising ValidateMeter. With both or neither
    ''' direction the meter location is left alone.
    ''' </summary>
    Private Sub UpdateMeterLocation()
        If chkLossTest2Way.Checked Then
            chkLossTestAtoB.Enabled = False
            chkLossTestBtoA.Enabled = False
            ' Manual reference is not offered for two-way loss; if it was selected, no reference
            ' option remains checked.
            optRefManual.Checked = False
            optRefManual.Enabled = False
        Else
            chkLossTestAtoB.Enabled = True
            chkLossTestBtoA.Enabled = True
            optRefManual.Enabled = True

            If chkLossTestAtoB.Checked And Not chkLossTestBtoA.Checked Then
                optMeterLocationB.Checked = True
                ConnectedMeter = 2
            ElseIf Not chkLossTestAtoB.Checked And chkLossTestBtoA.Checked Then
                optMeterLocationA.Checked = True
                ConnectedMeter = 1
            End If
        End If
    End Sub

    Private Sub chkLossTestAtoB_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkLossTestAtoB.Click
        UpdateMeterLocation()
    End Sub

    Private Sub chkLossTestBtoA_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkLossTestBtoA.Click
        UpdateMeterLocation()
    End Sub

    Private Sub chkLossTest2Way_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkLossTest2Way.Click
        UpdateMeterLocation()
    End Sub

    ''' <summary>
    ''' A handler must set bValid True. With no handler the flag stays False and ConnectedMeter
    ''' keeps its value, though the button shows checked.
    ''' </summary>
    Private Sub optMeterLocationA_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optMeterLocationA.Click
        Dim tempRefValidMeter As Boolean
        If optMeterLocationA.Checked Then
            RaiseEvent ValidateMeter(1, tempRefValidMeter)
            If tempRefValidMeter Then ConnectedMeter = 1
        End If
    End Sub

    Private Sub optMeterLocationB_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optMeterLocationB.Click
        Dim tempRefValidMeter As Boolean
        If optMeterLocationB.Checked Then
            RaiseEvent ValidateMeter(2, tempRefValidMeter)
            If tempRefValidMeter Then ConnectedMeter = 2
        End If
    End Sub

    Private Sub chkORLTestAtA_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkORLTestAtA.Click
        ' Only used to allow direct set
    End Sub

    Private Sub chkORLTestAtB_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkORLTestAtB.Click
        ' Only used to allow direct set
    End Sub

    ''' <summary>
    ''' Sets RefLocation, then TestDirections, then the flags from ValidateRefLogic, which reads
    ''' both, so this order must stay. Message texts come from the zzzMenuItem captions loaded from
    ''' the form resources.
    ''' </summary>
    Private Function ApplyTestSetup() As Boolean

        ApplyTestSetup = False

        ' Get reference location
        If optRefManual.Checked Then
            RefLocation = 0
        ElseIf optRefLocal.Checked Then
            RefLocation = 1
        ElseIf optRefRemote.Checked Then
            RefLocation = 2
        Else
            ' Reached when no reference option is checked, for example after two-way loss cleared
            ' Manual.
            MsgBox(zzzMenuItem7.Text, MsgBoxStyle.Exclamation)
            Exit Function
        End If

        If Not RevalDirections() Then
            ' At least one direction must be selected
            MsgBox(zzzMenuItem1.Text, MsgBoxStyle.Exclamation)
            Exit Function
        End If

        If Not ValidateRefLogic() Then
            ' Check that reference will be available for all traces
            MsgBox(zzzMenuItem2.Text, MsgBoxStyle.Exclamation)
            Exit Function
        End If

        EnableRemoteHold = chkEnableHoldForm.Checked
        KeepSourceOn = chkKeepSourceOn.Checked

        ApplyTestSetup = True

    End Function

    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        If VerifyAndSave() Then
            ' Assigning DialogResult closes the modal form; on failure the form stays open with
            ' the message already shown.
            Me.DialogResult = Windows.Forms.DialogResult.OK
        End If
    End Sub

    Private Sub cmdNext_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNext.Click
        ' Next runs the same check as OK; Show makes it visible and disables OK when DoDlgSetup is
        ' set.
        If VerifyAndSave() Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
        End If
    End Sub

    Private Function VerifyAndSave() As Boolean
        Dim i, j, WavTemp, WLcntTemp As Integer
        Dim temp As String
        Dim NumOfWL(4) As Integer
        Dim bAnswer As Boolean

        VerifyAndSave = False
        bAnswer = True

        If optMeterLocationA.Checked Then
            RaiseEvent ValidateMeter(1, bAnswer)
        ElseIf optMeterLocationB.Checked Then
            RaiseEvent ValidateMeter(2, bAnswer)
        End If
        If Not bAnswer Then Exit Function

        WLcntTemp = 0 ' Reset count

        ' Get source wavelengths
        For i = 0 To 3
            Select Case i
                Case 0
                    If chkWavelength1.Checked Then
                        NumOfWL(WLcntTemp) = CInt(NumFilter(chkWavelength1.Text))
                        ' A zero value does not advance WLcntTemp, so the next checked box
                        ' overwrites that slot and the list stays packed from index 0.
                        If NumOfWL(WLcntTemp) > 0 Then WLcntTemp = WLcntTemp + 1
                    End If
                Case 1
                    If chkWavelength2.Checked Then
                        NumOfWL(WLcntTemp) = CInt(NumFilter(chkWavelength2.Text))
                        If NumOfWL(WLcntTemp) > 0 Then WLcntTemp = WLcntTemp + 1
                    End If
                Case 2
                    If chkWavelength3.Checked Then
                        NumOfWL(WLcntTemp) = CInt(NumFilter(chkWavelength3.Text))
                        If NumOfWL(WLcntTemp) > 0 Then WLcntTemp = WLcntTemp + 1
                    End If
                Case 3
                    If chkWavelength4.Checked Then
                        NumOfWL(WLcntTemp) = CInt(NumFilter(chkWavelength4.Text))
                        If NumOfWL(WLcntTemp) > 0 Then WLcntTemp = WLcntTemp + 1
                    End If
            End Select
        Next

        If WLcntTemp = 0 Then
            MsgBox(zzzMenuItem5.Text, MsgBoxStyle.Exclamation)
        Else
            ' wlCnt takes the new count here, before the duplicate and setup checks can still
            ' reject the choice.
            wlCnt = WLcntTemp
            temp = ""
            For i = 0 To wlCnt - 2
                For j = i + 1 To wlCnt - 1
                    If NumOfWL(i) = NumOfWL(j) Then
                        ' Every equal pair is listed, so three boxes at 1310 give " 1310 1310
                        ' 1310".
                        temp = temp & " " & NumOfWL(i)
                    End If
                Next
            Next
            ' Duplicates are reported before ApplyTestSetup runs, so a duplicate never changes
            ' RefLocation or TestDirections.
            If temp <> "" Then
                MsgBox(zzzMenuItem3.Text & temp & vbCrLf & zzzMenuItem4.Text, MsgBoxStyle.Exclamation)
            Else
                ' Validate communication
                If Not ApplyTestSetup() Then Exit Function

                ' Arrange wavelengths
                For i = 0 To wlCnt - 2
                    ' Ascending sort, so TestSet receives the wavelengths in increasing order.
                    For j = i + 1 To wlCnt - 1
                        If NumOfWL(i) > NumOfWL(j) Then
                            WavTemp = NumOfWL(i)
                            NumOfWL(i) = NumOfWL(j)
                            NumOfWL(j) = WavTemp
                        End If
                    Next
                Next

                ' test if pre-defined wavelength set is using different
                ' set of wavelengths
                WavelengthsChanged = False
                ' Order does not matter: the counts must match and each chosen wavelength must
                ' appear among the first wlCnt sheet entries. Sheet {1550, 1310} against chosen
                ' {1310, 1550} counts as unchanged.
                If wlCnt <> SheetWLCnt Then
                    WavelengthsChanged = True
                Else
                    For i = 0 To wlCnt - 1
                        bAnswer = False
                        For j = 0 To wlCnt - 1
                            If NumOfWL(i) = SheetWLSet(j) Then
                                bAnswer = True
                                Exit For
                            End If
                        Next j
                        If Not bAnswer Then
                            WavelengthsChanged = True
                            Exit For
                        End If
                    Next i
                End If


                ' Under DoDlgSetup the change is accepted without asking. If the user answers No,
                ' the direction and reference fields already set by ApplyTestSetup stay set while
                ' TestSet keeps its old wavelengths.
                If WavelengthsChanged And (Not DoDlgSetup) Then
                    If MsgBox(zzzMenuItem6.Text, MsgBoxStyle.YesNo) <> MsgBoxResult.Yes Then
                        Exit Function
                    End If
                End If

                ' Set source wavelengths
                For i = 0 To wlCnt - 1
                    ' Only the first wlCnt entries are written; higher entries keep their older
                    ' values.
                    TestSet.Wavelength(i) = NumOfWL(i)
                Next

                ' done all when OK selected.  Exit.
                VerifyAndSave = True
            End If
        End If
    End Function


    Private Sub UpdateSourceWavelength1()
        Dim tmpWave As Double

        Try
            ' User has entered a numeric value for the Wavelength
            tmpWave = CDbl(cboWavelength1.Text)
            ' A caption blanked at load is first restored from chkWavelengthText so NumReplace has
            ' a template to fill. A value of zero or less leaves the box untouched.
            If tmpWave > 0 Then
                ' Check an update default check box
                If chkWavelength1.Text = "" Then chkWavelength1.Text = chkWavelengthText
                ' Replace "---" with correct wavelength
                chkWavelength1.Text = NumReplace(tmpWave, chkWavelength1.Text)
                ' If check box is not "---" mark as selected
                chkWavelength1.Checked = True

            End If

        Catch ex As Exception
            ' CDbl failures land here and go to GerrorMessenger with code 1; the other copies use
            ' 2 to 4.
            GerrorMessenger(ModNum, 1, ex.Message)
        End Try
    End Sub

    Private Sub UpdateSourceWavelength2()
        Dim tmpWave As Double

        Try
            ' User has entered a numeric value for the Wavelength
            tmpWave = CDbl(cboWavelength2.Text)
            If tmpWave > 0 Then
                ' Check an update default check box
                If chkWavelength2.Text = "" Then chkWavelength2.Text = chkWavelengthText
                ' Replace "---" with correct wavelength
                chkWavelength2.Text = NumReplace(tmpWave, chkWavelength2.Text)
                ' If check box is not "---" mark as selected
                chkWavelength2.Checked = True

            End If

        Catch ex As Exception
            GerrorMessenger(ModNum, 2, ex.Message)
        End Try
    End Sub

    Private Sub UpdateSourceWavelength3()
        Dim tmpWave As Double

        Try
            ' User has entered a numeric value for the Wavelength
            tmpWave = CDbl(cboWavelength3.Text)
            If tmpWave > 0 Then
                ' Check an update default check box
                If chkWavelength3.Text = "" Then chkWavelength3.Text = chkWavelengthText
                ' Replace "---" with correct wavelength
                chkWavelength3.Text = NumReplace(tmpWave, chkWavelength3.Text)
                ' If check box is not "---" mark as selected
                chkWavelength3.Checked = True

            End If

        Catch ex As Exception
            GerrorMessenger(ModNum, 3, ex.Message)
        End Try
    End Sub

    Private Sub UpdateSourceWavelength4()
        Dim tmpWave As Double

        Try
            ' User has entered a numeric value for the Wavelength
            tmpWave = CDbl(cboWavelength4.Text)
            If tmpWave > 0 Then
                ' Check an update default check box
                If chkWavelength4.Text = "" Then chkWavelength4.Text = chkWavelengthText
                ' Replace "---" with correct wavelength
                chkWavelength4.Text = NumReplace(tmpWave, chkWavelength4.Text)
                ' If check box is not "---" mark as selected
                chkWavelength4.Checked = True
            End If

        Catch ex As Exception
            GerrorMessenger(ModNum, 4, ex.Message)
        End Try
    End Sub

    Private Sub cboWavelength1_LostFocus(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboWavelength1.LostFocus
        ' Non-numeric text is cleared, so UpdateSourceWavelength1 only sees input that CDbl can
        ' convert.
        If Not IsNumeric(cboWavelength1.Text) Then
            cboWavelength1.Text = ""
        Else
            UpdateSourceWavelength1()
        End If
    End Sub

    Private Sub cboWavelength1_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboWavelength1.SelectedIndexChanged
        UpdateSourceWavelength1()
    End Sub

    Private Sub cboWavelength2_LostFocus(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboWavelength2.LostFocus
        If Not IsNumeric(cboWavelength2.Text) Then
            cboWavelength2.Text = ""
        Else
            UpdateSourceWavelength2()
        End If
    End Sub

    Private Sub cboWavelength2_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboWavelength2.SelectedIndexChanged
        UpdateSourceWavelength2()
    End Sub

    Private Sub cboWavelength3_LostFocus(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboWavelength3.LostFocus
        If Not IsNumeric(cboWavelength3.Text) Then
            cboWavelength3.Text = ""
        Else
            UpdateSourceWavelength3()
        End If
    End Sub

    Private Sub cboWavelength3_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboWavelength3.SelectedIndexChanged
        UpdateSourceWavelength3()
    End Sub

    Private Sub cboWavelength4_LostFocus(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboWavelength4.LostFocus
        If Not IsNumeric(cboWavelength4.Text) Then
            cboWavelength4.Text = ""
        Else
            UpdateSourceWavelength4()
        End If

    End Sub

    Private Sub cboWavelength4_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboWavelength4.SelectedIndexChanged
        UpdateSourceWavelength4()
    End Sub

    Private Sub chkWavelength1_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkWavelength1.Click
        ' An empty caption means no wavelength is assigned; the box is unchecked again right after
        ' the click toggled it.
        If chkWavelength1.Text = "" Then chkWavelength1.Checked = False
    End Sub

    Private Sub chkWavelength2_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkWavelength2.Click
        If chkWavelength2.Text = "" Then chkWavelength2.Checked = False
    End Sub

    Private Sub chkWavelength3_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkWavelength3.Click
        If chkWavelength3.Text = "" Then chkWavelength3.Checked = False
    End Sub

    Private Sub chkWavelength4_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkWavelength4.Click
        If chkWavelength4.Text = "" Then chkWavelength4.Checked = False
    End Sub

    Private Sub frmTestSetup_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim i As Integer
        Dim j As Integer
        Dim tmp1 As Integer
        Dim tmp2 As Integer

        Try
            ' Any value other than 1 selects B.
            If ConnectedMeter = 1 Then
                optMeterLocationA.Checked = True
            Else
                optMeterLocationB.Checked = True
            End If

            ' Set Direction
            chkLossTestAtoB.Checked = False
            chkLossTestBtoA.Checked = False
            chkLossTest2Way.Checked = False
            chkORLTestAtA.Checked = False
            chkORLTestAtB.Checked = False

            ' Same digit split as RevalDirections; a loss digit of 4 leaves all loss boxes clear.
            tmp1 = TestDirections Mod 10
            tmp2 = TestDirections \ 10

            Select Case tmp1
                Case 0
                    chkLossTestAtoB.Checked = True
                    chkLossTestBtoA.Checked = True
                Case 1
                    chkLossTestAtoB.Checked = True
                Case 2
                    chkLossTestBtoA.Checked = True
                Case 3
                    chkLossTest2Way.Checked = True
                    chkLossTestAtoB.Enabled = False
                    chkLossTestBtoA.Enabled = False
            End Select
            ' Runs after the loss boxes are set and may override the meter end chosen above for a
            ' single direction.
            UpdateMeterLocation()

            Select Case tmp2
                Case 1
                    chkORLTestAtA.Checked = True
                Case 2
                    chkORLTestAtB.Checked = True
                Case 3
                    chkORLTestAtA.Checked = True
                    chkORLTestAtB.Checked = True
            End Select

            ' Set reference location
            If RefLocation = 0 Then
                optRefManual.Checked = True
            ElseIf RefLocation = 1 Then
                optRefLocal.Checked = True
            Else
                optRefRemote.Checked = True
            End If

            ' store control text for the source wavelength check boxes
            chkWavelengthText = chkWavelength1.Text

            ' set up wavelengths
            For i = 0 To 3
                Select Case i
                    Case 0
                        ' chkWavelengthText was taken from this caption just before NumReplace
                        ' changes it; the Update routines use it to refill blanked captions.
                        chkWavelength1.Text = NumReplace(TestSet.Wavelength(0), chkWavelength1.Text)
                        ' Box 1 is always filled and checked from TestSet.Wavelength(0), even when
                        ' wlCnt is 0.
                        chkWavelength1.Checked = True
                        cboWavelength1.Items.Clear()
                        For j = 0 To AlterCnt - 1
                            ' Combo lists come from AlterSet, so SetMeterWavelength must run
                            ' before the form loads.
                            cboWavelength1.Items.Add(AlterSet(j))
                        Next

                    Case 1
                        cboWavelength2.Items.Clear()

                        If wlCnt < 2 Then
                            ' A blank caption marks the slot as unused; the Click handler then
                            ' refuses to check it.
                            chkWavelength2.Text = ""
                            chkWavelength2.Checked = False
                        Else
                            chkWavelength2.Text = NumReplace(TestSet.Wavelength(1), chkWavelength2.Text)
                            chkWavelength2.Checked = True

                        End If
                        For j = 0 To AlterCnt - 1
                            cboWavelength2.Items.Add(AlterSet(j))
                        Next
                    Case 2
                        cboWavelength3.Items.Clear()

                        If wlCnt < 3 Then
                            chkWavelength3.Text = ""
                            chkWavelength3.Checked = False
                        Else
                            chkWavelength3.Text = NumReplace(TestSet.Wavelength(2), chkWavelength3.Text)
                            chkWavelength3.Checked = True
                        End If
                        For j = 0 To AlterCnt - 1
                            cboWavelength3.Items.Add(AlterSet(j))
                        Next

                    Case 3
                        cboWavelength4.Items.Clear()

                        If wlCnt < 4 Then
                            chkWavelength4.Text = ""
                            chkWavelength4.Checked = False
                        Else
                            chkWavelength4.Text = NumReplace(TestSet.Wavelength(3), chkWavelength4.Text)
                            chkWavelength4.Checked = True
                        End If
                        For j = 0 To AlterCnt - 1
                            cboWavelength4.Items.Add(AlterSet(j))
                        Next
                    Case Else
                        MsgBox("Please report to the developer for an update to handle more than 4 wavelengths.", MsgBoxStyle.Information)
                End Select
            Next

            chkEnableHoldForm.Checked = EnableRemoteHold
            chkKeepSourceOn.Checked = KeepSourceOn


        Catch ex As Exception
            GerrorMessenger(ModNum, 5, ex.Message)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Replaces the parameterless Show and always opens the form modally, hiding UIFormProgress
    ''' first.
    ''' </summary>
    Public Overloads Sub Show()
        If DoDlgSetup Then
            cmdNext.Visible = True
            cmdOK.Enabled = False
        End If

        ' close form
        UIFormProgress.Hide()

        Me.ShowDialog()
    End Sub

End Class
End Namespace
