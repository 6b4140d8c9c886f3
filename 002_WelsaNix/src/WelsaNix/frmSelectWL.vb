' Lets the user pick two wavelengths, by index, from a loss-testing setting, where either list may
' be set to a "----" entry but not both. SetWavelengths must run before the form is shown, since
' the load handler fills both lists from the copied values and preselects the stored indices. The
' selection handlers then update Wavelength1 and Wavelength2, which the caller reads after the
' modal Show returns.
Namespace WelsaNix
Public Class frmSelectWL
    Inherits System.Windows.Forms.Form
    Private Const ModNum = 19
    Public Wavelength1 As Integer
    Public Wavelength2 As Integer
    Private Wavelen(4) As Double
    Private wlCnt As Integer

    Public Sub SetWavelengths(ByVal ltSetting As LossTestingSettings)
        wlCnt = ltSetting.NumOfWavelength
        For i = 0 To wlCnt - 1 Step 1
            Wavelen(i) = ltSetting.Wavelength(i)
        Next
    End Sub

    Private Sub cboWavelength1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboWavelength1.SelectedIndexChanged
        Dim WaveInd As Integer
        WaveInd = Me.cboWavelength1.SelectedIndex
        If WaveInd < 0 Then Exit Sub
        ' The "----" entry sits at index wlCnt. With wlCnt = 2, picking index 2 while Wavelength2
        ' is also 2 clears this selection and disables OK; otherwise index 2 is stored as
        ' Wavelength1.
        If (WaveInd >= wlCnt) And (Wavelength2 >= wlCnt) Then
            Me.cboWavelength1.SelectedIndex = -1
            Me.cmdOK.Enabled = False
            Exit Sub
        End If
        Me.cmdOK.Enabled = True
        Wavelength1 = WaveInd
    End Sub

    Private Sub cboWavelength2_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboWavelength2.SelectedValueChanged
        Dim WaveInd As Integer
        WaveInd = Me.cboWavelength2.SelectedIndex
        If WaveInd < 0 Then Exit Sub
        If (WaveInd >= wlCnt) And (Wavelength1 >= wlCnt) Then
            Me.cboWavelength2.SelectedIndex = -1
            Me.cmdOK.Enabled = False
            Exit Sub
        End If
        Me.cmdOK.Enabled = True
        Wavelength2 = WaveInd
    End Sub

    Private Sub frmSelectWL_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.cboWavelength1.Items.Clear()
        Me.cboWavelength2.Items.Clear()
        For i = 0 To wlCnt - 1 Step 1
            Me.cboWavelength1.Items.Add(Wavelen(i))
            Me.cboWavelength2.Items.Add(Wavelen(i))
        Next
        Me.cboWavelength1.Items.Add("----")
        Me.cboWavelength2.Items.Add("----")
        If (Wavelength1 >= 0) And (Wavelength1 < wlCnt) Then
            Me.cboWavelength1.SelectedIndex = Wavelength1
        End If
        ' Unlike the first list, an out-of-range second index falls back to index 0, and setting
        ' it raises the change handler.
        If (Wavelength2 >= 0) And (Wavelength2 < wlCnt) Then
            Me.cboWavelength2.SelectedIndex = Wavelength2
        Else
            Me.cboWavelength2.SelectedIndex = 0
        End If

    End Sub

    Public Overloads Sub Show()
        Me.ShowDialog()
    End Sub
End Class
End Namespace
