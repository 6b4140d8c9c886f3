' A modal dialog where the user describes a fibre cable and chooses how loss results are judged:
' by a standard from the main list, by a standard from a second list, by custom per-component
' losses, or by typed simple limits. The caller first loads the standards with SetStandards and
' the current settings with SetPassfailParas and the public fields, then opens the form with Show,
' which snapshots length, unit, splices and connectors. Load restores the controls and the saved
' formula. ChooseFormula, the standards combo box and the LostFocus handlers keep WlPassFail and
' the displayed limits in step through RecalcLimitVal. OK runs SaveAndVerify, which writes
' everything back into the public fields and WlPassFail, which the caller can copy out with
' SavePassfailParas. The bInit and DoNotRespond flags mark control changes made by code so that
' the handlers skip them.
Imports torbeTo
Namespace WelsaNix
Public Class frmPassFailSetup
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Identifies this form to GerrorMessenger; each catch block here passes it with its own code:
    ''' 1 for SaveAndVerify, 2 for CheckCord and 3 for RecalcLimitVal.
    ''' </summary>
    Private Const ModNum As Integer = 16 'Form Index for error messaging

    ''' <summary>
    ''' Raised by SetStandards when the supplied counts are unusable; the handler fills the ByRef
    ''' record, which becomes the only entry used from aStandards.
    ''' </summary>
    Public Event GetDefaultStandard(ByRef stnd As LTStandards)
    Public Settings As New LossTestingSettings

    ''' <summary>
    ''' Chooses the unit family: GetLengthUnit, GetMaxLength, RecalcLimitVali and
    ''' CheckCableLengthLimit each pick their resource strings or scale factors by it, together with
    ''' LengthUnit.
    ''' </summary>
    Public bMetric As Boolean
    ''' <summary>
    ''' Component counts entered on the form; RecalcLimitVali multiplies each by its per-item loss,
    ''' so a change through the LostFocus handlers is followed by RecalcLimitVal.
    ''' </summary>
    Public ConnectorCount As Integer
    Public SpliceCount As Integer
    Public DeviceCount As Integer
    Public FibreLength As Double
    Public LengthUnit As Boolean
    Public sFibreType As String
    Public sConnectorTypeA As String
    Public sConnectorTypeB As String
    Public sReferenceMethod As String
    ''' <summary>
    ''' Read from txtNoFibres in SaveAndVerify; a value lower than the count at Load asks for
    ''' confirmation before saving.
    ''' </summary>
    Public FibreCount As Integer
    Public FibreIDStart1 As String
    Public FibreIDStart2 As String
    Public FibreIDConsecutive As Boolean
    ''' <summary>
    ''' Set by the add-in: True once the workbook's cable details were checked, so fibres that hold
    ''' test data keep their length, splice and connector counts when these change.
    ''' </summary>
    Public bFL_NS_NC_Check As Boolean
    Public bSimpleLimit As Boolean          'the add-in's flag for formula 2; Load reads it from SetPassfailParas
    ''' <summary>
    ''' Set on OK: 0 length, splices and connectors unchanged, 1 write them to every fibre, 2 only to
    ''' fibres without test data. bChangeLengthUnit is True when the length unit was switched.
    ''' </summary>
    Public iChangeFL_NS_NC As Integer
    Public bChangeLengthUnit As Boolean
    ''' <summary>
    ''' Values captured by Show before the dialog opens; cmdOK_Click compares against them to set
    ''' bChangeLengthUnit and iChangeFL_NS_NC.
    ''' </summary>
    Private dPreLength As Double, bPreUnit As Boolean, iPreSplices As Integer, iPreConnectors As Integer

    ' The add-in's names for FibreLength, LengthUnit and sReferenceMethod.
    Public Property FibreLengthPara() As Double
        Get
            Return FibreLength
        End Get
        Set(ByVal Value As Double)
            FibreLength = Value
        End Set
    End Property
    Public Property KLengthUnit() As Boolean
        Get
            Return LengthUnit
        End Get
        Set(ByVal Value As Boolean)
            LengthUnit = Value
        End Set
    End Property
    Public Property sReferenceCords() As String
        Get
            Return sReferenceMethod
        End Get
        Set(ByVal Value As String)
            sReferenceMethod = Value
        End Set
    End Property

    ''' <summary>
    ''' All standards records. Indexes below StandardCnt1 are listed under optStandard, and indexes
    ''' from StandardCnt1 up to StandardCnt2 - 1 under optOtherStandard. A record with a positive
    ''' MaxLength is treated as a channel standard whose loss parameters come from a separate link
    ''' record.
    ''' </summary>
    Private aStandards() As LTStandards
    ''' <summary>
    ''' Split point and end of the two lists in aStandards; when StandardCnt1 is not below
    ''' StandardCnt2, Load disables optOtherStandard.
    ''' </summary>
    Private StandardCnt1 As Integer
    Private StandardCnt2 As Integer

    ''' <summary>
    ''' True once the user accepts a standard whose wavelengths differ from the current set;
    ''' SaveAndVerify then replaces wlCnt and Wavelen with the standard's values, and
    ''' SavePassfailParas copies them out.
    ''' </summary>
    Private WavelengthsChanged As Boolean = False
    ''' <summary>
    ''' Set by SaveAndVerify when the test type moves to or from a channel test, or when the
    ''' average/worst-case choice flips; it is copied into WlPassFail for the caller.
    ''' </summary>
    Private FormulaChanged As Boolean = False
    ''' <summary>
    ''' Absolute index into aStandards, not a combo index: for the second list the combo index is
    ''' offset by StandardCnt1.
    ''' </summary>
    Private iStandardIndex As Integer
    ''' <summary>
    ''' Test type implied by the current choice: ChannelTest for standards with a MaxLength,
    ''' LinkTest for other standards, OtherTest for custom and simple limits.
    ''' </summary>
    Private iChanLinkTest As LossTestType

    ''' <summary>
    ''' Wavelengths currently in force; five slots, though the slot loops show and use at most four.
    ''' </summary>
    Private Wavelen(4) As Integer
    ''' <summary>
    ''' Working copy of the pass/fail settings. PassFailFormula 0 means a listed standard, 1 custom
    ''' losses and 2 simple limits, and the edit handlers only write the fields that belong to the
    ''' active formula.
    ''' </summary>
    Private WlPassFail As PassFailSettingData
    ''' <summary>
    ''' wlCnt is the accepted wavelength count, while TempwlCnt is the number of slots shown, which
    ''' CheckWavelenMatch sets to the selected standard's count even before the user confirms.
    ''' </summary>
    Private wlCnt As Integer
    Private TempwlCnt As Integer
    ''' <summary>
    ''' Fibre count at Load, used both to restore invalid txtNoFibres input and to detect a
    ''' reduction on save.
    ''' </summary>
    Private iPreFibreCount As Integer

    ''' <summary>
    ''' Indexes of the two records that FindLinkDataRecord tries, in this order, when a main-list
    ''' channel standard needs link loss data; SetStandards sets them to 0 and 1.
    ''' </summary>
    Private LinkLossMM As Integer
    Private LinkLossSM As Integer
    ''' <summary>
    ''' Record that supplies the splice, connector, device, attenuation and ORL values for the
    ''' selected standard; it is -1 until a standard is chosen, and RecalcLimitVal then does nothing
    ''' under formula 0.
    ''' </summary>
    Private iLinkIndex As Integer = -1
    ''' <summary>
    ''' Raised while code rewrites txtRefMethod, so that its LostFocus handler does not run
    ''' CheckCord again.
    ''' </summary>
    Private DoNotRespond As Boolean = False
    ''' <summary>
    ''' Raised while code fills controls; the LostFocus handlers then return early instead of
    ''' storing values or recalculating, and txtLength_LostFocus ignores the event entirely.
    ''' </summary>
    Private bInit As Boolean


#Region " Windows Form Designer generated code "
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Loads the standards table. It must run before the form loads, since Load and the combo
    ''' handlers index aStandards by iStandardIndex. The first iCnt1 records form the main list, and
    ''' the rest up to iCnt2 form the second list.
    ''' </summary>
    Public Sub SetStandards(ByVal stnd() As LTStandards, ByVal iCnt1 As Integer, ByVal iCnt2 As Integer, ByVal iStd As Integer)
        ' Rejects a negative first count, a second count below the first, or an empty table.
        ' Example: iCnt1 = 3 and iCnt2 = 2 fall back to the single default record.
        If ((iCnt1 < 0) Or (iCnt2 < iCnt1) Or (iCnt2 <= 0)) Then
            StandardCnt1 = 0
            StandardCnt2 = 1
            ' The default record sits at index 0 with StandardCnt1 = 0 and StandardCnt2 = 1, so it
            ' appears only in the second list; iStandardIndex keeps whatever value it had.
            ReDim aStandards(1)
            ReDim aStandards(0).WavelengLoss(4)
            RaiseEvent GetDefaultStandard(aStandards(0))
        Else
            Dim i As Integer
            StandardCnt1 = iCnt1
            StandardCnt2 = iCnt2
            ReDim aStandards(iCnt2)
            For i = 0 To (iCnt2 - 1)
                ReDim aStandards(i).WavelengLoss(4)
                aStandards(i) = stnd(i)
            Next
            ' Only the valid branch records the caller's chosen index, which Load uses to reselect
            ' the standard.
            iStandardIndex = iStd
        End If
        LinkLossMM = 0
        LinkLossSM = 1
    End Sub
    ''' <summary>
    ''' Copies the caller's wavelengths and pass/fail data in before Show. Only the first
    ''' NumOfWavelength entries are copied, and Wavelen has five slots, so that count is expected to
    ''' be five or less.
    ''' </summary>
    Public Sub SetPassfailParas(ByVal ltSetting As LossTestingSettings)
        Dim i As Integer

        wlCnt = ltSetting.NumOfWavelength
        For i = 0 To wlCnt - 1
            Wavelen(i) = ltSetting.Wavelength(i)
        Next
        WlPassFail = ltSetting.PassFail
    End Sub
    ''' <summary>
    ''' Writes the edited pass/fail data back into the ByRef settings. The wavelength count and list
    ''' are overwritten only when a standard with different wavelengths was accepted; otherwise the
    ''' caller's wavelengths stay as they were.
    ''' </summary>
    Public Sub SavePassfailParas(ByRef Settings As LossTestingSettings)
        Dim i As Integer
        Settings.PassFail = WlPassFail
        If WavelengthsChanged Then
            Settings.NumOfWavelength = wlCnt
            For i = 0 To (wlCnt - 1)
                Settings.Wavelength(i) = Wavelen(i)
            Next
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Default ORL for a slot whose ORL box is empty, chosen from that slot's label text: 20 when
    ''' NumFilter yields 850 or 1300, and 35 for any other result, such as 1550.
    ''' </summary>
    Private Function GetDefaultORL(ByVal sText As String) As Double
        Dim WaveLen As Double
        WaveLen = NumFilter(sText)
        If WaveLen = 850 Or WaveLen = 1300 Then
            GetDefaultORL = 20
        Else
            GetDefaultORL = 35
        End If
    End Function

    ''' <summary>
    ''' Validates the form and copies it into the public fields and WlPassFail, returning True only
    ''' when every step passes. bFromOk adds the check that a standard is selected under formula 0,
    ''' so cmdPrev can save a partial state. Any conversion error, such as non-numeric text in
    ''' txtNoFibres, lands in the Catch and returns False.
    ''' </summary>
    Private Function SaveAndVerify(ByVal bFromOk As Boolean) As Boolean
        Dim tmpdblORPLoss As Double
        Dim i As Integer
        Dim txtORPLoss As TextBox
        Dim txtLimitValue As TextBox
        Dim lblFibreAtten As Label
        Dim txtFibreAtten As TextBox
        Dim txtChanLoss As TextBox

        SaveAndVerify = False
        ' CheckCord runs first; it shows its own message and may rewrite txtRefMethod before
        ' sReferenceMethod is built from it below.
        If CheckCord() = False Then Exit Function
        Try
            ' Only formula 0 with a standard that has a MaxLength can fail this check.
            If CheckCableLengthLimit() = False Then
                MsgBox(Me.zzzMenuItem5.Text, MsgBoxStyle.Exclamation)
                Exit Function
            End If

            Me.FibreCount = CInt(Me.txtNoFibres.Text)
            'if numer of wavelength can't be changed, delete following 4 lines
            If Me.optCustom.Checked Or Me.optSimpleLimit.Checked Then
                Me.WavelengthsChanged = False
            End If
            ' Reducing the fibre count asks for confirmation, except when the wavelengths change
            ' or DoDlgSetup is set. Example: 12 fibres at Load and 8 entered; if the answer is No,
            ' nothing is saved.
            If (Me.iPreFibreCount > Me.FibreCount) And (Me.WavelengthsChanged = False) And (DoDlgSetup = False) Then
                If MsgBox(Me.zzzMenuItem17.Text, MsgBoxStyle.YesNo) <> MsgBoxResult.Yes Then
                    Exit Function
                End If
            End If
            Me.FibreLength = DVal(Me.txtLength.Text)
            Me.LengthUnit = Me.chkLength.Checked
            Me.ConnectorCount = CInt(Me.txtConnectors.Text)
            Me.SpliceCount = CInt(Me.txtSplices.Text)
            Me.DeviceCount = CInt(Me.txtDevices.Text)
            Me.sFibreType = Me.txtFibreType.Text
            Me.sConnectorTypeA = Me.txtConnectorTypeA.Text
            Me.sConnectorTypeB = Me.txtConnectorTypeB.Text
            ' The reference method is stored as the typed number plus the text of zzzMenuItem10,
            ' the same form Load builds as a default.
            Me.sReferenceMethod = Me.txtRefMethod.Text + " " + Me.zzzMenuItem10.Text
            If Me.optNoConsecutive.Checked Then
                Me.FibreIDConsecutive = False
            Else
                ' Both start IDs must pass AlphaNumCheck before consecutive numbering is accepted;
                ' when the option is off, the IDs are not stored.
                If (AlphaNumCheck(Me.txtFibreID1.Text) And AlphaNumCheck(Me.txtFibreID2.Text)) = False Then
                    MsgBox(Me.zzzMenuItem19.Text, MsgBoxStyle.Exclamation)
                    Exit Function
                End If
                Me.FibreIDConsecutive = True
                Me.FibreIDStart1 = Me.txtFibreID1.Text
                Me.FibreIDStart2 = Me.txtFibreID2.Text
            End If

            ' Sets the formula from the option buttons. Simple limits leave the per-component
            ' losses untouched, while the custom and standard branches both read them back from
            ' the text boxes.
            If Me.optSimpleLimit.Checked Then
                Me.WlPassFail.PassFailFormula = 2
            Else
                If Me.optCustom.Checked Then
                    Me.WlPassFail.PassFailFormula = 1
                Else
                    ' Under a standard option, OK without a combo selection is refused, with one
                    ' of two messages depending on whether a standard option is checked.
                    If bFromOk And Me.cboStandards.SelectedIndex = -1 Then
                        If (Me.optStandard.Checked Or Me.optOtherStandard.Checked) Then
                            MsgBox(Me.zzzMenuItem13.Text, MsgBoxStyle.Exclamation)
                        Else
                            MsgBox(Me.zzzMenuItem14.Text, MsgBoxStyle.Exclamation)
                        End If
                        Exit Function
                    End If
                    ' Records which standard the limits came from, so Load can reselect it next
                    ' time.
                    WlPassFail.PassFailFormula = 0
                    WlPassFail.iStandardIndex = iStandardIndex
                End If
                WlPassFail.SL = DVal(txtSpliceLoss.Text)
                WlPassFail.CT = DVal(txtConnectorLoss.Text)
                WlPassFail.CL = DVal(txtConnectorLossOther.Text)
                WlPassFail.DL = DVal(txtDeviceLoss.Text)
                WlPassFail.UA = DVal(txtUncertainty.Text)
            End If

            ' Per-slot values, for the shown wavelengths only. An empty ORL box falls back to
            ' GetDefaultORL of the slot label; otherwise CDbl throws on non-numeric text and the
            ' save fails through the Catch.
            For i = 0 To Me.TempwlCnt - 1
                Select Case i
                    Case 0
                        txtORPLoss = Me.txtORLLoss1
                        txtLimitValue = Me.txtLimitValue1
                        lblFibreAtten = Me.lblFibreAtten1
                        txtFibreAtten = Me.txtFibreAttenuation1
                        txtChanLoss = Me.txtChanLoss1
                    Case 1
                        txtORPLoss = Me.txtORLLoss2
                        txtLimitValue = Me.txtLimitValue2
                        lblFibreAtten = Me.lblFibreAtten2
                        txtFibreAtten = Me.txtFibreAttenuation2
                        txtChanLoss = Me.txtChanLoss2
                    Case 2
                        txtORPLoss = Me.txtORLLoss3
                        txtLimitValue = Me.txtLimitValue3
                        lblFibreAtten = Me.lblFibreAtten3
                        txtFibreAtten = Me.txtFibreAttenuation3
                        txtChanLoss = Me.txtChanLoss3
                    Case 3
                        txtORPLoss = Me.txtORLLoss4
                        txtLimitValue = Me.txtLimitValue4
                        lblFibreAtten = Me.lblFibreAtten4
                        txtFibreAtten = Me.txtFibreAttenuation4
                        txtChanLoss = Me.txtChanLoss4
                    Case Else
                        Continue For
                End Select
                If txtORPLoss.Text <> "" Then
                    tmpdblORPLoss = CDbl(txtORPLoss.Text)
                Else
                    tmpdblORPLoss = GetDefaultORL(lblFibreAtten.Text)
                End If
                ' Simple limits store the limit and ORL into the SimpleLimit fields; the other
                ' formulas store attenuation and ORL into FA and OL, and store ML only when a
                ' channel loss is shown.
                If Me.optSimpleLimit.Checked Then
                    Me.WlPassFail.WL(i).SimpleLimit = CDbl(txtLimitValue.Text)
                    Me.WlPassFail.WL(i).SimpleLimitR = tmpdblORPLoss
                Else
                    Me.WlPassFail.WL(i).FA = CDbl(txtFibreAtten.Text)
                    Me.WlPassFail.WL(i).OL = tmpdblORPLoss
                    If txtChanLoss.Text <> "" Then Me.WlPassFail.WL(i).ML = CDbl(txtChanLoss.Text)
                End If
            Next

            ' The new wavelengths come from the selected standard, so this step relies on
            ' iStandardIndex still pointing at it.
            If Me.WavelengthsChanged Then
                Me.wlCnt = Me.TempwlCnt
                For i = 0 To wlCnt - 1
                    Wavelen(i) = Me.aStandards(iStandardIndex).WavelengLoss(i).Wavelength
                Next
            End If
            ' Example: moving from a link standard to a channel standard marks FormulaChanged,
            ' while moving between LinkTest and OtherTest updates the type without marking it.
            If Me.iChanLinkTest <> Me.WlPassFail.ChanLinkTest Then
                If Me.iChanLinkTest = LossTestType.ChannelTest Or Me.WlPassFail.ChanLinkTest = LossTestType.ChannelTest Then
                    Me.FormulaChanged = True
                End If
                Me.WlPassFail.ChanLinkTest = Me.iChanLinkTest
            End If
            ' The comparison comes before the assignment below, so the flag reflects a real
            ' change.
            If Me.WlPassFail.AvePassFailIL <> Me.optAverage.Checked Then
                Me.FormulaChanged = True
            End If
            Me.WlPassFail.AvePassFailIL = Me.optAverage.Checked
            Me.WlPassFail.WavelengthsChanged = Me.WavelengthsChanged
            Me.WlPassFail.FormulaChanged = Me.FormulaChanged
            SaveAndVerify = True
        Catch ex As Exception
            GerrorMessenger(ModNum, 1, ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Reverts non-numeric, zero or negative input to the count at Load; FibreCount itself is only
    ''' read from the box on save.
    ''' </summary>
    Private Sub txtNoFibres_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtNoFibres.LostFocus
        If Not IsNumeric(Me.txtNoFibres.Text) Then
            Me.txtNoFibres.Text = CStr(Me.iPreFibreCount)
        Else
            If CInt(Me.txtNoFibres.Text) <= 0 Then
                Me.txtNoFibres.Text = CStr(Me.iPreFibreCount)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Ignored while bInit is set. Non-numeric or non-positive input reverts to FibreLength. A
    ''' length over the standard's maximum is reported and replaced with 0; otherwise FibreLength is
    ''' updated and the limits are recalculated.
    ''' </summary>
    Private Sub txtLength_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtLength.LostFocus
        If bInit Then Exit Sub
        If Not IsNumeric(Me.txtLength.Text) Then
            Me.txtLength.Text = Me.FibreLength
        Else
            If CDbl(Me.txtLength.Text) <= 0 Then
                Me.txtLength.Text = Me.FibreLength
            Else
                ' The reset to 0 is made with bInit raised, the same marking used for the other
                ' changes made by code.
                If CheckCableLengthLimit() = False Then
                    MsgBox(Me.zzzMenuItem5.Text, MsgBoxStyle.Exclamation)
                    bInit = True
                    Me.txtLength.Text = "0"
                    bInit = False
                    Exit Sub
                End If
                Me.FibreLength = CDbl(Me.txtLength.Text)
                Me.RecalcLimitVal()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Counts accept zero but not negatives, and invalid entries revert to the last stored count.
    ''' The bInit check comes after validation, so bad text is reverted even during code-driven
    ''' changes.
    ''' </summary>
    Private Sub txtSplices_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSplices.LostFocus
        If Not IsNumeric(Me.txtSplices.Text) Then
            Me.txtSplices.Text = Me.SpliceCount
        Else
            If CInt(Me.txtSplices.Text) < 0 Then
                Me.txtSplices.Text = Me.SpliceCount
            Else
                If bInit Then Exit Sub
                SpliceCount = CInt(Me.txtSplices.Text)
                Me.RecalcLimitVal()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same rules as txtSplices_LostFocus, here for the connector count, which also decides how
    ''' many connectors use the first-two rate in RecalcLimitVali.
    ''' </summary>
    Private Sub txtConnectors_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtConnectors.LostFocus
        If Not IsNumeric(Me.txtConnectors.Text) Then
            Me.txtConnectors.Text = Me.ConnectorCount
        Else
            If CInt(Me.txtConnectors.Text) < 0 Then
                Me.txtConnectors.Text = Me.ConnectorCount
            Else
                If bInit Then Exit Sub
                ConnectorCount = CInt(Me.txtConnectors.Text)
                Me.RecalcLimitVal()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same rules again, for the device count that RecalcLimitVali multiplies by the device loss.
    ''' </summary>
    Private Sub txtDevices_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDevices.LostFocus
        If Not IsNumeric(Me.txtDevices.Text) Then
            Me.txtDevices.Text = Me.DeviceCount
        Else
            If CInt(Me.txtDevices.Text) < 0 Then
                Me.txtDevices.Text = Me.DeviceCount
            Else
                If bInit Then Exit Sub
                DeviceCount = CInt(Me.txtDevices.Text)
                Me.RecalcLimitVal()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Loss values must be positive: zero, negative or non-numeric input reverts to the stored
    ''' WlPassFail value. The new value is stored only under the custom formula, yet limits are
    ''' recalculated under any formula, since RecalcLimitVali reads the text boxes directly. The
    ''' next three handlers follow the same pattern.
    ''' </summary>
    Private Sub txtSpliceLoss_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSpliceLoss.LostFocus
        If Not IsNumeric(Me.txtSpliceLoss.Text) Then
            Me.txtSpliceLoss.Text = Me.WlPassFail.SL
        Else
            If CDbl(Me.txtSpliceLoss.Text) <= 0 Then
                Me.txtSpliceLoss.Text = Me.WlPassFail.SL
            Else
                If bInit Then Exit Sub
                If Me.WlPassFail.PassFailFormula = 1 Then Me.WlPassFail.SL = CDbl(Me.txtSpliceLoss.Text)
                Me.RecalcLimitVal()
            End If
        End If
    End Sub

    Private Sub txtConnectorLoss_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtConnectorLoss.LostFocus
        If Not IsNumeric(Me.txtConnectorLoss.Text) Then
            Me.txtConnectorLoss.Text = Me.WlPassFail.CT
        Else
            If CDbl(Me.txtConnectorLoss.Text) <= 0 Then
                Me.txtConnectorLoss.Text = Me.WlPassFail.CT
            Else
                If bInit Then Exit Sub
                If Me.WlPassFail.PassFailFormula = 1 Then Me.WlPassFail.CT = CDbl(Me.txtConnectorLoss.Text)
                Me.RecalcLimitVal()
            End If
        End If
    End Sub

    Private Sub txtConnectorLossOther_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtConnectorLossOther.LostFocus
        If Not IsNumeric(Me.txtConnectorLossOther.Text) Then
            Me.txtConnectorLossOther.Text = Me.WlPassFail.CL
        Else
            If CDbl(Me.txtConnectorLossOther.Text) <= 0 Then
                Me.txtConnectorLossOther.Text = Me.WlPassFail.CL
            Else
                If bInit Then Exit Sub
                If Me.WlPassFail.PassFailFormula = 1 Then Me.WlPassFail.CL = CDbl(Me.txtConnectorLossOther.Text)
                Me.RecalcLimitVal()
            End If
        End If
    End Sub

    Private Sub txtDeviceLoss_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDeviceLoss.LostFocus
        If Not IsNumeric(Me.txtDeviceLoss.Text) Then
            Me.txtDeviceLoss.Text = Me.WlPassFail.DL
        Else
            If CDbl(Me.txtDeviceLoss.Text) <= 0 Then
                Me.txtDeviceLoss.Text = Me.WlPassFail.DL
            Else
                If bInit Then Exit Sub
                If Me.WlPassFail.PassFailFormula = 1 Then Me.WlPassFail.DL = CDbl(Me.txtDeviceLoss.Text)
                Me.RecalcLimitVal()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Unlike the other losses, uncertainty accepts zero and negative numbers; only non-numeric
    ''' text is reverted.
    ''' </summary>
    Private Sub txtUncertainty_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtUncertainty.LostFocus
        If Not IsNumeric(Me.txtUncertainty.Text) Then
            Me.txtUncertainty.Text = Me.WlPassFail.UA
        Else
            If bInit Then Exit Sub
            If Me.WlPassFail.PassFailFormula = 1 Then Me.WlPassFail.UA = CDbl(Me.txtUncertainty.Text)
            Me.RecalcLimitVal()
        End If
    End Sub

    ''' <summary>
    ''' Slot 1 attenuation follows the same positive-value rule; under formula 0 the box is
    ''' read-only and is filled from the link record.
    ''' </summary>
    Private Sub txtFibreAttenuation1_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtFibreAttenuation1.LostFocus
        If Not IsNumeric(Me.txtFibreAttenuation1.Text) Then
            Me.txtFibreAttenuation1.Text = Me.WlPassFail.WL(0).FA
        Else
            If CDbl(Me.txtFibreAttenuation1.Text) <= 0 Then
                Me.txtFibreAttenuation1.Text = Me.WlPassFail.WL(0).FA
            Else
                If bInit Then Exit Sub
                If Me.WlPassFail.PassFailFormula = 1 Then Me.WlPassFail.WL(0).FA = CDbl(Me.txtFibreAttenuation1.Text)
                Me.RecalcLimitVal()
            End If
        End If
    End Sub

    Private Sub txtFibreAttenuation2_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtFibreAttenuation2.LostFocus
        ' Slots beyond the shown wavelength count are kept empty. The same rule applies to
        ' the other slot 2 to 4 handlers.
        If Me.TempwlCnt < 2 Then
            Me.txtFibreAttenuation2.Text = ""
            Exit Sub
        End If
        If Not IsNumeric(Me.txtFibreAttenuation2.Text) Then
            Me.txtFibreAttenuation2.Text = Me.WlPassFail.WL(1).FA
        Else
            If CDbl(Me.txtFibreAttenuation2.Text) <= 0 Then
                Me.txtFibreAttenuation2.Text = Me.WlPassFail.WL(1).FA
            Else
                If bInit Then Exit Sub
                If Me.WlPassFail.PassFailFormula = 1 Then Me.WlPassFail.WL(1).FA = CDbl(Me.txtFibreAttenuation2.Text)
                Me.RecalcLimitVal()
            End If
        End If
    End Sub

    Private Sub txtFibreAttenuation3_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtFibreAttenuation3.LostFocus
        If Me.TempwlCnt < 3 Then
            Me.txtFibreAttenuation3.Text = ""
            Exit Sub
        End If
        If Not IsNumeric(Me.txtFibreAttenuation3.Text) Then
            Me.txtFibreAttenuation3.Text = Me.WlPassFail.WL(2).FA
        Else
            If CDbl(Me.txtFibreAttenuation3.Text) <= 0 Then
                Me.txtFibreAttenuation3.Text = Me.WlPassFail.WL(2).FA
            Else
                If bInit Then Exit Sub
                If Me.WlPassFail.PassFailFormula = 1 Then Me.WlPassFail.WL(2).FA = CDbl(Me.txtFibreAttenuation3.Text)
                Me.RecalcLimitVal()
            End If
        End If
    End Sub

    Private Sub txtFibreAttenuation4_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtFibreAttenuation4.LostFocus
        If Me.TempwlCnt < 4 Then
            Me.txtFibreAttenuation4.Text = ""
            Exit Sub
        End If
        If Not IsNumeric(Me.txtFibreAttenuation4.Text) Then
            Me.txtFibreAttenuation4.Text = Me.WlPassFail.WL(3).FA
        Else
            If CDbl(Me.txtFibreAttenuation4.Text) <= 0 Then
                Me.txtFibreAttenuation4.Text = Me.WlPassFail.WL(3).FA
            Else
                If bInit Then Exit Sub
                If Me.WlPassFail.PassFailFormula = 1 Then Me.WlPassFail.WL(3).FA = CDbl(Me.txtFibreAttenuation4.Text)
                Me.RecalcLimitVal()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Simple limit for slot 1. Any numeric value stays in the box but is stored only under formula
    ''' 2, where these boxes are editable. No recalculation follows, since simple limits are typed,
    ''' not derived.
    ''' </summary>
    Private Sub txtLimitValue1_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtLimitValue1.LostFocus
        If Not IsNumeric(Me.txtLimitValue1.Text) Then
            Me.txtLimitValue1.Text = Me.WlPassFail.WL(0).SimpleLimit
        Else
            If bInit Then Exit Sub
            If Me.WlPassFail.PassFailFormula = 2 Then Me.WlPassFail.WL(0).SimpleLimit = CDbl(Me.txtLimitValue1.Text)
        End If
    End Sub

    Private Sub txtLimitValue2_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtLimitValue2.LostFocus
        If Me.TempwlCnt < 2 Then
            Me.txtLimitValue2.Text = ""
            Exit Sub
        End If
        If Not IsNumeric(Me.txtLimitValue2.Text) Then
            Me.txtLimitValue2.Text = Me.WlPassFail.WL(1).SimpleLimit
        Else
            If bInit Then Exit Sub
            If Me.WlPassFail.PassFailFormula = 2 Then Me.WlPassFail.WL(1).SimpleLimit = CDbl(Me.txtLimitValue2.Text)
        End If
    End Sub

    Private Sub txtLimitValue3_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtLimitValue3.LostFocus
        If Me.TempwlCnt < 3 Then
            Me.txtLimitValue3.Text = ""
            Exit Sub
        End If
        If Not IsNumeric(Me.txtLimitValue3.Text) Then
            Me.txtLimitValue3.Text = Me.WlPassFail.WL(2).SimpleLimit
        Else
            If bInit Then Exit Sub
            If Me.WlPassFail.PassFailFormula = 2 Then Me.WlPassFail.WL(2).SimpleLimit = CDbl(Me.txtLimitValue3.Text)
        End If
    End Sub

    Private Sub txtLimitValue4_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtLimitValue4.LostFocus
        If Me.TempwlCnt < 4 Then
            Me.txtLimitValue4.Text = ""
            Exit Sub
        End If
        If Not IsNumeric(Me.txtLimitValue4.Text) Then
            Me.txtLimitValue4.Text = Me.WlPassFail.WL(3).SimpleLimit
        Else
            If bInit Then Exit Sub
            If Me.WlPassFail.PassFailFormula = 2 Then Me.WlPassFail.WL(3).SimpleLimit = CDbl(Me.txtLimitValue4.Text)
        End If
    End Sub

    ''' <summary>
    ''' The ORL box serves two formulas: its revert value and its target field are OL under custom,
    ''' and SimpleLimitR otherwise.
    ''' </summary>
    Private Sub txtORLLoss1_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtORLLoss1.LostFocus
        If Not IsNumeric(Me.txtORLLoss1.Text) Then
            If Me.WlPassFail.PassFailFormula = 1 Then
                Me.txtORLLoss1.Text = Me.WlPassFail.WL(0).OL
            Else
                Me.txtORLLoss1.Text = Me.WlPassFail.WL(0).SimpleLimitR
            End If
        Else
            If bInit Then Exit Sub
            If Me.WlPassFail.PassFailFormula = 1 Then Me.WlPassFail.WL(0).OL = CDbl(Me.txtORLLoss1.Text)
            If Me.WlPassFail.PassFailFormula = 2 Then Me.WlPassFail.WL(0).SimpleLimitR = CDbl(Me.txtORLLoss1.Text)
        End If
    End Sub

    Private Sub txtORLLoss2_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtORLLoss2.LostFocus
        If Me.TempwlCnt < 2 Then
            Me.txtORLLoss2.Text = ""
            Exit Sub
        End If
        If Not IsNumeric(Me.txtORLLoss2.Text) Then
            If Me.WlPassFail.PassFailFormula = 1 Then
                Me.txtORLLoss2.Text = Me.WlPassFail.WL(1).OL
            Else
                Me.txtORLLoss2.Text = Me.WlPassFail.WL(1).SimpleLimitR
            End If
        Else
            If bInit Then Exit Sub
            If Me.WlPassFail.PassFailFormula = 1 Then Me.WlPassFail.WL(1).OL = CDbl(Me.txtORLLoss2.Text)
            If Me.WlPassFail.PassFailFormula = 2 Then Me.WlPassFail.WL(1).SimpleLimitR = CDbl(Me.txtORLLoss2.Text)
        End If
    End Sub

    Private Sub txtORLLoss3_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtORLLoss3.LostFocus
        If Me.TempwlCnt < 3 Then
            Me.txtORLLoss3.Text = ""
            Exit Sub
        End If
        If Not IsNumeric(Me.txtORLLoss3.Text) Then
            If Me.WlPassFail.PassFailFormula = 1 Then
                Me.txtORLLoss3.Text = Me.WlPassFail.WL(2).OL
            Else
                Me.txtORLLoss3.Text = Me.WlPassFail.WL(2).SimpleLimitR
            End If
        Else
            If bInit Then Exit Sub
            If Me.WlPassFail.PassFailFormula = 1 Then Me.WlPassFail.WL(2).OL = CDbl(Me.txtORLLoss3.Text)
            If Me.WlPassFail.PassFailFormula = 2 Then Me.WlPassFail.WL(2).SimpleLimitR = CDbl(Me.txtORLLoss3.Text)
        End If
    End Sub

    Private Sub txtORLLoss4_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtORLLoss4.LostFocus
        If Me.TempwlCnt < 4 Then
            Me.txtORLLoss4.Text = ""
            Exit Sub
        End If
        If Not IsNumeric(Me.txtORLLoss4.Text) Then
            If Me.WlPassFail.PassFailFormula = 1 Then
                Me.txtORLLoss4.Text = Me.WlPassFail.WL(3).OL
            Else
                Me.txtORLLoss4.Text = Me.WlPassFail.WL(3).SimpleLimitR
            End If
        Else
            If bInit Then Exit Sub
            If Me.WlPassFail.PassFailFormula = 1 Then Me.WlPassFail.WL(3).OL = CDbl(Me.txtORLLoss4.Text)
            If Me.WlPassFail.PassFailFormula = 2 Then Me.WlPassFail.WL(3).SimpleLimitR = CDbl(Me.txtORLLoss4.Text)
        End If
    End Sub

    ''' <summary>
    ''' Checks txtRefMethod against txtAllowedRefConfig and returns False only when a numeric method
    ''' is absent from a non-empty allowed list. Non-numeric text is replaced with the first
    ''' character of the allowed list, or with "1" when the list is empty, and counts as valid. The
    ''' match is a substring test: with an allowed list of "1,3", "2" fails and "3" passes.
    ''' </summary>
    Private Function CheckCord() As Boolean
        CheckCord = True
        Try
            If IsNumeric(Me.txtRefMethod.Text) Then
                If Me.txtAllowedRefConfig.Text = "" Then Exit Function
                If InStr(Me.txtAllowedRefConfig.Text, Me.txtRefMethod.Text) <= 0 Then
                    MsgBox(Me.zzzMenuItem9.Text + Me.txtAllowedRefConfig.Text + " " + Me.zzzMenuItem10.Text, MsgBoxStyle.Exclamation)
                    CheckCord = False
                End If
            Else
                If Me.txtAllowedRefConfig.Text <> "" Then
                    Me.txtRefMethod.Text = Microsoft.VisualBasic.Left(Me.txtAllowedRefConfig.Text, 1)
                Else
                    Me.txtRefMethod.Text = "1"
                End If
            End If
        Catch ex As Exception
            GerrorMessenger(ModNum, 2, ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' DoNotRespond stops the reset text from re-entering this handler. After the check, the
    ''' uncertainty is recomputed for whatever method is now in the box.
    ''' </summary>
    Private Sub txtRefMethod_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtRefMethod.LostFocus
        If Me.DoNotRespond = True Then Exit Sub
        If CheckCord() = False Then
            DoNotRespond = True
            Me.txtRefMethod.Text = Microsoft.VisualBasic.Left(Me.txtAllowedRefConfig.Text, 1)
            DoNotRespond = False
        End If
        Me.txtUncertainty.Text = Me.UpdateUncertainty()
    End Sub

    ''' <summary>
    ''' Switching the unit relabels the length fields and shows the maximum length in the new unit,
    ''' then re-checks the entered length. An overlong length is reset to 0 here without a message,
    ''' whereas txtLength_LostFocus shows one.
    ''' </summary>
    Private Sub chkLength_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkLength.Click
        Me.LengthUnit = Me.chkLength.Checked
        Me.lblLength.Text = Me.zzzMenuItem1.Text + " (" + Me.GetLengthUnit + ")"
        Me.lblMaxLength.Text = Me.zzzMenuItem2.Text + " (" + Me.GetLengthUnit + ")"
        Me.txtMaxLength.Text = Me.GetMaxLength
        If Not IsNumeric(Me.txtLength.Text) Then Exit Sub
        If CheckCableLengthLimit() = False Then
            bInit = True
            Me.txtLength.Text = "0"
            bInit = False
            Exit Sub
        End If
        Me.FibreLength = CDbl(Me.txtLength.Text)
        Me.RecalcLimitVal()
    End Sub

    ''' <summary>
    ''' The change flags are set only after a successful save. Example: length unchanged at 500 and
    ''' splices changed from 2 to 3 give iChangeFL_NS_NC = 2 if bFL_NS_NC_Check is set, and 1
    ''' otherwise. Setting DialogResult to OK closes the modal dialog.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        If SaveAndVerify(True) Then
            bChangeLengthUnit = (LengthUnit <> bPreUnit)
            If FibreLength = dPreLength And SpliceCount = iPreSplices And ConnectorCount = iPreConnectors Then
                iChangeFL_NS_NC = 0
            Else
                iChangeFL_NS_NC = IIf(bFL_NS_NC_Check, 2, 1)
            End If
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
        End If
    End Sub


    ''' <summary>
    ''' Saves without requiring a standard selection and ignores the result, then shows
    ''' UIFormProgress; Show makes this button visible only when DoDlgSetup is set.
    ''' </summary>
    Private Sub cmdPrev_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrev.Click
        SaveAndVerify(False)
        UIFormProgress.Show()
    End Sub

    ''' <summary>
    ''' Refreshes the displayed limits from the current text boxes. Formula 0 also copies the link
    ''' record's ORLLoss into each ORL box, formula 1 writes only the limits, and formula 2 is left
    ''' alone because its limits are typed. Under formula 0 nothing happens before a link record is
    ''' found.
    ''' </summary>
    Private Sub RecalcLimitVal()
        Dim i As Integer
        Dim txtLimit As TextBox
        Dim txtORPLoss As TextBox
        If (Me.WlPassFail.PassFailFormula = 0) And (Me.iLinkIndex < 0) Then Exit Sub

        ' bInit makes the LostFocus handlers ignore these text changes made by code; the Finally
        ' clears it even on the early exits.
        bInit = True
        Try
            For i = 0 To TempwlCnt - 1
                Select Case i
                    Case 0
                        txtLimit = txtLimitValue1
                        txtORPLoss = txtORLLoss1
                    Case 1
                        txtLimit = txtLimitValue2
                        txtORPLoss = txtORLLoss2
                    Case 2
                        txtLimit = txtLimitValue3
                        txtORPLoss = txtORLLoss3
                    Case 3
                        txtLimit = txtLimitValue4
                        txtORPLoss = txtORLLoss4
                    Case Else
                        MsgBox("Not implemented for wavelength > 4")
                        Exit Sub
                End Select
                If Me.WlPassFail.PassFailFormula = 0 Then
                    txtLimit.Text = RecalcLimitVali(i)
                    txtORPLoss.Text = aStandards(Me.iLinkIndex).ORLLoss
                ElseIf Me.WlPassFail.PassFailFormula = 1 Then
                    txtLimit.Text = RecalcLimitVali(i)
                End If

            Next
        Catch ex As Exception
            GerrorMessenger(ModNum, 3, ex.Message)
        Finally
            bInit = False
        End Try
    End Sub

    ''' <summary>
    ''' Computes one slot's limit from the text boxes and counts: attenuation times scaled length,
    ''' plus splice loss times splices, connector loss, device loss times devices and uncertainty,
    ''' rounded to two decimals. Example: metric, unit unchecked, 3.5 x 500 x 0.001 = 1.75, two
    ''' splices at 0.3 = 0.6, two connectors at 0.75 = 1.5, no devices and uncertainty 0 give 3.85.
    ''' </summary>
    Private Function RecalcLimitVali(ByVal ith As Integer) As Double
        Dim ConnectorLoss As Double
        Dim FALength As Double
        Dim txtFibreAtten As TextBox
        Select Case ith
            Case 0
                txtFibreAtten = Me.txtFibreAttenuation1
            Case 1
                txtFibreAtten = Me.txtFibreAttenuation2
            Case 2
                txtFibreAtten = Me.txtFibreAttenuation3
            Case 3
                txtFibreAtten = Me.txtFibreAttenuation4
            Case Else
                txtFibreAtten = Nothing
        End Select

        ' The first two connectors use txtConnectorLoss and any beyond them use
        ' txtConnectorLossOther. Example: 4 connectors at 0.75 and 0.3 give 1.5 + 0.6 = 2.1.
        If Me.ConnectorCount <= 2 Then
            ConnectorLoss = DVal(Me.txtConnectorLoss.Text) * Me.ConnectorCount
        Else
            ConnectorLoss = DVal(Me.txtConnectorLoss.Text) * 2 + DVal(Me.txtConnectorLossOther.Text) * (Me.ConnectorCount - 2)
        End If
        ' RecalcLimitVal only passes 0 to 3, so one of the four boxes is selected above.
        FALength = DVal(txtFibreAtten.Text) * Me.FibreLength
        ' With the length checkbox set, the length is used as entered; otherwise it is scaled by
        ' 0.001 in metric mode and by 0.0001894 in the other mode.
        If bMetric Then
            If Me.chkLength.Checked = False Then FALength *= 0.001
        Else
            If Me.chkLength.Checked = False Then FALength *= 0.0001894
        End If
        RecalcLimitVali = Format(FALength + DVal(Me.txtSpliceLoss.Text) * Me.SpliceCount + ConnectorLoss + DVal(Me.txtDeviceLoss.Text) * Me.DeviceCount + DVal(Me.txtUncertainty.Text), "#0.00")
    End Function

    ''' <summary>
    ''' Sets TempwlCnt to the number of leading positive wavelengths in the selected standard, at
    ''' most four. Returns an empty string when that count equals wlCnt and each of those
    ''' wavelengths is in Wavelen, in any order. Otherwise it returns the standard's wavelengths
    ''' read so far, each after a space, for the confirmation message.
    ''' </summary>
    Private Function CheckWavelenMatch() As String
        Dim i As Integer
        Dim j As Integer
        Dim bOK As Boolean
        CheckWavelenMatch = ""
        Me.TempwlCnt = 4
        For i = 0 To 3
            If Me.aStandards(Me.iStandardIndex).WavelengLoss(i).Wavelength > 0 Then
                CheckWavelenMatch += " " + CStr(Me.aStandards(Me.iStandardIndex).WavelengLoss(i).Wavelength)
            Else
                ' Example: a standard with 850, 1300, 0 and wlCnt 1 stops here and returns " 850
                ' 1300"; with wlCnt 2 it goes on to the membership test.
                Me.TempwlCnt = i
                If i <> Me.wlCnt Then
                    Exit Function
                End If
                Exit For
            End If
        Next
        ' Reached with all four wavelengths positive, this catches a current count below four.
        If Me.TempwlCnt <> Me.wlCnt Then Exit Function
        ' Example: a standard with 850, 1300 matches a current set of 1300, 850; against 850, 1310
        ' it returns " 850 1300".
        For i = 0 To Me.TempwlCnt - 1
            bOK = False
            For j = 0 To Me.TempwlCnt - 1
                If Me.aStandards(Me.iStandardIndex).WavelengLoss(i).Wavelength = Me.Wavelen(j) Then
                    bOK = True
                    Exit For
                End If
            Next
            If bOK = False Then
                Exit Function
            End If
        Next
        ' Falling through means a match, so the list built above is discarded.
        CheckWavelenMatch = ""
    End Function

    ''' <summary>
    ''' Labels the slots from the current wavelengths and sets the shown count back to wlCnt,
    ''' undoing any count that a rejected standard set in CheckWavelenMatch. Slots past wlCnt are
    ''' not cleared here; the callers run ClearPassFailData first.
    ''' </summary>
    Private Sub UpdateInitialWaveleng()
        Dim i As Integer
        For i = 0 To Me.wlCnt - 1
            Select Case i
                Case 0
                    Me.lblFibreAtten1.Text = CStr(Me.Wavelen(i)) + " nm"
                Case 1
                    Me.lblFibreAtten2.Text = CStr(Me.Wavelen(i)) + " nm"
                Case 2
                    Me.lblFibreAtten3.Text = CStr(Me.Wavelen(i)) + " nm"
                Case 3
                    Me.lblFibreAtten4.Text = CStr(Me.Wavelen(i)) + " nm"
            End Select
        Next
        Me.TempwlCnt = Me.wlCnt
    End Sub

    ''' <summary>
    ''' Labels the first TempwlCnt slots with the selected standard's wavelengths and blanks the
    ''' rest, so TempwlCnt must already hold the standard's count from CheckWavelenMatch.
    ''' </summary>
    Private Sub UpdateStdWavelengths()
        Dim i As Integer
        For i = 0 To Me.TempwlCnt - 1
            Select Case i
                Case 0
                    Me.lblFibreAtten1.Text = CStr(Me.aStandards(Me.iStandardIndex).WavelengLoss(i).Wavelength) + " nm"
                Case 1
                    Me.lblFibreAtten2.Text = CStr(Me.aStandards(Me.iStandardIndex).WavelengLoss(i).Wavelength) + " nm"
                Case 2
                    Me.lblFibreAtten3.Text = CStr(Me.aStandards(Me.iStandardIndex).WavelengLoss(i).Wavelength) + " nm"
                Case 3
                    Me.lblFibreAtten4.Text = CStr(Me.aStandards(Me.iStandardIndex).WavelengLoss(i).Wavelength) + " nm"
            End Select
        Next
        For i = TempwlCnt To 3
            Select Case i
                Case 0
                    Me.lblFibreAtten1.Text = ""
                Case 1
                    Me.lblFibreAtten2.Text = ""
                Case 2
                    Me.lblFibreAtten3.Text = ""
                Case 3
                    Me.lblFibreAtten4.Text = ""
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Reminds the user to pick an option first; the combo list is filled only by ChooseFormula.
    ''' </summary>
    Private Sub cboStandards_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboStandards.Click
        If (Me.optStandard.Checked = False) And (Me.optOtherStandard.Checked = False) And (Me.optSimpleLimit.Checked = False) Then
            MsgBox(Me.zzzMenuItem12.Text, MsgBoxStyle.Information)
        End If
    End Sub

    ''' <summary>
    ''' Applies a combo selection. Any rejection sets SelectedIndex to -1, which re-enters this
    ''' handler, and the first line then makes that call a no-op.
    ''' </summary>
    Private Sub cboStandards_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboStandards.SelectedIndexChanged
        Dim i As Integer
        Dim sText As String
        Dim WlMatchStr As String

        If Me.cboStandards.SelectedIndex = -1 Then Exit Sub
        Me.iStandardIndex = Me.cboStandards.SelectedIndex
        ' The second list shows records from StandardCnt1 on, so its combo index is shifted to the
        ' absolute index. Example: StandardCnt1 = 5 and combo index 2 give record 7.
        If Me.optOtherStandard.Checked Then
            Me.iStandardIndex += Me.StandardCnt1
        End If

        'Filter out non-wavelength-based records such as formulas
        If Me.aStandards(Me.iStandardIndex).WavelengLoss(0).Wavelength <= 0 Then
            MsgBox(Me.zzzMenuItem11.Text, MsgBoxStyle.Information)
            Me.cboStandards.SelectedIndex = -1
            Exit Sub
        End If

        ' A mismatch asks the user whether to adopt the standard's wavelengths: Yes marks them for
        ' SaveAndVerify, and No cancels the selection.
        Me.WavelengthsChanged = False
        WlMatchStr = Me.CheckWavelenMatch()
        If WlMatchStr <> "" Then
            sText = Me.zzzMenuItem7.Text + " " + WlMatchStr + ControlChars.Lf + Me.zzzMenuItem8.Text
            If MsgBox(sText, MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                Me.WavelengthsChanged = True
            Else
                Me.cboStandards.SelectedIndex = -1
                Exit Sub
            End If
        End If
        ' A standard with a MaxLength is a channel standard whose loss parameters come from a
        ' separate link record; any other standard is its own link record. The fields below mix
        ' the two: issue, reference configuration, propagation and channel loss come from the
        ' standard, while component and attenuation losses come from the link record.
        If Me.aStandards(Me.iStandardIndex).MaxLength > 0 Then
            Me.iLinkIndex = Me.FindLinkDataRecord(Me.iStandardIndex)
            If Me.iLinkIndex < 0 Then
                MsgBox(Me.zzzMenuItem18.Text, MsgBoxStyle.Critical)
                Me.cboStandards.SelectedIndex = -1
                Exit Sub
            End If
            Me.iChanLinkTest = LossTestType.ChannelTest
        Else
            Me.iLinkIndex = Me.iStandardIndex
            Me.iChanLinkTest = LossTestType.LinkTest
        End If
        ' Clears all slot boxes before only the first TempwlCnt are refilled, so values from an
        ' earlier standard with more wavelengths do not linger.
        Me.ResetWavelenParas()
        Me.lblLimitValue.Text = zzzMenuItem15.Text
        Me.txtMaxLength.Text = Me.GetMaxLength
        Me.txtPropagation.Text = Me.aStandards(Me.iStandardIndex).PropagationDelay
        Me.txtIssue.Text = Me.aStandards(Me.iStandardIndex).IssueNo
        Me.txtAllowedRefConfig.Text = Me.aStandards(Me.iStandardIndex).AllowedRefConfig
        Me.txtSpliceLoss.Text = Me.aStandards(Me.iLinkIndex).SpliceLoss
        Me.txtConnectorLoss.Text = Me.aStandards(Me.iLinkIndex).ConnectorLoss1
        Me.txtConnectorLossOther.Text = Me.aStandards(Me.iLinkIndex).ConnectorLossOther
        Me.txtDeviceLoss.Text = Me.aStandards(Me.iLinkIndex).DeviceLoss

        ' DoNotRespond keeps the txtRefMethod handler quiet while the method is forced into the
        ' new standard's allowed list.
        Me.DoNotRespond = True
        If Me.CheckCord = False Then
            Me.txtRefMethod.Text = Microsoft.VisualBasic.Left(Me.txtAllowedRefConfig.Text, 1)
        End If
        Me.DoNotRespond = False
        Me.txtUncertainty.Text = Me.UpdateUncertainty()
        If Me.aStandards(Me.iStandardIndex).AvePassFailIL Then
            Me.optAverage.Checked = True
        Else
            Me.optWorstCase.Checked = True
        End If

        For i = 0 To Me.TempwlCnt - 1
            Select Case i
                Case 0
                    Me.txtFibreAttenuation1.Text = Me.aStandards(Me.iLinkIndex).WavelengLoss(i).LossPerKm
                Case 1
                    Me.txtFibreAttenuation2.Text = Me.aStandards(Me.iLinkIndex).WavelengLoss(i).LossPerKm
                Case 2
                    Me.txtFibreAttenuation3.Text = Me.aStandards(Me.iLinkIndex).WavelengLoss(i).LossPerKm
                Case 3
                    Me.txtFibreAttenuation4.Text = Me.aStandards(Me.iLinkIndex).WavelengLoss(i).LossPerKm
            End Select
        Next
        ' Channel loss boxes are filled only for channel standards; ResetWavelenParas has already
        ' emptied them in the other case.
        If Me.iChanLinkTest = LossTestType.ChannelTest Then
            For i = 0 To Me.TempwlCnt - 1
                Select Case i
                    Case 0
                        Me.txtChanLoss1.Text = Me.aStandards(Me.iStandardIndex).WavelengLoss(i).MaxLoss
                    Case 1
                        Me.txtChanLoss2.Text = Me.aStandards(Me.iStandardIndex).WavelengLoss(i).MaxLoss
                    Case 2
                        Me.txtChanLoss3.Text = Me.aStandards(Me.iStandardIndex).WavelengLoss(i).MaxLoss
                    Case 3
                        Me.txtChanLoss4.Text = Me.aStandards(Me.iStandardIndex).WavelengLoss(i).MaxLoss
                End Select
            Next
        End If
        ' Its result is not used here; SaveAndVerify and the length handlers enforce the limit.
        ' The labels are updated before RecalcLimitVal writes the new limits.
        Me.CheckCableLengthLimit()
        Me.UpdateStdWavelengths()
        Me.RecalcLimitVal()
    End Sub

    ''' <summary>
    ''' Picks the uncertainty that matches the reference method. It finds which comma-separated
    ''' field of txtAllowedRefConfig contains the method, then returns the field at the same
    ''' position in the standard's Uncertainty string. It returns an empty string when no standard
    ''' is selected or the method is not found.
    ''' </summary>
    Private Function UpdateUncertainty() As String
        Dim i As Integer, j As Integer, k As Integer
        UpdateUncertainty = ""
        If Me.iStandardIndex < 0 Then Exit Function
        i = InStr(Me.txtAllowedRefConfig.Text, Me.txtRefMethod.Text)
        If i <= 0 Then Exit Function
        ' Counts the commas before the match to get the field number k, starting from 1. Example:
        ' an allowed list of "1,2,3" and method "2" match at position 3 with one comma before it,
        ' so k = 2.
        j = InStr(Me.txtAllowedRefConfig.Text, ",")
        k = 1
        Do Until j <= 0 Or j >= i
            k += 1
            j = InStr(j + 1, Me.txtAllowedRefConfig.Text, ",")
        Loop
        ' Walks k - 1 commas into Uncertainty; i ends at the start of the field, and j at the
        ' comma after it, or past the end for the last field. Example: "0.5,0.7,0.9" with k = 2
        ' gives i = 5 and j = 8, and the result is "0.7".
        i = 1
        j = InStr(Me.aStandards(Me.iStandardIndex).Uncertainty, ",")
        Do Until j <= 0 Or k <= 1
            i = j + 1
            k -= 1
            j = InStr(j + 1, Me.aStandards(Me.iStandardIndex).Uncertainty, ",")
        Loop
        If j <= 0 Then j = Len(aStandards(Me.iStandardIndex).Uncertainty) + 1
        UpdateUncertainty = Microsoft.VisualBasic.Right(Microsoft.VisualBasic.Left(Me.aStandards(Me.iStandardIndex).Uncertainty, j - 1), j - i)
    End Function

    ''' <summary>
    ''' Returns the record that holds link loss data for record iItem. For the main list it tries
    ''' record LinkLossMM, then LinkLossSM, and returns the first whose wavelengths equal iItem's in
    ''' each of the first TempwlCnt slots, in order, or -1 when neither matches. For the second list
    ''' each record is its own link record.
    ''' </summary>
    Private Function FindLinkDataRecord(ByVal iItem As Integer) As Integer
        Dim bOK As Boolean
        Dim i As Integer, j As Integer, ith As Integer
        If Me.optStandard.Checked Then
            For ith = 0 To 1
                bOK = True
                j = IIf(ith = 0, Me.LinkLossMM, Me.LinkLossSM)
                For i = 0 To TempwlCnt - 1
                    If IsNumeric(Me.aStandards(iItem).WavelengLoss(i).Wavelength) = False Then Exit For
                    If Me.aStandards(iItem).WavelengLoss(i).Wavelength <> Me.aStandards(j).WavelengLoss(i).Wavelength Then
                        bOK = False
                        Exit For
                    End If
                Next
                If bOK Then
                    FindLinkDataRecord = j
                    Exit Function
                End If
            Next
            FindLinkDataRecord = -1
        Else
            FindLinkDataRecord = iItem
        End If
    End Function

    ''' <summary>
    ''' Switches the form to one formula: cases 0 and 1 list the main or the second standards under
    ''' formula 0, case 2 sets custom losses, and case 3 sets simple limits. It first clears the
    ''' combo, the parameters and the labels, and runs with bInit raised so the LostFocus handlers
    ''' do not store the cleared and refilled boxes.
    ''' </summary>
    Private Sub ChooseFormula(ByVal iOption As Integer)
        Dim i As Integer
        bInit = True
        Me.ClearPassFailData()
        Select Case iOption
            ' Both standard lists leave the values read-only; cboStandards_SelectedIndexChanged
            ' fills them from the records.
            Case 0, 1
                Me.WlPassFail.PassFailFormula = 0
                Me.txtSplices.Enabled = True
                Me.txtConnectors.Enabled = True
                Me.txtDevices.Enabled = True
                Me.grpStandard.Enabled = True
                If iOption = 0 Then
                    For i = 0 To Me.StandardCnt1 - 1
                        Me.cboStandards.Items.Add(Me.aStandards(i).StandardName)
                    Next
                Else
                    For i = Me.StandardCnt1 To Me.StandardCnt2 - 1
                        Me.cboStandards.Items.Add(Me.aStandards(i).StandardName)
                    Next
                End If
                Me.grpStdParameters.Enabled = True
                'This should be set to false
                Me.optAverage.Enabled = False
                Me.optWorstCase.Enabled = False

                Me.txtSpliceLoss.ReadOnly = True
                Me.txtConnectorLoss.ReadOnly = True
                Me.txtConnectorLossOther.ReadOnly = True
                Me.txtDeviceLoss.ReadOnly = True
                Me.txtUncertainty.ReadOnly = True
                Me.txtFibreAttenuation1.ReadOnly = True
                Me.txtFibreAttenuation2.ReadOnly = True
                Me.txtFibreAttenuation3.ReadOnly = True
                Me.txtFibreAttenuation4.ReadOnly = True
                Me.txtLimitValue1.ReadOnly = True
                Me.txtLimitValue2.ReadOnly = True
                Me.txtLimitValue3.ReadOnly = True
                Me.txtLimitValue4.ReadOnly = True
                Me.txtORLLoss1.ReadOnly = True
                Me.txtORLLoss2.ReadOnly = True
                Me.txtORLLoss3.ReadOnly = True
                Me.txtORLLoss4.ReadOnly = True

            ' Custom restores the losses saved in WlPassFail and makes them editable; the limit
            ' boxes stay read-only and are filled by RecalcLimitVal.
            Case 2 'custom
                WlPassFail.PassFailFormula = 1
                Me.iChanLinkTest = LossTestType.OtherTest
                Me.optWorstCase.Checked = True
                Me.UpdateInitialWaveleng()
                Me.grpStandard.Enabled = False
                Me.lblLimitValue.Text = zzzMenuItem15.Text
                Me.txtSplices.Enabled = True
                Me.txtConnectors.Enabled = True
                Me.txtDevices.Enabled = True
                Me.grpStdParameters.Enabled = True
                Me.optAverage.Enabled = True
                Me.optWorstCase.Enabled = True
                Me.txtSpliceLoss.ReadOnly = False
                Me.txtConnectorLoss.ReadOnly = False
                Me.txtConnectorLossOther.ReadOnly = False
                Me.txtDeviceLoss.ReadOnly = False
                Me.txtUncertainty.ReadOnly = False
                Me.txtSpliceLoss.Text = Me.WlPassFail.SL
                Me.txtConnectorLoss.Text = Me.WlPassFail.CT
                Me.txtConnectorLossOther.Text = Me.WlPassFail.CL
                Me.txtDeviceLoss.Text = Me.WlPassFail.DL
                Me.txtUncertainty.Text = Me.WlPassFail.UA
                Me.txtFibreAttenuation1.ReadOnly = False
                Me.txtFibreAttenuation2.ReadOnly = False
                Me.txtFibreAttenuation3.ReadOnly = False
                Me.txtFibreAttenuation4.ReadOnly = False
                Me.txtLimitValue1.ReadOnly = True
                Me.txtLimitValue2.ReadOnly = True
                Me.txtLimitValue3.ReadOnly = True
                Me.txtLimitValue4.ReadOnly = True
                Me.txtORLLoss1.ReadOnly = False
                Me.txtORLLoss2.ReadOnly = False
                Me.txtORLLoss3.ReadOnly = False
                Me.txtORLLoss4.ReadOnly = False
                'get default setting when switch from Simple Limit
                For i = 0 To TempwlCnt - 1
                    Select Case i
                        Case 0
                            Me.txtFibreAttenuation1.Text = Me.WlPassFail.WL(0).FA
                            Me.txtORLLoss1.Text = Me.WlPassFail.WL(0).OL
                        Case 1
                            Me.txtFibreAttenuation2.Text = Me.WlPassFail.WL(1).FA
                            Me.txtORLLoss2.Text = Me.WlPassFail.WL(1).OL
                        Case 2
                            Me.txtFibreAttenuation3.Text = Me.WlPassFail.WL(2).FA
                            Me.txtORLLoss3.Text = Me.WlPassFail.WL(2).OL
                        Case 3
                            Me.txtFibreAttenuation4.Text = Me.WlPassFail.WL(3).FA
                            Me.txtORLLoss4.Text = Me.WlPassFail.WL(3).OL
                        Case Else
                            MsgBox("Not implemented for wavelength > 4")
                    End Select
                Next
                'End of set default ORL loss
                Me.RecalcLimitVal()
            ' Simple limits disable the counts and the standard parameters; only the limit and ORL
            ' boxes are editable, and they are filled from the SimpleLimit fields.
            Case 3 'Simple Limit
                Me.WlPassFail.PassFailFormula = 2
                Me.iChanLinkTest = LossTestType.OtherTest
                Me.optWorstCase.Checked = True
                Me.UpdateInitialWaveleng()
                Me.grpStandard.Enabled = False
                Me.lblLimitValue.Text = zzzMenuItem16.Text
                Me.txtSplices.Enabled = False
                Me.txtConnectors.Enabled = False
                Me.txtDevices.Enabled = False
                Me.grpStdParameters.Enabled = False

                Me.optAverage.Enabled = True
                Me.optWorstCase.Enabled = True
                Me.txtFibreAttenuation1.ReadOnly = True
                Me.txtFibreAttenuation2.ReadOnly = True
                Me.txtFibreAttenuation3.ReadOnly = True
                Me.txtFibreAttenuation4.ReadOnly = True
                Me.txtLimitValue1.ReadOnly = False
                Me.txtLimitValue2.ReadOnly = False
                Me.txtLimitValue3.ReadOnly = False
                Me.txtLimitValue4.ReadOnly = False
                Me.txtORLLoss1.ReadOnly = False
                Me.txtORLLoss2.ReadOnly = False
                Me.txtORLLoss3.ReadOnly = False
                Me.txtORLLoss4.ReadOnly = False
                'Modify ORL Loss Data
                For i = 0 To TempwlCnt - 1
                    Select Case i
                        Case 0
                            Me.txtLimitValue1.Text = Me.WlPassFail.WL(0).SimpleLimit
                            Me.txtORLLoss1.Text = Me.WlPassFail.WL(0).SimpleLimitR
                        Case 1
                            Me.txtLimitValue2.Text = Me.WlPassFail.WL(1).SimpleLimit
                            Me.txtORLLoss2.Text = Me.WlPassFail.WL(1).SimpleLimitR
                        Case 2
                            Me.txtLimitValue3.Text = Me.WlPassFail.WL(2).SimpleLimit
                            Me.txtORLLoss3.Text = Me.WlPassFail.WL(2).SimpleLimitR
                        Case 3
                            Me.txtLimitValue4.Text = Me.WlPassFail.WL(3).SimpleLimit
                            Me.txtORLLoss4.Text = Me.WlPassFail.WL(3).SimpleLimitR
                        Case Else
                            MsgBox("Not implemented for wavelength > 4")
                    End Select
                Next
                'End of Modification
        End Select
        ' Cleared here for the cases that do not call RecalcLimitVal; on the custom path,
        ' RecalcLimitVal's Finally has already cleared it.
        bInit = False
    End Sub

    ''' <summary>
    ''' Each formula option maps to one ChooseFormula case, in the order standard, other standard,
    ''' custom, simple limit.
    ''' </summary>
    Private Sub optStandard_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optStandard.Click
        ChooseFormula(0)
    End Sub
    Private Sub optOtherStandard_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optOtherStandard.Click
        ChooseFormula(1)
    End Sub
    Private Sub optCustom_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optCustom.Click
        ChooseFormula(2)
    End Sub
    Private Sub optSimpleLimit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optSimpleLimit.Click
        ChooseFormula(3)
    End Sub

    ''' <summary>
    ''' The start ID boxes can be used only with consecutive numbering.
    ''' </summary>
    Private Sub UpdateFibreIDs(ByVal bStatus As Boolean)
        Me.txtFibreID1.Enabled = bStatus
        Me.txtFibreID2.Enabled = bStatus
    End Sub

    Private Sub optNoConsecutive_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optNoConsecutive.Click
        Me.UpdateFibreIDs(False)
    End Sub

    Private Sub optConsecutive_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optConsecutive.Click
        Me.UpdateFibreIDs(True)
    End Sub

    ''' <summary>
    ''' Clears the combo selection and every field derived from a standard; any resulting
    ''' SelectedIndexChanged exits at once on -1.
    ''' </summary>
    Private Sub ResetStandardParas()
        Me.cboStandards.SelectedIndex = -1
        Me.txtIssue.Text = ""
        Me.txtMaxLength.Text = ""
        Me.txtAllowedRefConfig.Text = ""
        Me.txtPropagation.Text = ""
        Me.txtSpliceLoss.Text = ""
        Me.txtConnectorLoss.Text = ""
        Me.txtConnectorLossOther.Text = ""
        Me.txtDeviceLoss.Text = ""
        Me.txtUncertainty.Text = ""
        Me.ResetWavelenParas()
    End Sub

    Private Sub ResetWavelenParas()
        Me.txtFibreAttenuation1.Text = ""
        Me.txtLimitValue1.Text = ""
        Me.txtORLLoss1.Text = ""
        Me.txtChanLoss1.Text = ""
        Me.txtFibreAttenuation2.Text = ""
        Me.txtLimitValue2.Text = ""
        Me.txtORLLoss2.Text = ""
        Me.txtChanLoss2.Text = ""
        Me.txtFibreAttenuation3.Text = ""
        Me.txtLimitValue3.Text = ""
        Me.txtORLLoss3.Text = ""
        Me.txtChanLoss3.Text = ""
        Me.txtFibreAttenuation4.Text = ""
        Me.txtLimitValue4.Text = ""
        Me.txtORLLoss4.Text = ""
        Me.txtChanLoss4.Text = ""
    End Sub

    ''' <summary>
    ''' Returns False only when formula 0 is active and the entered length, converted by the factors
    ''' below, exceeds the selected standard's MaxLength; every other case passes. Example: in
    ''' metric mode with the checkbox set, 2.5 becomes 2500 and fails against a MaxLength of 2000.
    ''' </summary>
    Private Function CheckCableLengthLimit() As Boolean
        Dim fllim As Double
        Dim fllength As Double
        CheckCableLengthLimit = True
        If Me.WlPassFail.PassFailFormula <> 0 Then Exit Function
        'Fix potential improper access of iStandardIndex
        If (Me.iStandardIndex < 0) Or (Me.iStandardIndex > 100) Then Exit Function
        fllim = aStandards(Me.iStandardIndex).MaxLength
        If fllim <= 0 Then Exit Function
        fllength = CDbl(Me.txtLength.Text)
        If bMetric Then
            If Me.chkLength.Checked Then fllength *= 1000
        Else
            If Me.chkLength.Checked Then
                fllength *= 1609.344
            Else
                fllength *= 0.3048
            End If
        End If
        If fllength > fllim Then CheckCableLengthLimit = False
    End Function

    ''' <summary>
    ''' Empties the combo, both average options, the standard parameters and all slot labels,
    ''' leaving the form blank for ChooseFormula or Load to refill.
    ''' </summary>
    Private Sub ClearPassFailData()
        Dim i As Integer
        Me.cboStandards.Items.Clear()
        Me.cboStandards.SelectedIndex = -1
        Me.optAverage.Checked = False
        Me.optWorstCase.Checked = False
        Me.ResetStandardParas()
        For i = 0 To 3
            Select Case i
                Case 0
                    Me.lblFibreAtten1.Text = ""
                Case 1
                    Me.lblFibreAtten2.Text = ""
                Case 2
                    Me.lblFibreAtten3.Text = ""
                Case 3
                    Me.lblFibreAtten4.Text = ""
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Picks one of four resource strings by the unit family and the LengthUnit choice, for the
    ''' length and maximum length captions.
    ''' </summary>
    Private Function GetLengthUnit() As String
        If bMetric Then
            If LengthUnit Then
                GetLengthUnit = ZalriLix.GetString("LengthUnit3.Text")
            Else
                GetLengthUnit = ZalriLix.GetString("LengthUnit1.Text")
            End If
        Else
            If LengthUnit Then
                GetLengthUnit = ZalriLix.GetString("LengthUnit4.Text")
            Else
                GetLengthUnit = ZalriLix.GetString("LengthUnit2.Text")
            End If
        End If
    End Function

    ''' <summary>
    ''' Shows the selected standard's MaxLength in the current display unit, for channel standards
    ''' only. Example: 2000 becomes "2" in metric mode with LengthUnit set, and "6560.00" in the
    ''' other mode without it.
    ''' </summary>
    Private Function GetMaxLength() As String
        If Me.iChanLinkTest = LossTestType.ChannelTest Then
            If bMetric Then
                If LengthUnit Then
                    GetMaxLength = CStr(Me.aStandards(Me.iStandardIndex).MaxLength * 0.001)
                Else
                    GetMaxLength = CStr(Me.aStandards(Me.iStandardIndex).MaxLength)
                End If
            Else
                If LengthUnit Then
                    GetMaxLength = Format(Me.aStandards(Me.iStandardIndex).MaxLength * 0.00062, "#0.000")
                Else
                    GetMaxLength = Format(Me.aStandards(Me.iStandardIndex).MaxLength * 3.28, "#0.00")
                End If
            End If
        Else
            GetMaxLength = ""
        End If
    End Function

    ''' <summary>
    ''' Fills the controls from the public fields and WlPassFail set by the caller, then restores
    ''' the saved formula. bInit is raised at the start and cleared at the end, though ChooseFormula
    ''' and RecalcLimitVal also clear it when they finish.
    ''' </summary>
    Private Sub frmPassFailSetup_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim i As Integer
        bInit = True

        Me.chkLength.Checked = Me.LengthUnit
        Me.lblLength.Text = Me.zzzMenuItem1.Text + " (" + Me.GetLengthUnit + ")"
        Me.lblMaxLength.Text = Me.zzzMenuItem2.Text + " (" + Me.GetLengthUnit + ")"

        Me.txtLength.Text = Me.FibreLength
        Me.txtConnectors.Text = Me.ConnectorCount
        Me.txtSplices.Text = Me.SpliceCount
        Me.txtDevices.Text = Me.DeviceCount
        If Me.sFibreType <> "" Then Me.txtFibreType.Text = Me.sFibreType
        If Me.sConnectorTypeA <> "" Then Me.txtConnectorTypeA.Text = Me.sConnectorTypeA
        If Me.sConnectorTypeB <> "" Then Me.txtConnectorTypeB.Text = Me.sConnectorTypeB
        ' A saved method is reduced to NumFilter's result for the box; without one, the default is
        ' built from the box's current text the same way SaveAndVerify builds it.
        If Me.sReferenceMethod <> "" Then
            Me.txtRefMethod.Text = CStr(NumFilter(Me.sReferenceMethod))
        Else
            Me.sReferenceMethod = Me.txtRefMethod.Text + " " + Me.zzzMenuItem10.Text 'set default value
        End If

        Me.iPreFibreCount = Me.FibreCount
        Me.txtNoFibres.Text = Me.FibreCount
        Me.txtFibreID1.Text = Me.FibreIDStart1
        Me.txtFibreID2.Text = Me.FibreIDStart2
        If Me.FibreIDConsecutive Then
            Me.optConsecutive.Checked = True
        Else
            Me.optNoConsecutive.Checked = True
        End If
        Me.UpdateFibreIDs(Me.FibreIDConsecutive)

        ' TempwlCnt must equal wlCnt before ClearPassFailData and the label update, since the slot
        ' loops below and in ChooseFormula run up to TempwlCnt.
        Me.TempwlCnt = Me.wlCnt
        Me.ClearPassFailData()
        Me.UpdateInitialWaveleng()

        ' The second standard option is offered only when records exist past StandardCnt1.
        If Me.StandardCnt1 >= Me.StandardCnt2 Then
            Me.optOtherStandard.Enabled = False
        Else
            Me.optOtherStandard.Enabled = True
        End If

        ' Restores the saved formula. For a standard, the list is chosen by the range
        ' iStandardIndex falls in, and the combo is set only when the standard's wavelengths match
        ' the current ones; setting it runs cboStandards_SelectedIndexChanged, which fills every
        ' field. An index of -1, or one at or past StandardCnt2, calls no ChooseFormula at all.
        Select Case Me.WlPassFail.PassFailFormula
            Case 0
                If Me.iStandardIndex >= 0 Then
                    If Me.iStandardIndex < Me.StandardCnt1 Then
                        Me.optStandard.Checked = True
                        Me.ChooseFormula(0)
                        ' CheckWavelenMatch also sets TempwlCnt to the standard's wavelength
                        ' count.
                        If Me.CheckWavelenMatch = "" Then
                            Me.cboStandards.SelectedIndex = Me.iStandardIndex
                            If Me.iStandardIndex >= 0 Then
                                If Me.aStandards(Me.iStandardIndex).AvePassFailIL Then
                                    Me.optAverage.Checked = True
                                Else
                                    Me.optWorstCase.Checked = True
                                End If
                            End If
                        End If
                    ElseIf Me.iStandardIndex < Me.StandardCnt2 Then
                        Me.optOtherStandard.Checked = True
                        Me.ChooseFormula(1)
                        If Me.CheckWavelenMatch = "" Then
                            Me.cboStandards.SelectedIndex = Me.iStandardIndex - Me.StandardCnt1
                            If Me.iStandardIndex >= Me.StandardCnt1 Then
                                If Me.aStandards(Me.iStandardIndex).AvePassFailIL Then
                                    Me.optAverage.Checked = True
                                Else
                                    Me.optWorstCase.Checked = True
                                End If
                            End If
                        End If
                    End If
                End If
            ' Custom and simple limit restore the saved per-slot values after ChooseFormula,
            ' together with the saved average choice rather than a standard's.
            Case 1
                Me.optCustom.Checked = True
                ChooseFormula(2)
                Me.txtSpliceLoss.Text = Me.WlPassFail.SL
                Me.txtConnectorLoss.Text = Me.WlPassFail.CT
                Me.txtConnectorLossOther.Text = Me.WlPassFail.CL
                Me.txtDeviceLoss.Text = Me.WlPassFail.DL
                Me.txtUncertainty.Text = Me.WlPassFail.UA
                If Me.WlPassFail.AvePassFailIL Then
                    Me.optAverage.Checked = True
                Else
                    Me.optWorstCase.Checked = True
                End If
                For i = 0 To Me.TempwlCnt - 1
                    Select Case i
                        Case 0
                            Me.txtFibreAttenuation1.Text = Me.WlPassFail.WL(0).FA
                            Me.txtORLLoss1.Text = Me.WlPassFail.WL(0).OL
                        Case 1
                            Me.txtFibreAttenuation2.Text = Me.WlPassFail.WL(1).FA
                            Me.txtORLLoss2.Text = Me.WlPassFail.WL(1).OL
                        Case 2
                            Me.txtFibreAttenuation3.Text = Me.WlPassFail.WL(2).FA
                            Me.txtORLLoss3.Text = Me.WlPassFail.WL(2).OL
                        Case 3
                            Me.txtFibreAttenuation4.Text = Me.WlPassFail.WL(3).FA
                            Me.txtORLLoss4.Text = Me.WlPassFail.WL(3).OL
                    End Select
                Next
            Case 2
                Me.optSimpleLimit.Checked = True
                ChooseFormula(3)
                If Me.WlPassFail.AvePassFailIL Then
                    Me.optAverage.Checked = True
                Else
                    Me.optWorstCase.Checked = True
                End If
                For i = 0 To Me.TempwlCnt - 1
                    Select Case i
                        Case 0
                            Me.txtLimitValue1.Text = Me.WlPassFail.WL(0).SimpleLimit
                            Me.txtORLLoss1.Text = Me.WlPassFail.WL(0).SimpleLimitR
                        Case 1
                            Me.txtLimitValue2.Text = Me.WlPassFail.WL(1).SimpleLimit
                            Me.txtORLLoss2.Text = Me.WlPassFail.WL(1).SimpleLimitR
                        Case 2
                            Me.txtLimitValue3.Text = Me.WlPassFail.WL(2).SimpleLimit
                            Me.txtORLLoss3.Text = Me.WlPassFail.WL(2).SimpleLimitR
                        Case 3
                            Me.txtLimitValue4.Text = Me.WlPassFail.WL(3).SimpleLimit
                            Me.txtORLLoss4.Text = Me.WlPassFail.WL(3).SimpleLimitR
                    End Select
                Next
        End Select

        bInit = False
    End Sub

    ''' <summary>
    ''' Takes the snapshot that cmdOK_Click compares against, after the caller has set the public
    ''' fields and before Load runs.
    ''' </summary>
    Public Overloads Sub Show()
        dPreLength = FibreLength : bPreUnit = LengthUnit : iPreSplices = SpliceCount : iPreConnectors = ConnectorCount
        Show(0)
    End Sub
    ''' <summary>
    ''' cmdPrev is shown only when DoDlgSetup is set; ShowDialog blocks until the form closes, so
    ''' the caller reads the results after this returns.
    ''' </summary>
    Public Overloads Sub Show(ByVal iTab As Integer)
        If DoDlgSetup Then
            Me.cmdPrev.Visible = True
        End If
        Me.ShowDialog()
    End Sub
End Class
End Namespace
