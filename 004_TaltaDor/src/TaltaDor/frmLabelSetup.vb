' Runs a label setup dialog whose form is created, shown and destroyed by the host through
' KitsApplication.Run, always passing form number ModNum. The host also returns the form's
' controls by name, and these fill the WithEvents fields that the handlers below use. Settings
' live as named string variables in the Hidden store given to the constructor: a handler reads a
' variable, changes one key through EnvString, and writes the variable back. The calls run in
' order: New creates the form, Show binds the controls and then displays it, and Close releases
' the form and asks the host to destroy it.
Imports Interop
Imports Interop.MIDRIVESLib
Imports WelsaNix

Namespace TaltaDor
Public Class frmLabelSetup
    ''' <summary>
    ''' Identifies this form in every host call made here: NewForm, ShowForm, DestroyForm and each
    ''' per-control lookup.
    ''' </summary>
    Private Const ModNum As Int32 = 7

    ''' <summary>
    ''' Apply sets this to the trimmed paper type text. It is public so that the owner can read it.
    ''' </summary>
    Public CurrentLayout As String

    ''' <summary>
    ''' Only Apply assigns this, setting it to False, and only after all of Apply's writes have
    ''' succeeded.
    ''' </summary>
    Public Canceled As Boolean

    Private m_FontDlg As FontDlg

    ''' <summary>
    ''' The settings store passed to the constructor. All handlers read and write label settings
    ''' through it.
    ''' </summary>
    Private m_Hidden As Hidden


    ''' <summary>
    ''' The host form returned by NewForm. ConnectHandler walks its Controls collection, and Close
    ''' sets it to Nothing.
    ''' </summary>
    Private WithEvents frmThis As MSForms.UserForm
    Private WithEvents cmdClose As MSForms.CommandButton
    Private WithEvents cmdApply As MSForms.CommandButton
    Private WithEvents cmdNew As MSForms.CommandButton
    Private WithEvents cmdDelete As MSForms.CommandButton
    Private WithEvents cmdChangeFont As MSForms.CommandButton
    Private WithEvents mpgSetup As MSForms.MultiPage
    Private WithEvents chkFineTuning As MSForms.CheckBox
    Private WithEvents chkFineTuning2 As MSForms.CheckBox
    Private WithEvents chkNewLine As MSForms.CheckBox
    Private WithEvents chkPrintable As MSForms.CheckBox
    Private WithEvents cboItemNames As MSForms.ComboBox
    Private WithEvents cboPaperTypes As MSForms.ComboBox
    Private WithEvents cboLossTypes As MSForms.ComboBox
    Private WithEvents spbWidth As MSForms.SpinButton
    Private WithEvents spbSideMargin As MSForms.SpinButton
    Private WithEvents spbTopMargin As MSForms.SpinButton
    Private WithEvents spbPitchV As MSForms.SpinButton
    Private WithEvents spbPitchH As MSForms.SpinButton
    Private WithEvents spbHeight As MSForms.SpinButton
    Private WithEvents spbLabelsPerRow As MSForms.SpinButton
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
    ''' The labels and the frame are taken directly from the Controls collection rather than
    ''' requested from the host, and they are not WithEvents.
    ''' </summary>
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


    ''' <summary>
    ''' Switches the step of the pitch and size spinners between 1 and 25. For example, with the box
    ''' cleared, one click on spbWidth moves its value by 25.
    ''' </summary>
    Private Sub chkFineTuning2_Click()
        If chkFineTuning2.Value = True Then
            Me.spbPitchH.SmallChange = 1
            Me.spbPitchV.SmallChange = 1
            Me.spbWidth.SmallChange = 1
            Me.spbHeight.SmallChange = 1
        Else
            Me.spbPitchH.SmallChange = 25
            Me.spbPitchV.SmallChange = 25
            Me.spbWidth.SmallChange = 25
            Me.spbHeight.SmallChange = 25
        End If
    End Sub

    ''' <summary>
    ''' Does the same for the two margin spinners only, so margins and sizes can be fine-tuned
    ''' separately.
    ''' </summary>
    Private Sub chkFineTuning_Click()
        If chkFineTuning.Value = True Then
            Me.spbTopMargin.SmallChange = 1
            Me.spbSideMargin.SmallChange = 1
        Else
            Me.spbTopMargin.SmallChange = 25
            Me.spbSideMargin.SmallChange = 25
        End If
    End Sub

    ''' <summary>
    ''' Stores the NewLine flag in the variable named "Label Format " followed by the selected item.
    ''' For example, an item "Batch" updates "Label Format Batch". Any exception is caught and
    ''' dropped, so a failed read or write shows no message.
    ''' </summary>
    Private Sub chkNewLine_Click()
        Dim EnvStr As EnvString
        Dim sTemp As String
        Try
            EnvStr = New EnvString
            EnvStr.EnvironStack = m_Hidden.GetVariable("Label Format " & Me.cboItemNames.Value)
            ' The flag is stored as the text "Yes" or "No", not as a Boolean.
            sTemp = IIf(Me.chkNewLine.Value = True, "Yes", "No")
            EnvStr.SetEnvString("NewLine", sTemp)
            m_Hidden.SetVariable("Label Format " & Me.cboItemNames.Value, EnvStr.EnvironStack, False)
        Catch ex As Exception
            EnvStr = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as chkNewLine_Click, but it writes the Print key of the selected item's format
    ''' variable.
    ''' </summary>
    Private Sub chkPrintable_Click()
        Dim EnvStr As EnvString
        Dim sTemp As String
        Try
            EnvStr = New EnvString
            EnvStr.EnvironStack = m_Hidden.GetVariable("Label Format " & Me.cboItemNames.Value)
            sTemp = IIf(Me.chkPrintable.Value = True, "Yes", "No")
            EnvStr.SetEnvString("Print", sTemp)
            m_Hidden.SetVariable("Label Format " & Me.cboItemNames.Value, EnvStr.EnvironStack, False)
            EnvStr = Nothing
        Catch ex As Exception
            EnvStr = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Writes the loss type and the two user items, each as the Default key of its own variable,
    ''' and then the paper format name. One EnvString is reused, and its EnvironStack is replaced
    ''' before each SetEnvString, so keys from one variable never carry into the next.
    ''' </summary>
    Private Sub cmdApply_Click()
        Dim EnvStr As EnvString
        Try
            ' CurrentLayout is trimmed, while "Label Paper Format" below receives the combo value
            ' exactly as it stands.
            CurrentLayout = Trim(Me.cboPaperTypes.Value)
            EnvStr = New EnvString
            EnvStr.EnvironStack = m_Hidden.GetVariable("Label Format Loss Type")
            EnvStr.SetEnvString("Default", Trim(Me.cboLossTypes.Value))
            m_Hidden.SetVariable("Label Format Loss Type", EnvStr.EnvironStack, False)

            EnvStr.EnvironStack = m_Hidden.GetVariable("Label Format User Item 1")
            EnvStr.SetEnvString("Default", Me.txtCompanyLogo.Value)
            m_Hidden.SetVariable("Label Format User Item 1", EnvStr.EnvironStack, False)

            EnvStr.EnvironStack = m_Hidden.GetVariable("Label Format User Item 2")
            EnvStr.SetEnvString("Default", Me.txtBatchNumber.Value)
            m_Hidden.SetVariable("Label Format User Item 2", EnvStr.EnvironStack, False)
            m_Hidden.SetVariable("Label Paper Format", Me.cboPaperTypes.Value, False)
            If Me.mpgSetup.SelectedItem.Caption = "Layout" Or _
                    Me.mpgSetup.SelectedItem.Caption = "Label Size" Then
            End If
            ' Reached only if no earlier step threw. Otherwise the catch skips it, and any writes
            ' already made stay in the store.
            Canceled = False
            EnvStr = Nothing
        Catch ex As Exception
            EnvStr = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Drops this object's reference to the form before the host destroys it.
    ''' </summary>
    Private Sub cmdClose_Click()
        Me.frmThis = Nothing
        KitsApplication.Run("DestroyForm", ModNum)
    End Sub

    ''' <summary>
    ''' Copies the spinner value into its text box so the two show the same number.
    ''' </summary>
    Private Sub spbLabelsPerRow_Change()
        Me.txtLabelsPerRow.Value = spbLabelsPerRow.Value
    End Sub

    ''' <summary>
    ''' Removes the selected paper layout from the name list, the store, the combo and the external
    ''' file, in that order. Any exception is swallowed, so steps already done stay done.
    ''' </summary>
    Private Sub cmdDelete_Click()
        Dim rc As Int32
        Dim Paper As String
        Dim Entry As String
        Dim Names As String
        Dim iPos As Int32
        Try
            Paper = Me.cboPaperTypes.Value
            Entry = Paper & ";"
            ' The list holds semicolon-terminated names, such as "A4;Letter;".
            Names = m_Hidden.GetVariable("Label Layout Names")
            ' Putting ";" in front of both strings means only a whole entry can match, so "4;"
            ' cannot hit inside "A4;". The search ignores case. Because of the added leading ";",
            ' iPos is also the entry's start in Names. For Paper "Letter", ";Letter;" is found at
            ' 4 in ";A4;Letter;", and "Letter" starts at 4 in "A4;Letter;".
            iPos = InStr(1, ";" & Names, ";" & Entry, vbTextCompare)
            If iPos > 0 Then 'remove this item from the file and combo 
                ' Continuing the example: Left(Names, 3) gives "A4;" and Mid(Names, 4 + 7) gives
                ' "", so the list becomes "A4;".
                Names = Left(Names, iPos - 1) & Mid(Names, iPos + Len(Entry))
                m_Hidden.SetVariable("Label Layout Names", Names, True)
            Else
                ' An unknown name shows a message built from two legacy text pieces around the
                ' paper name, then leaves without deleting anything.
                GerrorMessenger(7, 7, m_tester.LegacyError(1007071, 1) & _
                    Paper & m_tester.LegacyError(1007071, 2))
                Exit Sub
            End If
            m_Hidden.DeleteVariable("Label Layout " & Paper, True)
            ' Only the first combo entry equal to Paper is removed. This comparison is exact,
            ' unlike the case-insensitive list search above.
            For rc = 0 To Me.cboPaperTypes.ListCount - 1
                If Me.cboPaperTypes.List(rc) = Paper Then
                    Me.cboPaperTypes.RemoveItem(rc)
                    Exit For
                End If
            Next
            m_labelprinting.SaveToExtFile("Label Layout")
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Walks the form's controls and fills each field whose name matches a case. Controls with
    ''' names not listed are ignored. Item is zero-based, hence i - 1. Buttons, combos, check boxes,
    ''' spinners and text boxes are requested from the host by type and name. If anything throws,
    ''' the walk stops silently and later fields stay unset.
    ''' </summary>
    Private Sub ConnectHandler()
        Try
            Dim i As Int32
            Dim Name As String

            For i = 1 To Me.frmThis.Controls.Count
                Name = CStr(Me.frmThis.Controls.Item(i - 1).Name)
                Select Case Name
                    Case "cmdClose"
                        cmdClose = KitsApplication.Run("FormButton", ModNum, Name)
                    Case "cmdChangeFont"
                        cmdChangeFont = KitsApplication.Run("FormButton", ModNum, Name)
                    Case "cmdApply"
                        cmdApply = KitsApplication.Run("FormButton", ModNum, Name)
                    Case "cmdDelete"
                        cmdDelete = KitsApplication.Run("FormButton", ModNum, Name)
                    Case "cmdNew"
                        cmdNew = KitsApplication.Run("FormButton", ModNum, Name)
                    Case "cboItemNames"
                        cboItemNames = KitsApplication.Run("FormCombo", ModNum, Name)
                    Case "cboLossTypes"
                        cboLossTypes = KitsApplication.Run("FormCombo", ModNum, Name)
                    Case "cboPaperTypes"
                        cboPaperTypes = KitsApplication.Run("FormCombo", ModNum, Name)
                    Case "chkFineTuning"
                        chkFineTuning = KitsApplication.Run("FormCheckbox", ModNum, Name)
                    Case "chkFineTuning2"
                        chkFineTuning2 = KitsApplication.Run("FormCheckbox", ModNum, Name)
                    Case "chkNewLine"
                        chkNewLine = KitsApplication.Run("FormCheckbox", ModNum, Name)
                    Case "chkPrintable"
                        chkPrintable = KitsApplication.Run("FormCheckbox", ModNum, Name)
                    Case "spbWidth"
                        spbWidth = KitsApplication.Run("FormSpinButton", ModNum, Name)
                    Case "spbSideMargin"
                        spbSideMargin = KitsApplication.Run("FormSpinButton", ModNum, Name)
                    Case "spbTopMargin"
                        spbTopMargin = KitsApplication.Run("FormSpinButton", ModNum, Name)
                    Case "spbPitchV"
                        spbPitchV = KitsApplication.Run("FormSpinButton", ModNum, Name)
                    Case "spbPitchH"
                        spbPitchH = KitsApplication.Run("FormSpinButton", ModNum, Name)
                    Case "spbHeight"
                        spbHeight = KitsApplication.Run("FormSpinButton", ModNum, Name)
                    Case "spbLabelsPerRow"
                        spbLabelsPerRow = KitsApplication.Run("FormSpinButton", ModNum, Name)
                    Case "Label1"
                        Label1 = Me.frmThis.Controls.Item(i - 1)
                    Case "Label2"
                        Label2 = Me.frmThis.Controls.Item(i - 1)
                    Case "Label3"
                        Label3 = Me.frmThis.Controls.Item(i - 1)
                    Case "Label4"
                        Label4 = Me.frmThis.Controls.Item(i - 1)
                    Case "Label6"
                        Label6 = Me.frmThis.Controls.Item(i - 1)
                    Case "Label7"
                        Label7 = Me.frmThis.Controls.Item(i - 1)
                    Case "Label8"
                        Label8 = Me.frmThis.Controls.Item(i - 1)
                    Case "Label9"
                        Label9 = Me.frmThis.Controls.Item(i - 1)
                    Case "Label10"
                        Label10 = Me.frmThis.Controls.Item(i - 1)
                    Case "Label11"
                        Label11 = Me.frmThis.Controls.Item(i - 1)
                    Case "Label12"
                        Label12 = Me.frmThis.Controls.Item(i - 1)
                    Case "Label13"
                        Label13 = Me.frmThis.Controls.Item(i - 1)
                    Case "txtCompanyLogo"
                        txtCompanyLogo = KitsApplication.Run("FormTextbox", ModNum, Name)
                    Case "txtBatchNumber"
                        txtBatchNumber = KitsApplication.Run("FormTextbox", ModNum, Name)
                    Case "txtLabelsPerRow"
                        txtLabelsPerRow = KitsApplication.Run("FormTextbox", ModNum, Name)
                    Case "txtTopMargin"
                        txtTopMargin = KitsApplication.Run("FormTextbox", ModNum, Name)
                    Case "txtSideMargin"
                        txtSideMargin = KitsApplication.Run("FormTextbox", ModNum, Name)
                    Case "txtPitchH"
                        txtPitchH = KitsApplication.Run("FormTextbox", ModNum, Name)
                    Case "txtPitchV"
                        txtPitchV = KitsApplication.Run("FormTextbox", ModNum, Name)
                    Case "txtWidth"
                        txtWidth = KitsApplication.Run("FormTextbox", ModNum, Name)
                    Case "txtHeight"
                        txtHeight = KitsApplication.Run("FormTextbox", ModNum, Name)
                    Case "txtFontName"
                        txtFontName = KitsApplication.Run("FormTextbox", ModNum, Name)
                    Case "txtFontStyle"
                        txtFontStyle = KitsApplication.Run("FormTextbox", ModNum, Name)
                    Case "txtFontSize"
                        txtFontSize = KitsApplication.Run("FormTextbox", ModNum, Name)
                    Case "Frame4"
                        Frame4 = Me.frmThis.Controls.Item(i - 1)

                    Case "mpgSetup"
                        mpgSetup = Me.frmThis.Controls.Item(i - 1)


                End Select
            Next
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Must follow New, because it needs frmThis. Controls are bound before the form is shown, so
    ''' the fields are set by the time the user can act.
    ''' </summary>
    Public Sub Show()
        ConnectHandler()
        KitsApplication.Run("ShowForm", ModNum)
    End Sub

    ''' <summary>
    ''' Keeps the settings store and asks the host to create form ModNum. Controls are not bound
    ''' until Show.
    ''' </summary>
    Sub New(ByVal h As Hidden)
        m_Hidden = h
        Me.frmThis = KitsApplication.Run("NewForm", ModNum)
    End Sub
End Class
End Namespace
