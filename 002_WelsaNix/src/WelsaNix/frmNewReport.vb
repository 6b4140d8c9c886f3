' Collects the settings for a new report sheet: its name, an XSD file, and whether test data is
' laid out as a column or as one row with a choice of wavelengths. Callers pass values in through
' SetParas and the existing sheet names through SetShtNames, then call Show, which blocks until
' the dialog closes. Load copies the public fields into the controls. On OK, SaveAndVerify checks
' the controls and writes them back into the fields, and only then is DialogResult set. Callers
' then read the results back with GetParas.
Option Strict Off
Option Explicit On

Namespace WelsaNix
Public Class frmNewReport
    Inherits System.Windows.Forms.Form

    Const ModNum As Integer = 15
    Public sSheetName As String
    Public XSDFileName As String
    Public sXMLMapName As String
    Public iDataLayout As Integer 'data layout is 0 if disaply as Column in reports page, 1 if display as in one row
    Public iStatsLayout As Integer
    ''' <summary>
    ''' Holds one selection flag per wavelength, using the same index as Wavelength.
    ''' </summary>
    Public WLSelected() As Boolean
    Private sSheetNames() As String
    Private iSheetCnt As Integer
    Private Wavelength() As Double
    Private wlCnt As Integer
    Public Sub SetParas(ByVal NRParas As NRConfigData, ByVal NumOfWav As Integer, ByVal TestWL() As Integer)
        Dim i As Integer

        'Parameters Update------------------------------------------------------------------------------
        sSheetName = NRParas.sShtName
        XSDFileName = NRParas.sXSDPath
        sXMLMapName = NRParas.sXMLMap
        iDataLayout = NRParas.iDataLayout
        iStatsLayout = NRParas.iStatsLayout
        wlCnt = NumOfWav
        ' An upper bound of wlCnt gives wlCnt+1 slots. For example, NumOfWav 3 gives indices 0 to
        ' 3, and the loop fills 0 to 2. TestWL and NRParas.WLSelected need at least NumOfWav
        ' entries or the loop throws.
        ReDim Wavelength(wlCnt)
        ReDim WLSelected(wlCnt)
        For i = 0 To wlCnt - 1
            Wavelength(i) = TestWL(i)
            WLSelected(i) = NRParas.WLSelected(i)
        Next

    End Sub


    Public Sub GetParas(ByRef NRParas As NRConfigData)
        Dim i As Integer

        'Parameters Update------------------------------------------------------------------------------
        NRParas.sShtName = sSheetName
        NRParas.sXSDPath = XSDFileName
        NRParas.iDataLayout = iDataLayout
        NRParas.iStatsLayout = iStatsLayout
        ' Selections are copied back only for the one-row layout. For the column layout,
        ' NRParas.WLSelected keeps its previous contents.
        If iDataLayout = 1 Then
            ReDim NRParas.WLSelected(wlCnt)
            For i = 0 To wlCnt - 1
                NRParas.WLSelected(i) = WLSelected(i)
            Next
        End If

    End Sub

    Public Sub SetShtNames(ByVal sShtNames() As String, ByVal iCnt As Integer)
        Dim i As Integer

        iSheetCnt = iCnt

        ' These names are kept so SaveAndVerify can reject a duplicate sheet name. iCnt must not
        ' exceed the length of sShtNames.
        ReDim sSheetNames(iSheetCnt)
        For i = 0 To iSheetCnt - 1
            sSheetNames(i) = sShtNames(i)
        Next
    End Sub

    Private Sub UpdateWavelength(ByVal chk As CheckBox, ByVal i As Integer)

        ' Checkboxes past the configured count are cleared and disabled. For example, with wlCnt
        ' 2, the third and fourth boxes cannot be chosen.
        If i < wlCnt Then
            chk.Text = General.NumReplace(CStr(Wavelength(i)), chk.Text)
            chk.Checked = WLSelected(i)
        Else
            chk.Checked = False
            chk.Enabled = False
        End If


    End Sub

    Private Function SaveAndVerify() As Boolean
        Dim i As Integer

        ' Each failed check shows a message and jumps to the exit with the result still False, so
        ' the dialog stays open. The message texts come from the Text of the zzzMenuItem items.
        SaveAndVerify = False
        'Verify Sheet Name-------------------------------------------------------------------------
        If txtSheetName.Text = "" Then
            MsgBox(zzzMenuItem1.Text, MsgBoxStyle.Information)
            GoTo SaveAndVerifyExit
        Else
            For i = 0 To iSheetCnt - 1
                If txtSheetName.Text = sSheetNames(i) Then
                    MsgBox(zzzMenuItem2.Text, MsgBoxStyle.Information)
                    GoTo SaveAndVerifyExit
                End If
            Next
            sSheetName = txtSheetName.Text
        End If

        'Verify Column Setup--------------------------------------------------------------------------------
        If optTestDataLayoutA.Checked Then
            iDataLayout = 0
        ElseIf optTestDataLayoutB.Checked Then
            iDataLayout = 1
            ' Only four checkboxes exist. For any index above 3 no case matches, and WLSelected
            ' keeps its earlier value.
            For i = 0 To wlCnt - 1
                Select Case i
                    Case 0
                        WLSelected(i) = chkWavelength1.Checked
                    Case 1
                        WLSelected(i) = chkWavelength2.Checked
                    Case 2
                        WLSelected(i) = chkWavelength3.Checked
                    Case 3
                        WLSelected(i) = chkWavelength4.Checked
                End Select
            Next i
        Else
            ' If neither layout option is checked, iDataLayout is still set to -1 even though the
            ' check fails.
            iDataLayout = -1
            MsgBox(zzzMenuItem3.Text, MsgBoxStyle.Information)
            GoTo SaveAndVerifyExit
        End If

        SaveAndVerify = True
SaveAndVerifyExit:
    End Function

    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        ' DialogResult is left unset on failure, so the modal dialog does not close.
        If SaveAndVerify() Then
            Me.DialogResult = Windows.Forms.DialogResult.OK

        End If
    End Sub

    Private Sub cmdXML_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdXSD.Click
        Dim ofd As New OpenFileDialog

        ofd.InitialDirectory = KITSAppDocPath
        ofd.Filter = "xsd files (*.xsd)|*.xsd"
        ofd.FilterIndex = 2
        ofd.RestoreDirectory = True
        ofd.Title = "Select XML Schema Definition file for the report sheet"

        If ofd.ShowDialog() = DialogResult.OK Then
            XSDFileName = ofd.FileName
            ' The full path stays in XSDFileName, while the text box shows only what FilterName
            ' returns.
            txtXSDFile.Text = FilterName(XSDFileName)
        End If
    End Sub
    Private Sub UpdateWLGroup()

        ' If neither option is checked, the group keeps its current enabled state.
        If optTestDataLayoutA.Checked Then
            grpWavelengths.Enabled = False
        ElseIf optTestDataLayoutB.Checked Then
            grpWavelengths.Enabled = True
        End If

    End Sub
    Private Sub optTestDataLayoutA_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optTestDataLayoutA.Click

        UpdateWLGroup()
    End Sub

    Private Sub optTestDataLayoutB_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optTestDataLayoutB.Click
        UpdateWLGroup()
    End Sub

    Private Sub frmNewReport_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        Dim i As Integer

        txtSheetName.Text = sSheetName
        txtXSDFile.Text = FilterName(XSDFileName)
        txtXMLMap.Text = sXMLMapName

        For i = 0 To 3
            Select Case i
                Case 0
                    UpdateWavelength(chkWavelength1, 0)
                Case 1
                    UpdateWavelength(chkWavelength2, 1)
                Case 2
                    UpdateWavelength(chkWavelength3, 2)
                Case 3
                    UpdateWavelength(chkWavelength4, 3)
                Case Else
                    MsgBox("Not implemented for wavelength > 4.", vbInformation)
            End Select
        Next i

        ' Any other value leaves both options unchecked, so OK fails until the user picks a
        ' layout.
        If iDataLayout = 0 Then
            optTestDataLayoutA.Checked = True
        ElseIf iDataLayout = 1 Then
            optTestDataLayoutB.Checked = True
        End If

        ' The wavelength group is synced only after the option is set, so it matches the loaded
        ' layout.
        UpdateWLGroup()
    End Sub

    ''' <summary>
    ''' Hides the inherited Show so the form always opens modally.
    ''' </summary>
    Public Sub Show()
        Me.ShowDialog()
    End Sub
End Class
End Namespace
