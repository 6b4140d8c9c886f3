' Drives a label-setup dialog whose UserForm lives in the host application and is reached only
' through Application.Run macros keyed by ModNum. The constructor asks the host to create the form
' and keeps a Hidden settings store. Show then wires the WithEvents fields by name through
' ConnectHandler before the host displays the form, so handlers only receive events after that
' step. Handlers read and write named variables in the Hidden store: per-item flags are key/value
' env strings under "Label Format <item>", Apply writes the defaults and the paper format, and
' Delete removes a layout from a semicolon list and deletes its variable before saving. Close
' drops the form reference and has the host destroy the form.
Imports System.Windows.Forms
Namespace SelvaRo
Public Class frmLabelSetup
    ''' <summary>
    ''' Identifies this dialog to every host macro (NewForm, ShowForm, DestroyForm and the control
    ''' lookups), so every call here must pass the same number.
    ''' </summary>
    Const ModNum = 7

#Region " Redirected Form Objects "
    ''' <summary>
    ''' Host-side form created in the constructor; ConnectHandler walks its Controls to fill the
    ''' fields below, and cmdClose clears it.
    ''' </summary>
    Private WithEvents frmThis As Microsoft.Vbe.Interop.Forms.UserForm
    Private WithEvents cmdClose As Microsoft.Vbe.Interop.Forms.CommandButton
    Private WithEvents cmdApply As Microsoft.Vbe.Interop.Forms.CommandButton
    Private WithEvents cmdNew As Microsoft.Vbe.Interop.Forms.CommandButton
    Private WithEvents cmdDelete As Microsoft.Vbe.Interop.Forms.CommandButton
    Private WithEvents cmdChangeFont As Microsoft.Vbe.Interop.Forms.CommandButton
    Private WithEvents mpgSetup As Microsoft.Vbe.Interop.Forms.MultiPage
    Private WithEvents chkFineTuning As Microsoft.Vbe.Interop.Forms.CheckBox
    Private WithEvents chkFineTuning2 As Microsoft.Vbe.Interop.Forms.CheckBox
    Private WithEvents chkNewLine As Microsoft.Vbe.Interop.Forms.CheckBox
    Private WithEvents chkPrintable As Microsoft.Vbe.Interop.Forms.CheckBox
    Private WithEvents cboItemNames As Microsoft.Vbe.Interop.Forms.ComboBox
    Private WithEvents cboPaperTypes As Microsoft.Vbe.Interop.Forms.ComboBox
    Private WithEvents cboLossTypes As Microsoft.Vbe.Interop.Forms.ComboBox
    Private WithEvents spbWidth As Microsoft.Vbe.Interop.Forms.SpinButton
    Private WithEvents spbSideMargin As Microsoft.Vbe.Interop.Forms.SpinButton
    Private WithEvents spbTopMargin As Microsoft.Vbe.Interop.Forms.SpinButton
    Private WithEvents spbPitchV As Microsoft.Vbe.Interop.Forms.SpinButton
    Private WithEvents spbPitchH As Microsoft.Vbe.Interop.Forms.SpinButton
    Private WithEvents spbHeight As Microsoft.Vbe.Interop.Forms.SpinButton
    Private WithEvents spbLabelsPerRow As Microsoft.Vbe.Interop.Forms.SpinButton
    Private WithEvents txtCompanyLogo As Microsoft.Vbe.Interop.Forms.TextBox
    Private WithEvents txtBatchNumber As Microsoft.Vbe.Interop.Forms.TextBox
    Private WithEvents txtLabelsPerRow As Microsoft.Vbe.Interop.Forms.TextBox
    Private WithEvents txtTopMargin As Microsoft.Vbe.Interop.Forms.TextBox
    Private WithEvents txtSideMargin As Microsoft.Vbe.Interop.Forms.TextBox
    Private WithEvents txtPitchH As Microsoft.Vbe.Interop.Forms.TextBox
    Private WithEvents txtPitchV As Microsoft.Vbe.Interop.Forms.TextBox
    Private WithEvents txtWidth As Microsoft.Vbe.Interop.Forms.TextBox
    Private WithEvents txtHeight As Microsoft.Vbe.Interop.Forms.TextBox
    Private WithEvents txtFontName As Microsoft.Vbe.Interop.Forms.TextBox
    Private WithEvents txtFontStyle As Microsoft.Vbe.Interop.Forms.TextBox
    Private WithEvents txtFontSize As Microsoft.Vbe.Interop.Forms.TextBox
#End Region

#Region " Form Events "
    ''' <summary>
    ''' Width, height and both pitches step by 1 when fine tuning is checked and by 25 otherwise;
    ''' the margin spinners are set separately by chkFineTuning.
    ''' </summary>
    Private Sub chkFineTuning2_Click() Handles chkFineTuning2.Click
        If chkFineTuning2.Value = True Then
            spbPitchH.SmallChange = 1
            spbPitchV.SmallChange = 1
            spbWidth.SmallChange = 1
            spbHeight.SmallChange = 1
        Else
            spbPitchH.SmallChange = 25
            spbPitchV.SmallChange = 25
            spbWidth.SmallChange = 25
            spbHeight.SmallChange = 25
        End If
    End Sub

    'Set spin button increments
    Private Sub chkFineTuning_Click() Handles chkFineTuning.Click
        ' Same 1-or-25 step rule as chkFineTuning2, applied only to the two margin spinners.
        If chkFineTuning.Value = True Then
            spbTopMargin.SmallChange = 1
            spbSideMargin.SmallChange = 1
        Else
            spbTopMargin.SmallChange = 25
            spbSideMargin.SmallChange = 25
        End If
    End Sub

    ''' <summary>
    ''' Reads the env string stored for the item chosen in cboItemNames, sets its NewLine key to Yes
    ''' or No from the checkbox, and writes the whole string back under the same name. A failure
    ''' before SetVariable writes nothing.
    ''' </summary>
    Private Sub chkNewLine_Click() Handles chkNewLine.Click
        Dim udtEnvStr As Interop.MIDRIVESLib.EnvString
        Try
            udtEnvStr = New Interop.MIDRIVESLib.EnvString
            udtEnvStr.EnvironStack = hidden.GetVariable("Label Format " & cboItemNames.Value)
            udtEnvStr.SetEnvString("NewLine", IIf(chkNewLine.Value = True, "Yes", "No"))
            hidden.SetVariable("Label Format " & cboItemNames.Value, udtEnvStr.EnvironStack, False)
        Catch objException As Exception
            udtEnvStr = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Same read-modify-write as chkNewLine_Click, applied to the Print key.
    ''' </summary>
    Private Sub chkPrintable_Click() Handles chkPrintable.Click
        Dim udtEnvStr As Interop.MIDRIVESLib.EnvString
        Try
            udtEnvStr = New Interop.MIDRIVESLib.EnvString
            udtEnvStr.EnvironStack = hidden.GetVariable("Label Format " & cboItemNames.Value)
            udtEnvStr.SetEnvString("Print", IIf(chkPrintable.Value = True, "Yes", "No"))
            hidden.SetVariable("Label Format " & cboItemNames.Value, udtEnvStr.EnvironStack, False)
            udtEnvStr = Nothing
        Catch objException As Exception
            udtEnvStr = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Each setting is its own read-modify-write: the Default key of the loss type and of two user
    ''' items, then the paper type as Label Paper Format. One EnvString is reused, so its
    ''' EnvironStack is reloaded before every change. Canceled becomes False only if every step
    ''' succeeds; an exception skips it, but CurrentLayout and any earlier writes remain in place.
    ''' </summary>
    Private Sub cmdApply_Click() Handles cmdApply.Click
        Dim udtEnvStr As Interop.MIDRIVESLib.EnvString
        Try
            ' Trimmed here, whereas Label Paper Format below receives the untrimmed combo value.
            CurrentLayout = Trim(cboPaperTypes.Value)
            udtEnvStr = New Interop.MIDRIVESLib.EnvString
            udtEnvStr.EnvironStack = hidden.GetVariable("Label Format Loss Type")
            udtEnvStr.SetEnvString("Default", Trim(cboLossTypes.Value))
            hidden.SetVariable("Label Format Loss Type", udtEnvStr.EnvironStack, False)
            udtEnvStr.EnvironStack = hidden.GetVariable("Label Format User Item 1")
            udtEnvStr.SetEnvString("Default", txtCompanyLogo.Value)
            hidden.SetVariable("Label Format User Item 1", udtEnvStr.EnvironStack, False)
            udtEnvStr.EnvironStack = hidden.GetVariable("Label Format User Item 2")
            udtEnvStr.SetEnvString("Default", txtBatchNumber.Value)
            hidden.SetVariable("Label Format User Item 2", udtEnvStr.EnvironStack, False)
            hidden.SetVariable("Label Paper Format", cboPaperTypes.Value, False)
            If mpgSetup.SelectedItem.Caption = "Layout" Or mpgSetup.SelectedItem.Caption = "Label Size" Then
            End If
            Canceled = False
            udtEnvStr = Nothing
        Catch objException As Exception
            udtEnvStr = Nothing
        End Try
    End Sub

    Private Sub cmdClose_Click() Handles cmdClose.Click
        ' Releases this object's reference before the host destroys the form for ModNum.
        Me.frmThis = Nothing
        Application.Run("DestroyForm", Me.ModNum)
    End Sub

    Private Sub spbLabelsPerRow_Change() Handles spbLabelsPerRow.Change
        ' Keeps the text box showing the spinner's current value.
        Me.txtLabelsPerRow.Value = Me.spbLabelsPerRow.Value
    End Sub

    Private Sub cmdDelete_Click() Handles cmdDelete.Click
        Dim i As Integer
        Dim s As String
        Dim v As String
        Dim vv As String
        Try
            s = cboPaperTypes.Value
            ' Layout names are kept as one string with each entry followed by ';', so the search
            ' key is the name plus ';'.
            v = s & ";"
            vv = hidden.GetVariable("Label Layout Names")
            ' Prefixing both strings with ';' forces a match to start at an entry boundary, so
            ' "A4" is not found inside "XA4;"; text compare ignores case. The extra leading ';'
            ' also makes i the entry's start in vv. For example, with vv = "A4;Letter;" and s =
            ' "Letter", ";Letter;" is found at 4 in ";A4;Letter;", and "Letter" starts at 4 in vv.
            i = InStr(1, ";" & vv, ";" & v, vbTextCompare)
            If i > 0 Then
                ' Cuts out the entry and its ';'. Continuing the example, Left(vv, 3) = "A4;" plus
                ' Mid(vv, 4 + 7) = "" gives "A4;". A name with no ';' after it, such as an
                ' unterminated last entry, is never found.
                vv = Left(vv, i - 1) & Mid(vv, i + Len(v))
                hidden.SetVariable("Label Layout Names", vv, True)
            Else
                ' For an unknown name, shows the message with s between the two text parts and
                ' stops before any variable, list item or file is changed.
                GtextMessenger(7, 7, m_tester.LegacyError(1007071, 1) & s & m_tester.LegacyError(1007071, 2), "")
                Exit Sub
            End If
            hidden.DeleteVariable("Label Layout " & s, True)

            ' Removes only the first list item equal to s. Exit For is needed because RemoveItem
            ' shifts later items down, while the loop bound stays fixed at the starting ListCount.
            For i = 0 To cboPaperTypes.ListCount - 1
                If (cboPaperTypes.List(i) = s) Then
                    cboPaperTypes.RemoveItem(i)
                    Exit For
                End If
            Next

            ' Saving comes last, after both the name list and the layout variable have changed.
            hidden.SaveToFile("Label Layout")
        Catch objException As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Matches each form control by name and stores a reference. Buttons, combos, check boxes,
    ''' spinners and text boxes are fetched through host macros so their events reach the handlers
    ''' above, while labels, the frame and mpgSetup are taken straight from the Controls collection.
    ''' Unlisted names are ignored. An exception stops the loop and is swallowed, leaving later
    ''' fields Nothing.
    ''' </summary>
    Private Sub ConnectHandler()
        Dim i As Integer
        Dim sName As String
        Try
            ' The loop counts from 1 but Controls.Item is indexed from 0, hence i - 1.
            For i = 1 To frmThis.Controls.Count
                sName = frmThis.Controls.Item(i - 1).Name
                Select Case sName
                    Case "cmdClose" : Me.cmdClose = Application.Run("FormButton", Me.ModNum, sName)
                    Case "cmdChangeFont" : Me.cmdChangeFont = Application.Run("FormButton", Me.ModNum, sName)
                    Case "cmdApply" : Me.cmdApply = Application.Run("FormButton", Me.ModNum, sName)
                    Case "cmdDelete" : Me.cmdDelete = Application.Run("FormButton", Me.ModNum, sName)
                    Case "cmdNew" : Me.cmdNew = Application.Run("FormButton", Me.ModNum, sName)
                    Case "cboItemNames" : Me.cboItemNames = Application.Run("FormCombo", Me.ModNum, sName)
                    Case "cboLossTypes" : Me.cboLossTypes = Application.Run("FormCombo", Me.ModNum, sName)
                    Case "cboPaperTypes" : Me.cboPaperTypes = Application.Run("FormCombo", Me.ModNum, sName)
                    Case "chkFineTuning" : Me.chkFineTuning = Application.Run("FormCheckbox", Me.ModNum, sName)
                    Case "chkFineTuning2" : Me.chkFineTuning2 = Application.Run("FormCheckbox", Me.ModNum, sName)
                    Case "chkNewLine" : Me.chkNewLine = Application.Run("FormCheckbox", Me.ModNum, sName)
                    Case "chkPrintable" : Me.chkPrintable = Application.Run("FormCheckbox", Me.ModNum, sName)
                    Case "spbWidth" : Me.spbWidth = Application.Run("FormSpinButton", Me.ModNum, sName)
                    Case "spbSideMargin" : Me.spbSideMargin = Application.Run("FormSpinButton", Me.ModNum, sName)
                    Case "spbTopMargin" : Me.spbTopMargin = Application.Run("FormSpinButton", Me.ModNum, sName)
                    Case "spbPitchV" : Me.spbPitchV = Application.Run("FormSpinButton", Me.ModNum, sName)
                    Case "spbPitchH" : Me.spbPitchH = Application.Run("FormSpinButton", Me.ModNum, sName)
                    Case "spbHeight" : Me.spbHeight = Application.Run("FormSpinButton", Me.ModNum, sName)
                    Case "spbLabelsPerRow" : Me.spbLabelsPerRow = Application.Run("FormSpinButton", Me.ModNum, sName)
                    Case "Label1" : Me.Label1 = frmThis.Controls.Item(i - 1)
                    Case "Label2" : Me.Label2 = frmThis.Controls.Item(i - 1)
                    Case "Label3" : Me.Label3 = frmThis.Controls.Item(i - 1)
                    Case "Label4" : Me.Label4 = frmThis.Controls.Item(i - 1)
                    Case "Label6" : Me.Label6 = frmThis.Controls.Item(i - 1)
                    Case "Label7" : Me.Label7 = frmThis.Controls.Item(i - 1)
                    Case "Label8" : Me.Label8 = frmThis.Controls.Item(i - 1)
                    Case "Label9" : Me.Label9 = frmThis.Controls.Item(i - 1)
                    Case "Label10" : Me.Label10 = frmThis.Controls.Item(i - 1)
                    Case "Label11" : Me.Label11 = frmThis.Controls.Item(i - 1)
                    Case "Label12" : Me.Label12 = frmThis.Controls.Item(i - 1)
                    Case "Label13" : Me.Label13 = frmThis.Controls.Item(i - 1)
                    Case "txtCompanyLogo" : Me.txtCompanyLogo = Application.Run("FormTextbox", Me.ModNum, sName)
                    Case "txtBatchNumber" : Me.txtBatchNumber = Application.Run("FormTextbox", Me.ModNum, sName)
                    Case "txtLabelsPerRow" : Me.txtLabelsPerRow = Application.Run("FormTextbox", Me.ModNum, sName)
                    Case "txtTopMargin" : Me.txtTopMargin = Application.Run("FormTextbox", Me.ModNum, sName)
                    Case "txtSideMargin" : Me.txtSideMargin = Application.Run("FormTextbox", Me.ModNum, sName)
                    Case "txtPitchH" : Me.txtPitchH = Application.Run("FormTextbox", Me.ModNum, sName)
                    Case "txtPitchV" : Me.txtPitchV = Application.Run("FormTextbox", Me.ModNum, sName)
                    Case "txtWidth" : Me.txtWidth = Application.Run("FormTextbox", Me.ModNum, sName)
                    Case "txtHeight" : Me.txtHeight = Application.Run("FormTextbox", Me.ModNum, sName)
                    Case "txtFontName" : Me.txtFontName = Application.Run("FormTextbox", Me.ModNum, sName)
                    Case "txtFontStyle" : Me.txtFontStyle = Application.Run("FormTextbox", Me.ModNum, sName)
                    Case "txtFontSize" : Me.txtFontSize = Application.Run("FormTextbox", Me.ModNum, sName)
                    Case "Frame4" : Me.Frame4 = frmThis.Controls.Item(i - 1)
                    Case "mpgSetup" : Me.mpgSetup = frmThis.Controls.Item(i - 1)
                End Select
            Next i
        Catch objException As Exception
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' ConnectHandler must run before ShowForm so the event fields are set before the user can
    ''' interact. frmThis must already exist from the constructor, or the wiring fails silently.
    ''' </summary>
    Public Sub Show()
        ConnectHandler()
        Application.Run("ShowForm", Me.ModNum)
    End Sub

#Region " Redirected Form Procedures and Functions "
    ''' <summary>
    ''' Held for reference only; they are not declared WithEvents.
    ''' </summary>
    Private Label1 As Microsoft.Vbe.Interop.Forms.Label
    Private Label2 As Microsoft.Vbe.Interop.Forms.Label
    Private Label3 As Microsoft.Vbe.Interop.Forms.Label
    Private Label4 As Microsoft.Vbe.Interop.Forms.Label
    Private Label6 As Microsoft.Vbe.Interop.Forms.Label
    Private Label7 As Microsoft.Vbe.Interop.Forms.Label
    Private Label8 As Microsoft.Vbe.Interop.Forms.Label
    Private Label9 As Microsoft.Vbe.Interop.Forms.Label
    Private Label10 As Microsoft.Vbe.Interop.Forms.Label
    Private Label11 As Microsoft.Vbe.Interop.Forms.Label
    Private Label12 As Microsoft.Vbe.Interop.Forms.Label
    Private Label13 As Microsoft.Vbe.Interop.Forms.Label
    Private Frame4 As Microsoft.Vbe.Interop.Forms.Frame
#End Region

    ''' <summary>
    ''' Set by Apply to the trimmed paper type.
    ''' </summary>
    Public CurrentLayout As String
    ''' <summary>
    ''' Set to False by Apply after all of its writes succeed; nothing shown here sets it to True.
    ''' </summary>
    Public Canceled As Boolean

    Private m_FontDlg As Interop.MIDRIVESLib.FontDlg
    ''' <summary>
    ''' Settings store shared by all handlers, supplied by the caller through the constructor.
    ''' </summary>
    Private hidden As Hidden

    ''' <summary>
    ''' Stores the Hidden instance and has the host create form ModNum; Show must be called
    ''' afterwards to wire and display it.
    ''' </summary>
    Public Sub New(ByVal h As Hidden)

        hidden = h
        frmThis = Application.Run("NewForm", Me.ModNum)
    End Sub

End Class
End Namespace
