' Presents a dialog for merging a stored report into the current one, and carries the choices in
' public fields. The caller fills the job, date, terminal name, TestDirections and iCSVFileType
' fields before calling Show. Show is modal, so it returns only after the dialog closes. The Load
' handler copies the fields into controls and sets the direction checkboxes from TestDirections.
' The checkbox handlers keep a fixed direction from being unticked, and the OK click encodes the
' final choices into the Merge fields for the caller to read.
#Region " Imports "
Imports VB = Microsoft.VisualBasic
#End Region
#Region " Option Statements "
#End Region

Namespace WelsaNix
Public Class frmReportMerge
    Inherits System.Windows.Forms.Form

    Private Const ModNum As Integer = 18 ' This variable identifies the module in Err statements

    ' Stored Data Job/Report Data
    Public StoredJobNo As String
    Public StoredDate As String
    ' Current Data Job/Report Data
    Public CurrentJobNo As String
    Public CurrentDate As String
    Public StoredATerminalName As String
    Public StoredBTerminalName As String
    Public CurrentATerminalName As String
    Public CurrentBTerminalName As String
    ''' <summary>
    ''' Two-digit code: the ones digit sets the direction boxes and the tens digit sets the ORLat
    ''' boxes, so 21 ticks A2B only and chkORLatB only.
    ''' </summary>
    Public TestDirections As Integer
    Public iCSVFileType As Integer

    Public MergeMappingDirect As Boolean
    Public MergeJobDetails As Boolean
    Public MergeParameters As Boolean
    Public MergeOverwrite As Boolean
    ''' <summary>
    ''' 0 means both directions are ticked, 1 means A2B only, 2 means B2A only, and 3 means neither.
    ''' </summary>
    Public MergeDataSelection As Integer
    ''' <summary>
    ''' Unlike MergeDataSelection, 0 here means neither box is ticked and 3 means both.
    ''' </summary>
    Public MergeORLSelection As Integer

    ''' <summary>
    ''' Disabled checkboxes, as in the CSV case, still have their Checked state copied here.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ' Store option selected by user for Later Access by Report Merge Procedure
        MergeJobDetails = chkMergeJobDetails.Checked
        MergeParameters = chkMergeParameters.Checked
        MergeOverwrite = optOverWrite.Checked
        MergeMappingDirect = optMappingDirect.Checked
        If chkSelectA2B.Checked And chkSelectB2A.Checked Then
            MergeDataSelection = 0
        ElseIf chkSelectA2B.Checked And Not chkSelectB2A.Checked Then
            MergeDataSelection = 1
        ElseIf Not chkSelectA2B.Checked And chkSelectB2A.Checked Then
            MergeDataSelection = 2
        Else
            MergeDataSelection = 3
        End If

        If Not chkORLatA.Checked And Not chkORLatB.Checked Then
            MergeORLSelection = 0
        ElseIf chkORLatA.Checked And Not chkORLatB.Checked Then
            MergeORLSelection = 1
        ElseIf Not chkORLatA.Checked And chkORLatB.Checked Then
            MergeORLSelection = 2
        Else
            MergeORLSelection = 3
        End If

    End Sub

    Private Sub chkSelectA2B_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSelectA2B.CheckedChanged
        CheckDirection()
    End Sub

    Private Sub chkSelectB2A_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSelectB2A.CheckedChanged
        CheckDirection()
    End Sub

    Private Sub chkORLatA_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkORLatA.CheckedChanged
        CheckDirection()
    End Sub

    Private Sub chkORLatB_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkORLatB.CheckedChanged
        CheckDirection()
    End Sub
    ''' <summary>
    ''' When the ones digit of TestDirections is 1 or 2, that direction's box cannot stay unticked.
    ''' The user is warned and the pairing is forced back. Setting Checked raises CheckedChanged
    ''' again, but the condition is then false, so this recursion stops after one level.
    ''' </summary>
    Private Sub CheckDirection()
        Dim ReverseDirection As Integer

        ' For example, a TestDirections of 21 gives 1 here, which locks A2B on.
        ReverseDirection = TestDirections Mod (10)
        If (ReverseDirection = 1 And Not chkSelectA2B.Checked) _
          Or (ReverseDirection = 2 And Not chkSelectB2A.Checked) Then
            MsgBox(zzzMenuItem7.Text, MsgBoxStyle.Exclamation)
            If ReverseDirection = 1 Then
                chkSelectA2B.Checked = True
                chkSelectB2A.Checked = False
            ElseIf ReverseDirection = 2 Then
                chkSelectA2B.Checked = False
                chkSelectB2A.Checked = True
            End If
        End If
    End Sub
    Private Sub frmReportMerge_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim sNameA, sNameB As String
        Dim TempString As String

        ' This procedure sets up this form prior to display

        ' Stored Data Job/Report Data
        txtStoredJobNo.Text = StoredJobNo
        txtStoredDate.Text = StoredDate
        ' Current Data Job/Report Data and create radio button names
        txtCurrentJobNo.Text = CurrentJobNo
        txtCurrentDate.Text = CurrentDate
        ' Trim treats Nothing as empty, so missing names also fall back to A or B. The defaults
        ' are written back to the public fields, not only to the display.
        If Trim(StoredATerminalName) = "" Then StoredATerminalName = "A"
        If Trim(StoredBTerminalName) = "" Then StoredBTerminalName = "B"
        If Trim(CurrentATerminalName) = "" Then CurrentATerminalName = "A"
        If Trim(CurrentBTerminalName) = "" Then CurrentBTerminalName = "B"

        ' The direct mapping pairs stored A with current A and stored B with current B. The swap
        ' caption on the next option crosses them instead.
        TempString = " (" + StoredATerminalName + " " + zzzMenuItem3.Text + " " + CurrentATerminalName + ", " _
          + StoredBTerminalName + " " + zzzMenuItem3.Text + " " + CurrentBTerminalName + ")"
        optMappingDirect.Text = zzzMenuItem1.Text + TempString
        TempString = " (" + StoredATerminalName + " " + zzzMenuItem3.Text + " " + CurrentBTerminalName + ", " _
          + StoredBTerminalName + " " + zzzMenuItem3.Text + " " + CurrentATerminalName + ")"
        optMappingSwap.Text = zzzMenuItem2.Text + TempString
        ' Names are cut to six characters for the checkbox captions only, so a name such as
        ' Feeder12 shows as Feeder.
        sNameA = VB.Left(Trim(CurrentATerminalName), 6)
        sNameB = VB.Left(Trim(CurrentBTerminalName), 6)
        chkSelectA2B.Text = sNameA + " -> " + sNameB
        chkSelectB2A.Text = sNameB + " -> " + sNameA
        chkORLatA.Text = zzzMenuItem8.Text + sNameA
        chkORLatB.Text = zzzMenuItem8.Text + sNameB

        lblStoredReportName.Text = zzzMenuItem5.Text + StoredATerminalName + zzzMenuItem6.Text + StoredBTerminalName
        lblCurrentReportName.Text = zzzMenuItem5.Text + CurrentATerminalName + zzzMenuItem6.Text + CurrentBTerminalName

        ' Any ones digit from 3 to 9 clears both direction boxes.
        Select Case (TestDirections Mod 10)
            Case 0
                chkSelectA2B.Checked = True
                chkSelectB2A.Checked = True
            Case 1
                chkSelectA2B.Checked = True
                chkSelectB2A.Checked = False
            Case 2
                chkSelectA2B.Checked = False
                chkSelectB2A.Checked = True
            Case Else
                chkSelectA2B.Checked = False
                chkSelectB2A.Checked = False
        End Select
        ' A tens digit above 2 matches no case, so both ORLat boxes keep whatever state they
        ' already had.
        Select Case (TestDirections \ 10)
            Case 0
                chkORLatA.Checked = False
                chkORLatB.Checked = False
            Case 1
                chkORLatA.Checked = True
                chkORLatB.Checked = False
            Case 2
                chkORLatA.Checked = False
                chkORLatB.Checked = True
        End Select

        ' if this merge is for a CSV file then the stored job details and parameters cannot be used
        If iCSVFileType = 1 Then
            chkMergeJobDetails.Enabled = False
            chkMergeParameters.Enabled = False
        End If

    End Sub
    ''' <summary>
    ''' Shadows the base Show so that any caller of Show gets a modal dialog, and can read the Merge
    ''' fields once it returns.
    ''' </summary>
    Public Overloads Sub Show()

        ShowDialog()

    End Sub

End Class
End Namespace
