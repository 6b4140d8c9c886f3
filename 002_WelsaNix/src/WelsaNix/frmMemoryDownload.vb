' Collects the settings for downloading stored results: the starting memory position, the number
' of tested fibres, the starting fibre number, which wavelengths to download and, for firmware
' "2000", an overwrite choice. The caller fills the public fields, calls SetWavelengthSet and then
' Show, which lays out the controls from those fields and opens the form modally. Text-box edits
' are clamped when focus leaves and kept consistent through TestedFibresChanged, with bValueAssign
' stopping nested handlers from re-entering. Memory-position conversion and the existing-data
' check are passed to the owner through events, and the form re-reads MemoryStartText after
' raising MemConvertToNo.
Namespace WelsaNix
Public Class frmMemoryDownload
#Region "Private Const"
    ''' <summary>
    ''' Passed as the first argument to GerrorMessenger, with a second number (1, 3 or 4) that tells
    ''' the failing routine apart.
    ''' </summary>
    Const ModNum As Integer = 13

#End Region
    Public MemoryCount As Integer
    Public DefaultFibreCount As Integer
    Public MemoryStartText As String
    Public FirmwareVersion As String
    ''' <summary>
    ''' Zero-based; the memory start text box shows this value plus one.
    ''' </summary>
    Public MemoryStartIndex As Integer 'Start index
    Public MemOrgType As Integer
    Public FibreCount As Integer '# Tested fibres
    Public FieldOverwrite As Boolean
    ''' <summary>
    ''' Kept one-based as typed, with no conversion.
    ''' </summary>
    Public FibreStartIndex As Integer 'Start Fibre number
    Public Event MemConvertToNo(ByVal MemoryStartIndex As Long)
    Public Event MemInspectCell(ByVal memIdx As Long)
    ''' <summary>
    ''' The handler reports through iDataExists: cmdOK_Click reads the tens as a count for one
    ''' message and a units digit of 1 as a second condition.
    ''' </summary>
    Public Event DownloadOverwrite(ByRef iDataExists As Integer, ByVal MemoryStartIndex As Integer, _
        ByVal FibreCount As Integer, ByVal FibreStartIndex As Integer, ByVal dlSelection As DownloadSettings)

    ''' <summary>
    ''' Set while a handler rewrites text boxes, so LostFocus handlers fired by those changes exit
    ''' at once.
    ''' </summary>
    Dim bValueAssign As Boolean = False
    Dim WlSet As DownloadSettings = New DownloadSettings
    Private NumWave As Integer

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#Region "Property Activities"
    ''' <summary>
    ''' Must be called before Show, because the layout reads NumWave and WlSet; every supplied
    ''' wavelength starts marked for download.
    ''' </summary>
    Public Sub SetWavelengthSet(ByVal ltSettings As LossTestingSettings)
        NumWave = ltSettings.NumOfWavelength
        For iLoop As Integer = 0 To NumWave - 1
            WlSet.Wavelength(iLoop) = ltSettings.Wavelength(iLoop)
            WlSet.Download(iLoop) = True
        Next
    End Sub

    ''' <summary>
    ''' Only the first NumWave entries of wl are overwritten; any later entries keep their values.
    ''' </summary>
    Public Sub GetWavelengthSet(ByRef wl As DownloadSettings)
        For iLoop As Integer = 0 To NumWave - 1
            wl.Wavelength(iLoop) = WlSet.Wavelength(iLoop)
            wl.Download(iLoop) = WlSet.Download(iLoop)
        Next
    End Sub

#End Region
    ''' <summary>
    ''' Case 2 maps an out-of-range MemOrgType (outside 0 to 8) to 0, which shows an empty type;
    ''' case 3 does nothing.
    ''' </summary>
    Public Sub UpdateMemoryDownload(ByVal MemorySetupCase As Integer)
        Try
            Select Case MemorySetupCase
                Case 1 'Memory Start
                    SetMemoryStart(MemoryStartText)
                    RaiseEvent MemInspectCell(MemoryStartIndex)
                Case 2 'Memory Type change
                    If MemOrgType < 0 Or MemOrgType > 8 Then MemOrgType = 0
                    Select Case MemOrgType
                        Case 1
                            Me.txtMemoryType.Text = Me.zzzOrganisation1.Text
                        Case 2
                            Me.txtMemoryType.Text = Me.zzzOrganisation2.Text
                        Case 3
                            Me.txtMemoryType.Text = Me.zzzOrganisation3.Text
                        Case 4
                            Me.txtMemoryType.Text = Me.zzzOrganisation4.Text
                        Case 5
                            Me.txtMemoryType.Text = Me.zzzOrganisation5.Text
                        Case 6
                            Me.txtMemoryType.Text = Me.zzzOrganisation6.Text
                        Case 7
                            Me.txtMemoryType.Text = Me.zzzOrganisation7.Text
                        Case 8
                            Me.txtMemoryType.Text = Me.zzzOrganisation8.Text
                        Case Else
                            Me.txtMemoryType.Text = ""
                    End Select
                    ' A memory type change re-checks the fibre count against the remaining memory.
                    TestedFibresChanged()
                Case 3 'Fibre Number change?
            End Select
        Catch ex As Exception
            Call GerrorMessenger(ModNum, 1, ex.Message)
        End Try
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim iDataExists As Integer = 0
        Dim sMessage As String = ""

        ' Boxes disabled by the layout stay unchecked, so wavelengths beyond NumWave end with
        ' Download False.
        WlSet.Download(0) = Me.chkSelect1.Checked
        WlSet.Download(1) = Me.chkSelect2.Checked
        WlSet.Download(2) = Me.chkSelect3.Checked
        WlSet.Download(3) = Me.chkSelect4.Checked
        ' For other firmware FieldOverwrite keeps whatever value the caller set.
        If FirmwareVersion = "2000" Then
            FieldOverwrite = Me.optOverwrite.Checked
        End If
        RaiseEvent DownloadOverwrite(iDataExists, MemoryStartIndex, FibreCount, FibreStartIndex, WlSet)

        If iDataExists = 0 Then
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Else
            ' Example: iDataExists = 31 gives the first two texts around the number 3, followed by
            ' the third text because 31 Mod 10 is 1.
            If iDataExists >= 10 Then sMessage = Me.zzzDownLoadCheck1.Text & " " & iDataExists \ 10 & " " & Me.zzzDownLoadCheck2.Text & vbLf & vbLf
            If (iDataExists Mod 10) = 1 Then sMessage &= Me.zzzDownLoadCheck3.Text & vbLf & vbLf
            sMessage &= Me.zzzDownLoadCheck4.Text

            ' Yes accepts, No closes as cancelled, and Cancel sets None, which keeps the dialog
            ' open for further edits.
            Select Case MsgBox(sMessage, MsgBoxStyle.YesNoCancel)
                Case MsgBoxResult.No
                    Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
                Case MsgBoxResult.Yes
                    Me.DialogResult = System.Windows.Forms.DialogResult.OK
                Case MsgBoxResult.Cancel
                    Me.DialogResult = System.Windows.Forms.DialogResult.None
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Clamps the entry to 1 to MemoryCount, and non-numeric text becomes 1; e.g. with MemoryCount
    ''' 50, "75" becomes "50" and MemoryStartIndex 49.
    ''' </summary>
    Private Sub txtMemoryStart_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMemoryStart.LostFocus
        If bValueAssign = True Then Exit Sub
        bValueAssign = True
        If Not IsNumeric(Me.txtMemoryStart.Text) Then
            Me.txtMemoryStart.Text = "1"
        ElseIf CDbl(Me.txtMemoryStart.Text) > MemoryCount Then
            Me.txtMemoryStart.Text = CStr(MemoryCount)
        ElseIf CDbl(Me.txtMemoryStart.Text) < 1 Then
            Me.txtMemoryStart.Text = "1"
        End If
        ' CInt rounds a fractional entry that passed the range checks.
        MemoryStartIndex = CInt(Me.txtMemoryStart.Text) - 1
        RaiseEvent MemConvertToNo(MemoryStartIndex)
        ' The box is rewritten from MemoryStartText, so the position shown is whatever the owner's
        ' conversion left there.
        SetMemoryStart(MemoryStartText)
        TestedFibresChanged()
        bValueAssign = False
    End Sub

    Private Sub txtTestedFibres_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTestedFibres.LostFocus
        If bValueAssign = True Then Exit Sub
        bValueAssign = True
        If Not IsNumeric(Me.txtTestedFibres.Text) Then
            ' Non-numeric text reverts to the last FibreCount and zero or less becomes 1;
            ' TestedFibresChanged applies the upper bound.
            Me.txtTestedFibres.Text = CStr(FibreCount)
        ElseIf CInt(Me.txtTestedFibres.Text) <= 0 Then
            Me.txtTestedFibres.Text = "1"
        End If
        TestedFibresChanged()
        bValueAssign = False
    End Sub

    Private Sub txtFibreStart_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFibreStart.LostFocus
        If bValueAssign = True Then Exit Sub
        bValueAssign = True
        If Not IsNumeric(Me.txtFibreStart.Text) Then
            Me.txtFibreStart.Text = CStr(FibreStartIndex)
        ElseIf CInt(Me.txtFibreStart.Text) <= 0 Then
            Me.txtFibreStart.Text = "1"
        End If
        ' The guard is cleared before FibreStartIndex is stored; no upper limit is applied to the
        ' fibre start.
        bValueAssign = False
        FibreStartIndex = CInt(txtFibreStart.Text)
    End Sub
    ''' <summary>
    ''' The number part goes to the text box and the label gets the leading part of sText, dropping
    ''' the number's length plus one separator character; e.g. "Cell 12" with number text "12"
    ''' leaves the label "Cell".
    ''' </summary>
    Public Sub SetMemoryStart(ByVal sText As String)
        Me.txtMemoryStart.Text = CStr(CInt(NumFilter(sText)))
        lblMemoryStart.Text = Strings.Left(sText, Len(sText) - Len(txtMemoryStart.Text) - 1)
    End Sub

    ''' <summary>
    ''' Resets the start to the first memory position on each call and limits FibreCount to the
    ''' smaller of DefaultFibreCount and MemoryCount, e.g. 12 and 8 give 8.
    ''' </summary>
    Private Sub frmThis_Layout()
        Call SetWaitCursor()
        Try
            MemoryStartIndex = 0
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
            ' Wavelength slots beyond NumWave are blanked and their check boxes disabled; the
            ' first slot is always filled and checked.
            For iLoop As Integer = 0 To 3
                Select Case iLoop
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
            Call GerrorMessenger(ModNum, 3, ex.Message)
        Finally
            Call RestoreCursor()
        End Try

        Try
            ' Only firmware "2000" offers the overwrite option, so the form and its controls are
            ' enlarged by 72 to make room for the revealed frame.
            If FirmwareVersion = "2000" Then
                Me.Height = Me.Height + 72
                Me.mpgSections.Height = Me.mpgSections.Height + 72
                Me.Download.Height = Me.Download.Height + 72
                Me.cmdOK.Top = Me.cmdOK.Top + 72
                Me.cmdCancel.Top = Me.cmdCancel.Top + 72
                Me.fraOverwrite.Visible = True
            End If
        Catch ex As Exception
            Call GerrorMessenger(ModNum, 4, ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Keeps MemoryStartIndex + FibreCount within MemoryCount, with a minimum of 1; e.g.
    ''' MemoryCount 50, index 45 and 10 requested give 5.
    ''' </summary>
    Private Sub TestedFibresChanged()
        If Not IsNumeric(Me.txtTestedFibres.Text) Then Exit Sub
        bValueAssign = True
        FibreCount = CInt(Me.txtTestedFibres.Text)
        If MemoryStartIndex + FibreCount > MemoryCount Then
            FibreCount = MemoryCount - MemoryStartIndex
            If FibreCount < 1 Then FibreCount = 1
            Me.txtTestedFibres.Text = CStr(FibreCount)
        End If
        bValueAssign = False
    End Sub

    ''' <summary>
    ''' Hides the base Show: it lays out the controls, hides the progress form, then blocks in
    ''' ShowDialog until DialogResult is set.
    ''' </summary>
    Public Overloads Sub Show()
        frmThis_Layout()
        UIFormProgress.Hide()
        ShowDialog()
    End Sub

    Private Sub lblOverwrite_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblOverwrite.Click

    End Sub
End Class
End Namespace
