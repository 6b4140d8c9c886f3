' A modal dialog for choosing a reference wavelength and value. SetReferenceSet must run before
' the dialog is shown, because Load fills cboLambda from the copied wavelengths. The user either
' keeps the stored reading (cmdSetRef) or types a numeric reference (cmdDefineRef). Both write
' Lambda and Reference for the caller to read once ShowDialog returns.
Option Strict On
Option Explicit On 

Namespace WelsaNix
Public Class frmReference
    Inherits System.Windows.Forms.Form

    Private Const ModNum As Integer = 17

    Public Sub SetReferenceSet(ByVal NumOfWav As Integer, ByVal RefSetting As ReferenceSetupSettings)
        wlCnt = NumOfWav
        Dim ctr As Integer
        ' Copies the first NumOfWav entries into the form's own RefSet, one element at a time.
        For ctr = 0 To wlCnt - 1
            RefSet.Wavelength(ctr) = RefSetting.Wavelength(ctr)
            RefSet.Reading(ctr) = RefSetting.Reading(ctr)
        Next
    End Sub

    Public Lambda As Integer
    Public Reference As Double
    Private RefSet As New ReferenceSetupSettings
    Private wlCnt As Integer
    Private Sub frmReference_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim ctr As Integer
        For ctr = 0 To wlCnt - 1
            cboLambda.Items.Add(RefSet.Wavelength(ctr))
        Next
        ' Needs at least one wavelength; this also raises SelectedIndexChanged, which fills
        ' txtReading.
        cboLambda.SelectedIndex = 0
        txtReading.Text = CStr(RefSet.Reading(0))
    End Sub

    Private Sub cmdDefineRef_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDefineRef.Click
        Lambda = RefSet.Wavelength(cboLambda.SelectedIndex)
        Try
            If IsNumeric(txtRef.Text) Then
                Reference = CDbl(txtRef.Text)
                ' Setting DialogResult closes the modal dialog, and ShowDialog returns Yes.
                Me.DialogResult = System.Windows.Forms.DialogResult.Yes
            Else
                MsgBox(zzzMenuItem1.Text)
            End If
        Catch ex As Exception
            GerrorMessenger(ModNum, _
                           1, ex.Message)
        End Try
    End Sub

    Private Sub cmdSetRef_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSetRef.Click
        Lambda = RefSet.Wavelength(cboLambda.SelectedIndex)
        Reference = RefSet.Reading(cboLambda.SelectedIndex)
    End Sub

    Private Sub txtRef_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRef.LostFocus
        ' Clears non-numeric input when focus leaves, so cmdDefineRef sees either a number or
        ' empty text.
        If Not IsNumeric(txtRef.Text) Then Me.txtRef.Text = ""
    End Sub

    Private Sub cboLambda_SelectedIndexChanged1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboLambda.SelectedIndexChanged
        txtReading.Text = CStr(RefSet.Reading(cboLambda.SelectedIndex))
    End Sub
    Public Shadows Sub Show()
        Me.ShowDialog()
    End Sub
End Class
End Namespace
