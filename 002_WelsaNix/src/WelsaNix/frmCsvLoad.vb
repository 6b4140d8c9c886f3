' A modal dialog that gathers options for loading records from a CSV file: the first record, how
' many fibres, the starting fibre, which wavelengths, which test directions and ORL ends to load,
' and whether to overwrite. The caller sets the public fields and calls SetWavelengthSet, then
' calls Show, which fills the controls from those fields and opens the dialog. On OK, the checkbox
' states are packed into selection codes, and the DownloadOverwrite event lets a handler report
' existing data through a ByRef status that decides the dialog result. The caller then reads the
' fields back and calls GetWavelengthSet.
Namespace WelsaNix
Public Class frmCsvLoad
    ''' <summary>
    ''' Passed to GerrorMessenger to identify this module, with error codes 3 and 4 from the two
    ''' layout blocks.
    ''' </summary>
    Private Const ModNum As Integer = 22
    Public CsvDataCount As Integer
    Public DefaultFibreCount As Integer
    Public CsvFileType As CsvType
    Public bSecureData As Boolean
    Public TestDirections As Integer
    Public ConnectedMeter As Integer
    Public FibreStartIndex As Integer
    Public CsvStartIndex As Integer
    Public FibreCount As Integer
    Public FieldOverwrite As Boolean
    Public LoadDataSelection As Integer
    Public LoadORLSelection As Integer
    Public LoadMappingSwap As Boolean
    ''' <summary>
    ''' Re-entry guard so that clearing one direction checkbox from the other's handler does not run
    ''' the handlers again.
    ''' </summary>
    Private bDirection As Boolean = False
    Public Event DownloadOverwrite As DownloadOverwriteEventHandler
    Private bValueAssign As Boolean = False
#Region "Wavelength Variables"
    ''' <summary>
    ''' Holds the wavelengths and their download flags: filled by SetWavelengthSet, updated from the
    ''' checkboxes on OK, and copied out by GetWavelengthSet.
    ''' </summary>
    Private WlSet As New DownloadSettings
#End Region

    Private NumWave As Integer
    ''' <summary>
    ''' Must run before Show, because the layout reads NumWave and WlSet to decide which wavelength
    ''' slots to fill and enable.
    ''' </summary>
    Public Sub SetWavelengthSet(ByVal ltSettings As LossTestingSettings)
        NumWave = ltSettings.NumOfWavelength
        For i As Integer = 0 To NumWave - 1
            WlSet.Wavelength(i) = ltSettings.Wavelength(i)
            WlSet.Download(i) = True
        Next
    End Sub
    ''' <summary>
    ''' Copies only the first NumWave entries, so any later entries in wl keep their previous
    ''' values.
    ''' </summary>
    Public Sub GetWavelengthSet(ByRef wl As DownloadSettings)
        For i As Integer = 0 To NumWave - 1
            wl.Wavelength(i) = WlSet.Wavelength(i)
            wl.Download(i) = WlSet.Download(i)
        Next
    End Sub
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim iStatus As Integer = 0
        Dim sMsg As String = ""

        ' All four flags are written whatever NumWave is, so a disabled checkbox for a missing
        ' wavelength still sets its flag from its current state.
        WlSet.Download(0) = chkSelect1.Checked
        WlSet.Download(1) = chkSelect2.Checked
        WlSet.Download(2) = chkSelect3.Checked
        WlSet.Download(3) = chkSelect4.Checked
        ' The overwrite option is read only for the three types where its frame can be enabled.
        ' For other types FieldOverwrite keeps its earlier value.
        If CsvFileType = CsvType.KITS2X00 Or CsvFileType = CsvType.KITSCSV2X00 Or CsvFileType = CsvType.KITSCSV7000 Then _
            FieldOverwrite = optOverwrite.Checked


        ' LoadDataSelection codes: 0 both directions, 1 A to B only, 2 B to A only, 3 neither.
        If chkSelectA2B.Checked And chkSelectB2A.Checked Then
            LoadDataSelection = 0
        ElseIf chkSelectA2B.Checked And Not chkSelectB2A.Checked Then
            LoadDataSelection = 1
        ElseIf Not chkSelectA2B.Checked And chkSelectB2A.Checked Then
            LoadDataSelection = 2
        Else
            LoadDataSelection = 3
        End If
        LoadMappingSwap = chkMappingSwap.Checked

        ' LoadORLSelection codes run the other way: 0 neither end, 1 A only, 2 B only, 3 both.
        If chkORLatA.Checked = False And chkORLatB.Checked = False Then
            LoadORLSelection = 0
        ElseIf chkORLatA.Checked And chkORLatB.Checked = False Then
            LoadORLSelection = 1
        ElseIf chkORLatA.Checked = False And chkORLatB.Checked = True Then
            LoadORLSelection = 2
        Else
            LoadORLSelection = 3
        End If
        ' The handler writes iStatus through its ByRef parameter. If it leaves iStatus at 0, the
        ' dialog closes with OK without asking.
        RaiseEvent DownloadOverwrite(iStatus, CsvStartIndex, FibreCount, FibreStartIndex, WlSet)


        If iStatus <> 0 Then
            ' iStatus packs two values. iStatus \ 10 is a count shown in the first message, and a
            ' units digit of 1 adds the second message. For example, 31 gives the count 3 plus the
            ' second message, 30 gives the count only, and 1 gives only the second message. The
            ' last message is always appended.
            If iStatus >= 10 Then
                sMsg = zzzCsvLoadCheck1.Text & " " & iStatus \ 10 & " " & zzzCsvLoadCheck2.Text & vbLf & vbLf
            End If

            If iStatus Mod 10 = 1 Then
                sMsg = sMsg & zzzCsvLoadCheck3.Text & vbLf & vbLf
            End If
            sMsg = sMsg & zzzCsvLoadCheck4.Text

            ' Yes closes with OK and No closes with Cancel. Cancel sets None, which keeps the
            ' dialog open so the user can change the options.
            Select Case MsgBox(sMsg, MsgBoxStyle.YesNoCancel)
                Case vbYes
                    Me.DialogResult = Windows.Forms.DialogResult.OK
                Case vbNo
                    Me.DialogResult = Windows.Forms.DialogResult.Cancel
                Case vbCancel
                    Me.DialogResult = Windows.Forms.DialogResult.None
            End Select
        Else
            Me.DialogResult = Windows.Forms.DialogResult.OK
        End If
    End Sub

    ''' <summary>
    ''' Keeps the start record within 1..CsvDataCount, and non-numeric text becomes 1. For example,
    ''' with 50 records an entry of 80 becomes 50, and TestedFibresChanged then cuts the fibre count
    ''' to 1.
    ''' </summary>
    Private Sub txtMemoryStart_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtCsvStart.LostFocus
        If bValueAssign Then Exit Sub
        bValueAssign = True
        If Not IsNumeric(txtCsvStart.Text) Then
            txtCsvStart.Text = "1"
        ElseIf CDbl(txtCsvStart.Text) > CsvDataCount Then
            txtCsvStart.Text = CsvDataCount
        ElseIf CDbl(txtCsvStart.Text) < 1 Then
            txtCsvStart.Text = "1"
        End If
        CsvStartIndex = CInt(txtCsvStart.Text)
        TestedFibresChanged()
        bValueAssign = False

    End Sub


    ''' <summary>
    ''' Non-numeric text restores the last FibreCount, and zero or negative becomes 1. The count is
    ''' then capped against the records that remain after the start record.
    ''' </summary>
    Private Sub txtTestedFibres_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtTestedFibres.LostFocus
        If bValueAssign Then Exit Sub
        bValueAssign = True
        If Not IsNumeric(txtTestedFibres.Text) Then
            txtTestedFibres.Text = FibreCount
        ElseIf CInt(txtTestedFibres.Text) <= 0 Then
            txtTestedFibres.Text = "1"
        End If
        TestedFibresChanged()
        bValueAssign = False
    End Sub

    ''' <summary>
    ''' The starting fibre only has to be positive. It has no upper bound here.
    ''' </summary>
    Private Sub txtFibreStart_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtFibreStart.LostFocus
        If bValueAssign Then Exit Sub
        bValueAssign = True

        If Not IsNumeric(txtFibreStart.Text) Then
            txtFibreStart.Text = FibreStartIndex
        ElseIf CInt(txtFibreStart.Text) <= 0 Then
            txtFibreStart.Text = "1"
        End If
        bValueAssign = False
        FibreStartIndex = CInt(txtFibreStart.Text)

    End Sub
    ''' <summary>
    ''' Errors in the first block are reported with code 3 and in the second with code 4, so a
    ''' failure while filling wavelengths still lets the direction defaults be set.
    ''' </summary>
    Private Sub frmThis_Layout()
        General.SetWaitCursor()
        Try
            CsvStartIndex = 1

            Select Case CsvFileType
                Case CsvType.KITS2X00
                    txtCsvType.Text = zzzDataType1.Text
                Case CsvType.KITS415
                    txtCsvType.Text = zzzDataType2.Text
                Case CsvType.KITSCSV2X00
                    txtCsvType.Text = zzzDataType3.Text
                Case CsvType.KITSCSV7000
                    txtCsvType.Text = zzzDataType4.Text
                Case CsvType.KITSNBN
                    txtCsvType.Text = zzzDataType5.Text
                Case Else
                    txtCsvType.Text = ""
            End Select

            txtCsvCount.Text = CsvDataCount
            ' FibreCount starts as the smaller of DefaultFibreCount and CsvDataCount. For example,
            ' a default of 12 with 8 records gives 8.
            If DefaultFibreCount < CsvDataCount Then
                FibreCount = DefaultFibreCount
            Else
                FibreCount = CsvDataCount
            End If
            txtTestedFibres.Text = FibreCount
            txtFibreStart.Text = FibreStartIndex

            ' Slot 0 is always filled and checked. Each later slot beyond NumWave is blanked and
            ' its checkbox disabled.
            For i As Integer = 0 To 3
                Select Case i
                    Case 0
                        txtLambda1.Text = NumReplace(CStr(WlSet.Wavelength(0)), txtLambda1.Text)
                        chkSelect1.Checked = True
                    Case 1
                        If NumWave < 2 Then
                            txtLambda2.Text = ""
                            chkSelect2.Enabled = False
                        Else
                            txtLambda2.Text = NumReplace(CStr(WlSet.Wavelength(1)), txtLambda2.Text)
                            chkSelect2.Checked = True
                        End If
                    Case 2
                        If NumWave < 3 Then
                            txtLambda3.Text = ""
                            chkSelect3.Enabled = False
                        Else
                            txtLambda3.Text = NumReplace(CStr(WlSet.Wavelength(2)), txtLambda3.Text)
                            chkSelect3.Checked = True
                        End If
                    Case 3
                        If NumWave < 4 Then
                            txtLambda4.Text = ""
                            chkSelect4.Enabled = False
                        Else
                            txtLambda4.Text = NumReplace(CStr(WlSet.Wavelength(3)), txtLambda4.Text)
                            chkSelect4.Checked = True
                        End If
                End Select
            Next

        Catch ex As Exception
            GerrorMessenger(ModNum, 3, ex.Message)
        Finally
            General.RestoreCursor()
        End Try
        Try

            ' For 415 and CSV7000 both directions are loaded by default. For 2X00 types one
            ' direction is chosen from ConnectedMeter (1 means B to A), and the ORL choice is
            ' locked.
            If CsvFileType = CsvType.KITS415 Or CsvFileType = CsvType.KITSCSV7000 Then
                chkSelectA2B.Checked = True
                chkSelectB2A.Checked = True
                chkORLatA.Checked = False
                chkORLatB.Checked = False
            ElseIf CsvFileType = CsvType.KITS2X00 Or CsvFileType = CsvType.KITSCSV2X00 Then
                If ConnectedMeter = 1 Then
                    chkSelectA2B.Checked = False
                    chkSelectB2A.Checked = True
                Else
                    chkSelectA2B.Checked = True
                    chkSelectB2A.Checked = False
                End If
                chkORLatA.Enabled = False
                chkORLatB.Enabled = False
            End If

            ' Overwriting can be chosen only when the data is not secure and the type is one of
            ' the three that read optOverwrite on OK.
            If bSecureData = False And (CsvFileType = CsvType.KITS2X00 Or CsvFileType = CsvType.KITSCSV2X00 Or CsvFileType = CsvType.KITSCSV7000) Then
                fraOverwrite.Enabled = True
            Else
                fraOverwrite.Enabled = False
            End If


        Catch ex As Exception
            GerrorMessenger(ModNum, 4, ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Caps FibreCount so that the records from CsvStartIndex onward can supply it. With 100
    ''' records, start 95 and an entry of 10, the sum 105 exceeds 100, so the count becomes
    ''' 100-95+1=6. With start 91 the sum 101 also exceeds 100, and the count stays 10.
    ''' </summary>
    Private Sub TestedFibresChanged()

        If Not IsNumeric(txtTestedFibres.Text) Then Exit Sub
        bValueAssign = True
        FibreCount = CInt(txtTestedFibres.Text)
        If CsvStartIndex + FibreCount > CsvDataCount Then
            FibreCount = CsvDataCount - CsvStartIndex + 1
            If FibreCount < 1 Then FibreCount = 1

            txtTestedFibres.Text = FibreCount
        End If

        bValueAssign = False

    End Sub

    ''' <summary>
    ''' Shadows the base Show so each call lays out the controls, hides the progress form, and then
    ''' blocks in ShowDialog until the dialog closes.
    ''' </summary>
    Public Shadows Sub Show()
        frmThis_Layout()
        UIFormProgress.Hide()
        Me.ShowDialog()
    End Sub

    ''' <summary>
    ''' For 2X00 types the two directions are mutually exclusive, so checking one unchecks the
    ''' other. Other types allow both.
    ''' </summary>
    Private Sub chkSelectA2B_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSelectA2B.CheckedChanged
        If bDirection Then Exit Sub
        If CsvFileType = CsvType.KITS2X00 Or CsvFileType = CsvType.KITSCSV2X00 Then
            bDirection = True
            If chkSelectA2B.Checked Then chkSelectB2A.Checked = False
            bDirection = False
        End If

    End Sub


    Private Sub chkSelectB2A_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSelectB2A.CheckedChanged
        If bDirection Then Exit Sub
        If CsvFileType = CsvType.KITS2X00 Or CsvFileType = CsvType.KITSCSV2X00 Then
            bDirection = True
            If chkSelectB2A.Checked Then chkSelectA2B.Checked = False
            bDirection = False
        End If
    End Sub

    ''' <summary>
    ''' iDataExists is ByRef so the handler can return the packed status that cmdOK_Click decodes.
    ''' </summary>
    Public Delegate Sub DownloadOverwriteEventHandler(ByRef iDataExists As Integer, ByVal MemoryStartIndex As Integer, ByVal FibreCount As Integer, ByVal FibreStartIndex As Integer, ByVal dlSelection As DownloadSettings)
End Class
End Namespace
