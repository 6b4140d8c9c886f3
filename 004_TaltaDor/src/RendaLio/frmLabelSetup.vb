' Edits label-printing settings held in a Hidden variable store, binding host-made form controls
' to this class and writing each change back as the user acts. The constructor asks the host macro
' NewForm for form number 7, and Show binds every named control through host macros before
' displaying the form. The click handlers read and rewrite store variables such as "Label Format
' <item>" and "Label Layout Names". Per-item options are loaded into an EnvString, changed one key
' at a time and written back whole. Close drops the form reference and asks the host to destroy
' form 7.
Namespace RendaLio

Public Class frmLabelSetup

    ''' <summary>
    ''' Form number passed to every Application.Run call, so the host macros (NewForm, ShowForm,
    ''' DestroyForm and the Form* control getters) act on this form and no other.
    ''' </summary>
    Private Const ModNum As Integer = 7
    ''' <summary>
    ''' Trimmed paper type chosen by the last apply; it is written before any other apply step, so
    ''' it is set even if a later step throws.
    ''' </summary>
    Public CurrentLayout As String
    ''' <summary>
    ''' Set to False only when an apply runs through every step without an exception.
    ''' </summary>
    Public Canceled As Boolean

    'Form Controls
    Dim m_FontDlg As MIDRIVESLib.FontDlg
    ''' <summary>
    ''' Variable store supplied to the constructor; every setting this form reads, writes, deletes
    ''' or saves goes through it.
    ''' </summary>
    Private m_Hidden As Hidden
    Private Label1 As MSForms.Label
    Private Label2 As MSForms.Label
    Private Label3 As MSForms.Label
    Private Label4 As MSForms.Label
    Private Label6 As MSForms.Label
    Private Label7 As MSForms.Label
    Private Label8 As MSForms.Label
    Private Label9 As MSForms.Label
    Private Label10 As MSForms.Label
    Private Label11 As MSForms.Label
    Private Label12 As MSForms.Label
    Private Label13 As MSForms.Label
    Private Frame4 As MSForms.Frame

    'References to Form Controls
    Private WithEvents frmThis As MSForms.UserForm

    ''' <summary>
    ''' Declared WithEvents so the host-supplied buttons assigned in ConnectHandler can raise events
    ''' into this class; they stay Nothing until Show has run ConnectHandler.
    ''' </summary>
    Private WithEvents cmdClose As MSForms.CommandButton
    Private WithEvents cmdApply As MSForms.CommandButton
    Private WithEvents cmdNew As MSForms.CommandButton
    Private WithEvents cmdDelete As MSForms.CommandButton
    Private WithEvents cmdChangeFont As MSForms.CommandButton

    ''' <summary>
    ''' Taken straight from the form's Controls collection rather than through a host getter macro.
    ''' </summary>
    Private WithEvents mpgSetup As MSForms.MultiPage

    Private WithEvents chkFineTuning As MSForms.CheckBox
    Private WithEvents chkFineTuning2 As MSForms.CheckBox
    Private WithEvents chkNewLine As MSForms.CheckBox
    Private WithEvents chkPrintable As MSForms.CheckBox
    Private WithEvents cboItemNames As MSForms.ComboBox

    Private WithEvents cboPaperTypes As MSForms.ComboBox

    Private WithEvents cboLossTypes As MSForms.ComboBox

    ''' <summary>
    ''' The spin buttons drive the matching text boxes; their step size is set by the two
    ''' fine-tuning check boxes.
    ''' </summary>
    Private WithEvents spbLabelsPerRow As MSForms.SpinButton
    Private WithEvents spbHeight As MSForms.SpinButton
    Private WithEvents spbPitchH As MSForms.SpinButton
    Private WithEvents spbPitchV As MSForms.SpinButton
    Private WithEvents spbTopMargin As MSForms.SpinButton
    Private WithEvents spbSideMargin As MSForms.SpinButton
    Private WithEvents spbWidth As MSForms.SpinButton

    Private WithEvents txtCompanyLogo As MSForms.TextBox
    Private WithEvents txtBatchNumber As MSForms.TextBox
    Private WithEvents txtLabelsPerRow As MSForms.TextBox
    Private WithEvents txtTopMargin As MSForms.TextBox
    Private WithEvents txtSideMargin As MSForms.TextBox
    Private WithEvents txtPitchH As MSForms.TextBox
    Private WithEvents txtPitchV As MSForms.TextBox
    Private WithEvents txtWidth As MSForms.TextBox
    Private WithEvents txtHeight As MSForms.TextBox

    Private WithEvents txtFontName As MSForms.TextBox
    Private WithEvents txtFontStyle As MSForms.TextBox
    Private WithEvents txtFontSize As MSForms.TextBox


    ''' <summary>
    ''' Picks the step for the pitch and size spinners: checked gives SmallChange 1, unchecked gives
    ''' 25, so one click moves a width by 1 or by 25 units.
    ''' </summary>
    Private Sub chkFineTuning2_Click()
        Dim iVal As Integer
        If (chkFineTuning2.Value = True) Then
            iVal = 1
        Else
            iVal = 25
        End If
        spbPitchH.SmallChange = iVal
        spbPitchV.SmallChange = iVal
        spbWidth.SmallChange = iVal
        spbHeight.SmallChange = iVal
    End Sub


    ''' <summary>
    ''' Same 1-or-25 step rule as chkFineTuning2, but for the two margin spinners only, so margins
    ''' and sizes can be tuned separately.
    ''' </summary>
    Private Sub chkFineTuning_Click()
        Dim iVal As Integer
        If (chkFineTuning.Value = True) Then
            iVal = 1
        Else
            iVal = 25
        End If
        spbTopMargin.SmallChange = iVal
        spbSideMargin.SmallChange = iVal
    End Sub

    ''' <summary>
    ''' Stores the check state as "Yes" or "No" under the NewLine key of the selected item's format
    ''' string.
    ''' </summary>
    Private Sub chkNewLine_Click()
        Dim e As MIDRIVESLib.EnvString
        Try
            e = New MIDRIVESLib.EnvString
            ' The variable name is built from the item combo's value, so the change applies only
            ' to the item selected when the box is clicked.
            e.EnvironStack = m_Hidden.GetVariable("Label Format " & cboItemNames.Value)
            Dim sValue As String = IIf(chkNewLine.Value = True, "Yes", "No")
            e.SetEnvString("NewLine", sValue)
            ' Writing the whole stack back keeps every other key of the item's format string as it
            ' was loaded; only NewLine changes.
            m_Hidden.SetVariable("Label Format " & cboItemNames.Value, e.EnvironStack, False)
        Catch ex As Exception
            Debug.Assert(False, ex.Message)
            e = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Same read, change one key, write back pattern as chkNewLine, using the Print key instead.
    ''' </summary>
    Private Sub chkPrintable_Click()
        Dim e As MIDRIVESLib.EnvString
        Try
            e = New MIDRIVESLib.EnvString
            e.EnvironStack = m_Hidden.GetVariable("Label Format " & cboItemNames.Value)
            Dim sValue As String = IIf(chkPrintable.Value = True, "Yes", "No")
            e.SetEnvString("Print", sValue)
            m_Hidden.SetVariable("Label Format " & cboItemNames.Value, e.EnvironStack, False)
            e = Nothing
        Catch ex As Exception
            Debug.Assert(False, ex.Message)
            e = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Saves the loss type, the two user items and the paper type to the store; one EnvString
    ''' instance is reused, and its stack is reloaded from each variable before that variable is
    ''' edited.
    ''' </summary>
    Private Sub cmdApply_Click()
        Dim i, maxx As Integer
        Dim e As MIDRIVESLib.EnvString
        Dim s As String
        Try
            ' Trimmed here, while the "Label Paper Format" variable below receives the combo value
            ' untrimmed.
            CurrentLayout = Trim(cboPaperTypes.Value)

            e = New MIDRIVESLib.EnvString
            e.EnvironStack = m_Hidden.GetVariable("Label Format Loss Type")
            ' The loss type is trimmed before storage; the logo and batch texts below are stored
            ' as typed.
            e.SetEnvString("Default", Trim(cboLossTypes.Value))
            m_Hidden.SetVariable("Label Format Loss Type", e.EnvironStack, False)

            'save the company logo in the correct environment variable
            e.EnvironStack = m_Hidden.GetVariable("Label Format User Item 1")
            e.SetEnvString("Default", txtCompanyLogo.Value)
            m_Hidden.SetVariable("Label Format User Item 1", e.EnvironStack, False)

            'save the batch number in the correct environment variable
            e.EnvironStack = m_Hidden.GetVariable("Label Format User Item 2")
            e.SetEnvString("Default", txtBatchNumber.Value)
            m_Hidden.SetVariable("Label Format User Item 2", e.EnvironStack, False)

            ' Set the global variable to reflect the change in paper type
            m_Hidden.SetVariable("Label Paper Format", cboPaperTypes.Value, False)

            If (mpgSetup.SelectedItem.Caption = "Layout") Or (mpgSetup.SelectedItem.Caption = "Label Size") Then
            Else
            End If
            ' Reached only when no step above threw; any exception skips this line and leaves
            ' Canceled unchanged.
            Canceled = False
            e = Nothing
        Catch ex As Exception
            Debug.Assert(False, ex.Message)
            e = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Drops this class's form reference first, then asks the host to destroy form 7; Show would
    ''' have to rebind after this.
    ''' </summary>
    Private Sub cmdClose_Click()
        frmThis = Nothing
        Application.Run("DestroyForm", ModNum)
    End Sub

    ''' <summary>
    ''' Copies the spinner value into its text box; the text box is not copied back into the spinner
    ''' here.
    ''' </summary>
    Private Sub spbLabelsPerRow_Change()
        txtLabelsPerRow.Text = CStr(spbLabelsPerRow.Value)
    End Sub

    ''' <summary>
    ''' Removes the selected layout from the semicolon-terminated name list, deletes its stored
    ''' layout, drops it from the combo and saves the "Label Layout" group to file.
    ''' </summary>
    Private Sub cmdDelete_Click()
        Dim s, r, sNames As String
        Dim i As Integer
        Try
            s = CType(cboPaperTypes.Value, String)
            ' Each name in the list ends with ";", so "Avery" is searched for as "Avery;"; the
            ' last entry must carry its trailing ";" to be found.
            r = s & ";"
            sNames = m_Hidden.GetVariable("Label Layout Names")
            ' Putting ";" before both the list and the name matches only whole entries, including
            ' the first, without case sensitivity. With sNames "A4;Avery;Letter;",
            ' ";A4;Avery;Letter;" holds ";Avery;" at position 4.
            i = InStr(1, ";" & sNames, ";" & r, vbTextCompare)
            If (i > 0) Then
                ' Because of the one-character prefix, i is the entry's start in the unprefixed
                ' list: Left gives "A4;", Mid from 4 + 6 = 10 gives "Letter;", leaving
                ' "A4;Letter;".
                sNames = Left(sNames, i - 1) & Mid(sNames, i + Len(r))
                m_Hidden.SetVariable("Label Layout Names", sNames, True)
            Else
                ' An unknown name only produces a message; nothing is deleted, removed or saved.
                GtextMessenger(ModNum, ModNum, m_tester.LegacyError(1007071, 1) + s + m_tester.LegacyError(1007071, 2), "")
                Exit Sub
            End If
            ' Runs after the name list is already rewritten; an exception from here on leaves the
            ' earlier steps in place.
            m_Hidden.DeleteVariable("Label Layout " & s, True)
            ' Only the first combo entry equal to the name is removed.
            For i = 0 To cboPaperTypes.ListCount - 1
                If (cboPaperTypes.List(i) = s) Then
                    cboPaperTypes.RemoveItem(i)
                    Exit For
                End If
            Next i
            m_Hidden.SaveToFile("Label Layout")
            Exit Sub
        Catch ex As Exception
            Debug.Assert(False, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Walks the form's controls and assigns each known name to its field: buttons, combos, check
    ''' boxes, spinners and text boxes come from host getter macros, while labels, the frame and the
    ''' multipage are taken from the collection itself.
    ''' </summary>
    Private Sub ConnectHandler()
        Dim i As Integer
        Dim fmCname As String
        Try
            ' The loop counts from 1 while the collection is read at i - 1, so items 0 through
            ' Count - 1 are visited.
            For i = 1 To frmThis.Controls.Count
                fmCname = frmThis.Controls.Item(i - 1).Name
                Select Case fmCname
                    Case "cmdClose"
                        cmdClose = Application.Run("FormButton", ModNum, fmCname)
                    Case "cmdChangeFont"
                        cmdChangeFont = Application.Run("FormButton", ModNum, fmCname)
                    Case "cmdApply"
                        cmdApply = Application.Run("FormButton", ModNum, fmCname)
                    Case "cmdDelete"
                        cmdDelete = Application.Run("FormButton", ModNum, fmCname)
                    Case "cmdNew"
                        cmdNew = Application.Run("FormButton", ModNum, fmCname)
                    Case "cboItemNames"
                        cboItemNames = Application.Run("FormCombo", ModNum, fmCname)
                    Case "cboLossTypes"
                        cboLossTypes = Application.Run("FormCombo", ModNum, fmCname)
                    Case "cboPaperTypes"
                        cboPaperTypes = Application.Run("FormCombo", ModNum, fmCname)
                    Case "chkFineTuning"
                        chkFineTuning = Application.Run("FormCheckbox", ModNum, fmCname)
                    Case "chkFineTuning2"
                        chkFineTuning2 = Application.Run("FormCheckbox", ModNum, fmCname)
                    Case "chkNewLine"
                        chkNewLine = Application.Run("FormCheckbox", ModNum, fmCname)
                    Case "chkPrintable"
                        chkPrintable = Application.Run("FormCheckbox", ModNum, fmCname)
                    Case "spbWidth"
                        spbWidth = Application.Run("FormSpinButton", ModNum, fmCname)
                    Case "spbSideMargin"
                        spbSideMargin = Application.Run("FormSpinButton", ModNum, fmCname)
                    Case "spbTopMargin"
                        spbTopMargin = Application.Run("FormSpinButton", ModNum, fmCname)
                    Case "spbPitchV"
                        spbPitchV = Application.Run("FormSpinButton", ModNum, fmCname)
                    Case "spbPitchH"
                        spbPitchH = Application.Run("FormSpinButton", ModNum, fmCname)
                    Case "spbHeight"
                        spbHeight = Application.Run("FormSpinButton", ModNum, fmCname)
                    Case "spbLabelsPerRow"
                        spbLabelsPerRow = Application.Run("FormSpinButton", ModNum, fmCname)
                    Case "Label1"
                        Label1 = frmThis.Controls.Item(i - 1)
                    Case "Label2"
                        Label2 = frmThis.Controls.Item(i - 1)
                    Case "Label3"
                        Label3 = frmThis.Controls.Item(i - 1)
                    Case "Label4"
                        Label4 = frmThis.Controls.Item(i - 1)
                    Case "Label6"
                        Label6 = frmThis.Controls.Item(i - 1)
                    Case "Label7"
                        Label7 = frmThis.Controls.Item(i - 1)
                    Case "Label8"
                        Label8 = frmThis.Controls.Item(i - 1)
                    Case "Label9"
                        Label9 = frmThis.Controls.Item(i - 1)
                    Case "Label10"
                        Label10 = frmThis.Controls.Item(i - 1)
                    Case "Label11"
                        Label11 = frmThis.Controls.Item(i - 1)
                    Case "Label12"
                        Label12 = frmThis.Controls.Item(i - 1)
                    Case "Label13"
                        Label13 = frmThis.Controls.Item(i - 1)
                    Case "txtCompanyLogo"
                        txtCompanyLogo = Application.Run("FormTextbox", ModNum, fmCname)
                    Case "txtBatchNumber"
                        txtBatchNumber = Application.Run("FormTextbox", ModNum, fmCname)
                    Case "txtLabelsPerRow"
                        txtLabelsPerRow = Application.Run("FormTextbox", ModNum, fmCname)
                    Case "txtTopMargin"
                        txtTopMargin = Application.Run("FormTextbox", ModNum, fmCname)
                    Case "txtSideMargin"
                        txtSideMargin = Application.Run("FormTextbox", ModNum, fmCname)
                    Case "txtPitchH"
                        txtPitchH = Application.Run("FormTextbox", ModNum, fmCname)
                    Case "txtPitchV"
                        txtPitchV = Application.Run("FormTextbox", ModNum, fmCname)
                    Case "txtWidth"
                        txtWidth = Application.Run("FormTextbox", ModNum, fmCname)
                    Case "txtHeight"
                        txtHeight = Application.Run("FormTextbox", ModNum, fmCname)
                    Case "txtFontName"
                        txtFontName = Application.Run("FormTextbox", ModNum, fmCname)
                    Case "txtFontStyle"
                        txtFontStyle = Application.Run("FormTextbox", ModNum, fmCname)
                    Case "txtFontSize"
                        txtFontSize = Application.Run("FormTextbox", ModNum, fmCname)
                    Case "Frame4"
                        Frame4 = frmThis.Controls.Item(i - 1)
                    Case "mpgSetup"
                        mpgSetup = frmThis.Controls.Item(i - 1)
                    Case Else
                        ' Names not in this list are only logged, and their controls stay unbound.
                        Debug.WriteLine("TODO: TaltaDor.Form." & ModNum & " " & i & ":" & fmCname)
                End Select
            Next i
        Catch ex As Exception
            Debug.Assert(False, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Binding must come before ShowForm so the WithEvents fields hold the host's controls by the
    ''' time the form is on screen.
    ''' </summary>
    Public Sub Show()
        ConnectHandler()
        Application.Run("ShowForm", ModNum)
    End Sub


    ''' <summary>
    ''' Must be the first call: it stores the variable store and gets the form that ConnectHandler
    ''' later walks.
    ''' </summary>
    Public Sub New(ByVal h As Hidden)
        m_Hidden = h
        frmThis = Application.Run("NewForm", ModNum)
    End Sub
End Class
End Namespace
