' A dialog for choosing what to download from memory: the first memory slot, how many fibres, the
' fibre start number and which of up to four wavelengths to include. The host sets the public
' fields, calls SetWavelengthSet and then Show, which fills the controls from those fields and
' opens the form modally. The host handles MemConvertToNo, MemInspectCell and DownloadOverwrite
' and reads the results back through the fields and GetWavelengthSet. Each LostFocus handler
' clamps its entry and keeps FibreCount within the memories left after the start slot.
Option Strict On
Namespace LorraTra
Public Class frmMemoryDownload

    Private Const ModNum As Integer = 13

    Public MemoryCount As Integer
    Public DefaultFibreCount As Integer
    Public MemoryStartText As String
    Public MemoryStartIndex As Integer
    Public MemOrgType As Integer
    Public FibreCount As Integer
    Public FibreStartIndex As Integer

    Public Event MemConvertToNo(ByVal MemoryStartIndex As Long)
    Public Event MemInspectCell(ByVal memIdx As Long)
    Public Event DownloadOverwrite(ByRef iDataExists As Integer, ByVal MemoryStartIndex As Integer, ByVal FibreCount As Integer, ByVal FibreStartIndex As Integer, ByVal dlSelection As DownloadSettings)
    ''' <summary>
    ''' While True, a handler is rewriting text boxes, so any LostFocus handler fired during that
    ''' work exits at once instead of re-entering.
    ''' </summary>
    Private bValueAssign As Boolean = False

    ''' <summary>
    ''' Holds each wavelength and its download flag. Only the first NumWave entries are filled, but
    ''' the layout and OK handler address four fixed slots.
    ''' </summary>
    Dim WlSet As New DownloadSettings
    Dim NumWave As Integer

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Must run before Show, because the layout reads NumWave and WlSet. Every supplied wavelength
    ''' starts out selected for download.
    ''' </summary>
    Public Sub SetWavelengthSet(ByVal ltSettings As LossTestingSettings)

        Dim Idx As Integer

        NumWave = ltSettings.NumOfWavelength

        For Idx = 0 To NumWave - 1
            WlSet.Wavelength(Idx) = ltSettings.Wavelength(Idx)
            WlSet.Download(Idx) = True
        Next Idx

    End Sub

    ''' <summary>
    ''' Copies only the first NumWave entries, so any entries in wl beyond those keep their previous
    ''' values.
    ''' </summary>
    Public Sub GetWavelengthSet(ByRef wl As DownloadSettings)

        Dim Idx As Integer

        For Idx = 0 To NumWave - 1
            wl.Wavelength(Idx) = WlSet.Wavelength(Idx)
            wl.Download(Idx) = WlSet.Download(Idx)
        Next Idx

    End Sub

    ''' <summary>
    ''' Case 1 shows MemoryStartText and raises MemInspectCell for the current index. Case 2
    ''' refreshes the organisation text and the fibre limit. Other values do nothing, and errors are
    ''' reported with code 1.
    ''' </summary>
    Public Sub UpdateMemoryDownload(ByVal MemorySetupCase As Integer)

        Try

            Select Case MemorySetupCase

                Case 1 ' Find latest used Memory

                    SetMemoryStart(MemoryStartText)
                    RaiseEvent MemInspectCell(MemoryStartIndex)

                Case 2 ' Memory Organisation cahnges

                    ' An out-of-range type becomes 0, which falls to Case Else and blanks the text
                    ' box.
                    If MemOrgType < 0 Or MemOrgType > 8 Then
                        MemOrgType = 0
                    End If

                    Select Case MemOrgType
                        Case 1 : txtMemoryType.Text = zzzOrganisation1.Text
                        Case 2 : txtMemoryType.Text = zzzOrganisation2.Text
                        Case 3 : txtMemoryType.Text = zzzOrganisation3.Text
                        Case 4 : txtMemoryType.Text = zzzOrganisation4.Text
                        Case 5 : txtMemoryType.Text = zzzOrganisation5.Text
                        Case 6 : txtMemoryType.Text = zzzOrganisation6.Text
                        Case 7 : txtMemoryType.Text = zzzOrganisation7.Text
                        Case 8 : txtMemoryType.Text = zzzOrganisation8.Text
                        Case Else
                            txtMemoryType.Text = ""
                    End Select

                    TestedFibresChanged()

                Case 3

            End Select

        Catch MyError As Exception
            GerrorMessenger(ModNum, 1, MyError.Message)
        End Try

    End Sub


    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click

        Dim Idx As Integer = 0

        Dim msg As String = ""

        WlSet.Download(0) = chkSelect1.Checked
        WlSet.Download(1) = chkSelect2.Checked
        WlSet.Download(2) = chkSelect3.Checked
        WlSet.Download(3) = chkSelect4.Checked

        ' Idx is passed ByRef and stays 0 unless a handler writes a code into it. A zero code
        ' accepts the download directly.
        RaiseEvent DownloadOverwrite(Idx, MemoryStartIndex, FibreCount, FibreStartIndex, WlSet)

        If Not (Idx = 0) Then

            ' The code is split into digits. For example, Idx = 21 puts 21 \ 10 = 2 into the first
            ' sentence, and 21 Mod 10 = 1 adds the third text. Idx = 5 shows only the final
            ' question.
            If Idx >= 10 Then
                msg = (zzzDownLoadCheck1.Text & " " & CStr(Idx \ 10) & " " & zzzDownLoadCheck2.Text & vbLf & vbLf)
            End If

            If Idx Mod 10 = 1 Then
                msg = msg & zzzDownLoadCheck3.Text & vbLf & vbLf
            End If

            msg = msg & zzzDownLoadCheck4.Text

            ' Yes and No close the dialog with OK or Cancel. Cancel sets None, which leaves the
            ' modal form open for further edits.
            Select Case MsgBox(msg, MsgBoxStyle.YesNoCancel)
                Case MsgBoxResult.Yes : DialogResult = DialogResult.OK
                Case MsgBoxResult.No : DialogResult = DialogResult.Cancel
                Case MsgBoxResult.Cancel : DialogResult = DialogResult.None
            End Select

        Else

            DialogResult = DialogResult.OK

        End If

    End Sub

    ''' <summary>
    ''' Keeps the entry within 1 to MemoryCount, with non-numeric text treated as 1. It then stores
    ''' a zero-based index, lets the host refresh MemoryStartText, redisplays it and re-limits the
    ''' fibre count.
    ''' </summary>
    Private Sub txtMemoryStart_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles txtMemoryStart.LostFocus

        If bValueAssign = True Then Exit Sub
        bValueAssign = True

        If Not IsNumeric(txtMemoryStart.Text) Then
            txtMemoryStart.Text = "1"
        ElseIf CDbl(txtMemoryStart.Text) > MemoryCount Then
            txtMemoryStart.Text = CStr(MemoryCount)
        ElseIf CDbl(txtMemoryStart.Text) < 1 Then
            txtMemoryStart.Text = "1"
        End If

        ' The displayed number is one-based; for example, "5" gives MemoryStartIndex = 4.
        MemoryStartIndex = CInt(txtMemoryStart.Text) - 1

        RaiseEvent MemConvertToNo(MemoryStartIndex)

        SetMemoryStart(MemoryStartText)

        TestedFibresChanged()

        bValueAssign = False

    End Sub

    ''' <summary>
    ''' Non-numeric text restores the last FibreCount and values of zero or less become 1.
    ''' TestedFibresChanged then applies the upper limit.
    ''' </summary>
    Private Sub txtTestedFibres_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles txtTestedFibres.LostFocus

        If bValueAssign = True Then Exit Sub
        bValueAssign = True

        If Not IsNumeric(txtTestedFibres.Text) Then
            txtTestedFibres.Text = CStr(FibreCount)
        ElseIf CInt(txtTestedFibres.Text) <= 0 Then
            txtTestedFibres.Text = "1"
        End If

        TestedFibresChanged()

        bValueAssign = False

    End Sub

    ''' <summary>
    ''' Unlike MemoryStartIndex, FibreStartIndex keeps the number as typed, one-based, with no upper
    ''' limit.
    ''' </summary>
    Private Sub txtFibreStart_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles txtFibreStart.LostFocus

        If bValueAssign = True Then Exit Sub
        bValueAssign = True

        If Not IsNumeric(txtFibreStart.Text) Then
            txtFibreStart.Text = CStr(FibreStartIndex)
        ElseIf CInt(txtFibreStart.Text) <= 0 Then
            txtFibreStart.Text = "1"
        End If

        bValueAssign = False
        FibreStartIndex = CInt(txtFibreStart.Text)

    End Sub


    ''' <summary>
    ''' The text box gets the number NumFilter extracts from sText, and the label gets what precedes
    ''' it minus one separator character. For example, if "Cable 12" yields 12, the label is
    ''' Left(sText, 8 - 2 - 1) = "Cable".
    ''' </summary>
    Public Sub SetMemoryStart(ByVal sText As String)

        txtMemoryStart.Text = CStr(CInt(NumFilter(sText)))
        lblMemoryStart.Text = Strings.Left(sText, Len(sText) - Len(txtMemoryStart.Text) - 1)

    End Sub

    ''' <summary>
    ''' Starts at the first memory slot and caps the fibre count at MemoryCount; for example, a
    ''' default of 24 with 12 memories gives 12. Wavelength rows at or above NumWave are blanked and
    ''' their check boxes disabled. Errors are reported with code 3, and the cursor is restored in
    ''' every case.
    ''' </summary>
    Private Sub frmThis_Layout()

        SetWaitCursor()

        Try
            Dim Kanal As Integer

            MemoryStartIndex = 0
            ' Raised before SetMemoryStart so a handler can set MemoryStartText for index 0 before
            ' it is displayed.
            RaiseEvent MemConvertToNo(MemoryStartIndex)
            SetMemoryStart(MemoryStartText)
            txtMaxMemory.Text = CStr(MemoryCount)
            If DefaultFibreCount < MemoryCount Then
                FibreCount = DefaultFibreCount
            Else
                FibreCount = MemoryCount
            End If
            txtTestedFibres.Text = CStr(FibreCount)
            txtFibreStart.Text = CStr(FibreStartIndex)

            For Kanal = 0 To 3
                Select Case Kanal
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
            Next Kanal

        Catch MyError As Exception
            GerrorMessenger(ModNum, 3, MyError.Message)
        Finally
            RestoreCursor()
        End Try

    End Sub

    ''' <summary>
    ''' Limits the count so that the start index plus the count does not pass MemoryCount, with a
    ''' floor of 1. For example, 100 memories, start index 95 and an entry of 10 give 5.
    ''' </summary>
    Private Sub TestedFibresChanged()

        If Not IsNumeric(txtTestedFibres.Text) Then
            Exit Sub
        End If

        ' Guards the text box rewrite below against nested LostFocus handling.
        bValueAssign = True

        FibreCount = CInt(txtTestedFibres.Text)

        If MemoryStartIndex + FibreCount > MemoryCount Then
            FibreCount = MemoryCount - MemoryStartIndex
            If FibreCount < 1 Then
                FibreCount = 1
            End If
            txtTestedFibres.Text = CStr(FibreCount)
        End If

        bValueAssign = False

    End Sub

    ''' <summary>
    ''' Hides the base Show so that callers always get the layout pass and a modal dialog. It
    ''' returns once the form closes, and the outcome is in DialogResult.
    ''' </summary>
    Public Overloads Sub Show()

        frmThis_Layout()
        UIFormProgress.Hide()

        Me.ShowDialog()

    End Sub


End Class
End Namespace
