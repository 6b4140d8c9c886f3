' Edits the settings used to print labels: the font and visibility for each label item, the paper
' layout geometry, the default loss type and two user items. All of these are settings strings
' handled through EnvString. The form never reads stored settings itself. It raises
' LabelGetVarHidden with a variable name and a step tag, and the public continuation methods
' (those ending in _Rest, _Next, _Last and _2 to _4) then parse VarStringUpdate, so that field
' must hold the requested variable's value before each one runs. Changes go back out through
' SetVarHidden, DeleteVariable and SaveToFile.
Namespace WelsaNix
Public Class frmLabelSetup
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Passed as the first argument to every GerrorMessenger call here, together with a different
    ''' number for each catch block, from 1 to 10.
    ''' </summary>
    Const ModNum As Integer = 12
    'Member variables to receive the label layouts
    Public UserItem1 As String
    ''' <summary>
    ''' UserItem1 and UserItem2 are settings strings whose Default entry fills txtCompanyLogo and
    ''' txtBatchNumber at load.
    ''' </summary>
    Public UserItem2 As String
    ''' <summary>
    ''' A list of names, each ending in a semicolon, such as "A4;Letter;", which is split into
    ''' cboPaperTypes at load.
    ''' </summary>
    Public LayoutNames As String
    Public LossType As String 'The default type of loss used by the labels
    Public CurrentLayout As String 'The current paper format in use
    ''' <summary>
    ''' The layout name preselected at load; when it is empty, the first layout in the list is
    ''' selected.
    ''' </summary>
    Public LabelPaperFormat As String
    Public GetVarReady As Boolean
    ''' <summary>
    ''' The input to every continuation method; each one parses it, so it must hold the value of the
    ''' variable requested just before.
    ''' </summary>
    Public VarStringUpdate As String
    Dim bInitForm As Boolean
    ''' <summary>
    ''' Shared by cmdNew_Click, cmdNew_Next, cmdNew_Last and UpdateLabelParas_4; cmdNew_Last stores
    ''' the layout under this name, so it must be set before any tag 10 request.
    ''' </summary>
    Dim NewLayoutName As String
    Dim strcmdNew As String   'Is needed for overcome of a repetative warning

    ''' <summary>
    ''' The integer tags what asked for the variable: 1 item chosen, 2 layout chosen, 3 new line
    ''' toggled, 4 printable toggled, 5 font changed, 6 to 8 apply steps, 9 names for a new layout,
    ''' 10 layout to save, 11 names for a delete.
    ''' </summary>
    Public Event LabelGetVarHidden(ByVal VarName As String, ByVal i As Integer)
    Public Event SetVarHidden(ByVal VarName As String, ByVal VarStr As String)
    Public Event SaveToFile(ByVal VarName As String)
    Public Event DeleteVariable(ByVal VarName As String)
    Public Event PrintAsLabelsEvt()

    Private Sub cboItemNames_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboItemNames.SelectedIndexChanged
        'Get the current label format values
        RaiseEvent LabelGetVarHidden("Label Format " & cboItemNames.Text, 1)
    End Sub

    ''' <summary>
    ''' Fills the font boxes and the two checkboxes from VarStringUpdate, using Arial, Regular and
    ''' 10 when a key is missing.
    ''' </summary>
    Public Sub cboItemNames_Rest()
        'Fill text boxes with the formatting information 
        Dim EnvString As EnvString
        Dim strWork As String = ""

        Try
            EnvString = New EnvString
            EnvString.EnvironStack = VarStringUpdate
            If Not EnvString.GetEnvString("Font", strWork) Then strWork = "Arial"
            txtFontName.Text = strWork
            If Not EnvString.GetEnvString("Style", strWork) Then strWork = "Regular"
            txtFontStyle.Text = strWork
            If Not EnvString.GetEnvString("Size", strWork) Then strWork = "10"
            txtFontSize.Text = strWork
            If Not EnvString.GetEnvString("Print", strWork) Then strWork = "Yes"
            ' Only an exact "No" clears Printable; any other value, including a missing key,
            ' leaves it checked.
            chkPrintable.Checked = IIf(strWork = "No", False, True)
            If Not EnvString.GetEnvString("NewLine", strWork) Then strWork = "Yes"
            ' The reverse rule from Printable: only "Yes" checks New Line, and any other stored
            ' value clears it.
            chkNewLine.Checked = IIf(strWork = "Yes", True, False)
            EnvString = Nothing
        Catch ex As Exception
            GerrorMessenger(ModNum, 1, ex.Message)
            EnvString = Nothing
        End Try
    End Sub

    Private Sub cboPaperTypes_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboPaperTypes.SelectedIndexChanged
        ' Kept in CurrentLayout so that the apply steps can store the geometry under this layout
        ' later.
        CurrentLayout = cboPaperTypes.Text
        RaiseEvent LabelGetVarHidden("Label Layout " & CurrentLayout, 2)
    End Sub

    ''' <summary>
    ''' The spin controls hold hundredths, and a missing key leaves its control unchanged.
    ''' </summary>
    Public Sub cboPaperTypes_Rest()
        Dim EnvString As EnvString
        Dim strWork As String = ""

        Try
            'Fill text boxes with the label information 
            EnvString = New EnvString
            EnvString.EnvironStack = VarStringUpdate
            ' CInt throws on a value that is not numeric; the catch then reports it and the
            ' remaining fields are not loaded.
            If EnvString.GetEnvString("Numbers", strWork) Then numLabelsPerRow.Value = CInt(strWork)
            ' For example, "2.5" becomes 250, and numTopMargin_ValueChanged shows it as 2.5.
            If EnvString.GetEnvString("Top", strWork) Then numTopMargin.Value = CInt(100 * DVal(strWork))
            ' The TextChanged handler below then replaces this text with the spin value divided by
            ' 100, so the box ends up matching its spin control.
            txtTopMargin.Text = strWork
            If EnvString.GetEnvString("Side", strWork) Then numSideMargin.Value = CInt(100 * DVal(strWork))
            txtSideMargin.Text = strWork
            If EnvString.GetEnvString("H-Pitch", strWork) Then numPitchH.Value = CInt(100 * DVal(strWork))
            txtPitchH.Text = strWork
            If EnvString.GetEnvString("V-Pitch", strWork) Then numPitchV.Value = CInt(100 * DVal(strWork))
            txtPitchV.Text = strWork
            If EnvString.GetEnvString("Width", strWork) Then numWidth.Value = CInt(100 * DVal(strWork))
            txtWidth.Text = strWork
            If EnvString.GetEnvString("Height", strWork) Then numHeight.Value = CInt(100 * DVal(strWork))
            txtHeight.Text = strWork
            EnvString = Nothing
        Catch ex As Exception
            GerrorMessenger(ModNum, 2, ex.Message)
            EnvString = Nothing
        End Try
    End Sub

    Private Sub chkFineTuning2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkFineTuning2.Click
        FineTuning2_Click()
    End Sub

    ''' <summary>
    ''' An increment of 1 moves the shown value by 0.01, and 25 moves it by 0.25, for the pitches
    ''' and the label size.
    ''' </summary>
    Private Sub FineTuning2_Click()
        If chkFineTuning2.Checked Then
            numPitchH.Increment = 1
            numPitchV.Increment = 1
            numWidth.Increment = 1
            numHeight.Increment = 1
        Else
            numPitchH.Increment = 25
            numPitchV.Increment = 25
            numWidth.Increment = 25
            numHeight.Increment = 25
        End If
    End Sub
    Private Sub chkFineTuning_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkFineTuning.Click
        FineTuning_Click()
    End Sub
    ''' <summary>
    ''' Applies the same 0.01 or 0.25 steps to the two margins.
    ''' </summary>
    Private Sub FineTuning_Click()
        If chkFineTuning.Checked Then
            numTopMargin.Increment = 1
            numSideMargin.Increment = 1
        Else
            numTopMargin.Increment = 25
            numSideMargin.Increment = 25
        End If
    End Sub

    ''' <summary>
    ''' Asks for the current item's format with tag 3, so that chkNewLine_Rest can change only the
    ''' NewLine entry.
    ''' </summary>
    Private Sub chkNewLine_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkNewLine.Click
        RaiseEvent LabelGetVarHidden("Label Format " & cboItemNames.Text, 3)
    End Sub

    ''' <summary>
    ''' Changes only NewLine inside the stored format string and writes the whole string back, so
    ''' the font and Print entries are kept.
    ''' </summary>
    Public Sub chkNewLine_Rest()
        'Just say from the control what should be done
        Dim EnvString As EnvString
        Dim strNewVal As String

        Try
            EnvString = New EnvString
            EnvString.EnvironStack = VarStringUpdate
            strNewVal = IIf(chkNewLine.Checked, "Yes", "No")
            EnvString.SetEnvString("NewLine", strNewVal)
            RaiseEvent SetVarHidden("Label Format " & cboItemNames.Text, EnvString.EnvironStack)
        Catch ex As Exception
            GerrorMessenger(ModNum, 3, ex.Message)
            EnvString = Nothing
        End Try
    End Sub

    Private Sub chkPrintable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkPrintable.Click
        'If the check status is changed change it also in the control
        RaiseEvent LabelGetVarHidden("Label Format " & cboItemNames.Text, 4)
    End Sub

    ''' <summary>
    ''' Works like chkNewLine_Rest, but for the Print entry.
    ''' </summary>
    Public Sub chkPrintable_Rest()
        'Just say from the control what should be done
        Dim EnvString As EnvString
        Dim strNewVal As String

        Try
            EnvString = New EnvString
            EnvString.EnvironStack = VarStringUpdate
            strNewVal = IIf(chkPrintable.Checked, "Yes", "No")
            EnvString.SetEnvString("Print", strNewVal)
            RaiseEvent SetVarHidden("Label Format " & cboItemNames.Text, EnvString.EnvironStack)
            EnvString = Nothing
        Catch ex As Exception
            GerrorMessenger(ModNum, 4, ex.Message)
            EnvString = Nothing
        End Try
    End Sub

    Private Sub cmdApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdApply.Click
        UpdateLabelParas()
    End Sub

    ''' <summary>
    ''' Starts the apply chain: tag 6 leads to UpdateLabelParas_2, which asks with tag 7 for _3,
    ''' which asks with tag 8 for _4. Each step writes the variable it was handed and then requests
    ''' the next one, so the steps must run in this order.
    ''' </summary>
    Private Sub UpdateLabelParas()
        Try
            CurrentLayout = Trim(cboPaperTypes.Text)
            RaiseEvent LabelGetVarHidden("Label Format Loss Type", 6)
        Catch ex As Exception
            GerrorMessenger(ModNum, 5, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Stores the chosen loss type as the Default entry of the loss type variable, then requests
    ''' user item 1.
    ''' </summary>
    Public Sub UpdateLabelParas_2()
        Dim EnvString As EnvString = New EnvString
        EnvString.EnvironStack = VarStringUpdate
        EnvString.SetEnvString("Default", Trim(cboLossTypes.Text))
        RaiseEvent SetVarHidden("Label Format Loss Type", EnvString.EnvironStack)
        RaiseEvent LabelGetVarHidden("Label Format User Item 1", 7)
        EnvString = Nothing
    End Sub

    ''' <summary>
    ''' Stores txtCompanyLogo as user item 1's Default, then requests user item 2.
    ''' </summary>
    Public Sub UpdateLabelParas_3()
        Dim EnvString As EnvString = New EnvString
        EnvString.EnvironStack = VarStringUpdate
        EnvString.SetEnvString("Default", txtCompanyLogo.Text)
        RaiseEvent SetVarHidden("Label Format User Item 1", EnvString.EnvironStack)
        RaiseEvent LabelGetVarHidden("Label Format User Item 2", 8)
        EnvString = Nothing
    End Sub

    ''' <summary>
    ''' The last apply step: it stores txtBatchNumber, then saves the paper choice and, on the
    ''' layout tabs, the geometry.
    ''' </summary>
    Public Sub UpdateLabelParas_4()
        Dim EnvString As EnvString = New EnvString
        EnvString.EnvironStack = VarStringUpdate
        EnvString.SetEnvString("Default", txtBatchNumber.Text)
        RaiseEvent SetVarHidden("Label Format User Item 2", EnvString.EnvironStack)
        ' The paper format is stored as the bare layout name, not as a settings string.
        RaiseEvent SetVarHidden("Label Paper Format", cboPaperTypes.Text)
        ' On any other tab, only the defaults and the paper format are written.
        If mpgSetup.SelectedTab.Text = "Layout" Or mpgSetup.SelectedTab.Text = "Label Size" Then
            ' The values on screen are stored under the chosen layout and saved, as New... does.
            NewLayoutName = CurrentLayout
            ' Tag 10 leads to the same final step as creating a layout, which writes the on-screen
            ' geometry under NewLayoutName and saves.
            RaiseEvent LabelGetVarHidden("Label Layout " & NewLayoutName, 10)
        End If
        EnvString = Nothing
    End Sub

    Private Sub cmdChangeFont_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdChangeFont.Click
        'Pop up the font change dialogue
        Try
            FontDialog1.Font.Name.Insert(1, "Arial")
            ' Cancelling leaves both the boxes and the stored format as they were.
            If FontDialog1.ShowDialog() = DialogResult.Cancel Then Exit Sub
            txtFontName.Text = FontDialog1.Font.Name
            txtFontStyle.Text = FontDialog1.Font.Style.ToString
            txtFontSize.Text = FontDialog1.Font.Size

            ' Tag 5 leads to cmdChangeFont_Rest, which copies the three boxes into the current
            ' item's format.
            RaiseEvent LabelGetVarHidden("Label Format " & cboItemNames.Text, 5)

        Catch ex As Exception
            GerrorMessenger(ModNum, 6, ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Writes Font, Style and Size into the selected item's format and keeps its other keys.
    ''' </summary>
    Public Sub cmdChangeFont_Rest()
        'Just say from the control what should be done
        Dim EnvString As EnvString
        EnvString = New EnvString
        EnvString.EnvironStack = VarStringUpdate
        EnvString.SetEnvString("Font", txtFontName.Text)
        EnvString.SetEnvString("Style", txtFontStyle.Text)
        EnvString.SetEnvString("Size", txtFontSize.Text)
        RaiseEvent SetVarHidden("Label Format " & cboItemNames.Text, EnvString.EnvironStack)
        EnvString = Nothing
    End Sub

    Private Sub numHeight_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles numHeight.ValueChanged
        ' Turns hundredths back into units for display, for example 125 into 1.25; the five
        ' handlers below do the same.
        txtHeight.Text = System.Convert.ToDouble(numHeight.Value) / 100
    End Sub

    Private Sub numPitchH_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles numPitchH.ValueChanged
        txtPitchH.Text = System.Convert.ToDouble(numPitchH.Value) / 100
    End Sub

    Private Sub numPitchV_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles numPitchV.ValueChanged
        txtPitchV.Text = System.Convert.ToDouble(numPitchV.Value) / 100
    End Sub

    Private Sub numSideMargin_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles numSideMargin.ValueChanged
        txtSideMargin.Text = System.Convert.ToDouble(numSideMargin.Value) / 100
    End Sub

    Private Sub numTopMargin_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles numTopMargin.ValueChanged
        txtTopMargin.Text = System.Convert.ToDouble(numTopMargin.Value) / 100
    End Sub

    Private Sub numWidth_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles numWidth.ValueChanged
        txtWidth.Text = System.Convert.ToDouble(numWidth.Value) / 100
    End Sub

    Private Sub cmdNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNew.Click
        'Create a new paper layout name
        NewLayoutName = InputBox(zzzLabelNames1.Text, zzzLabelNames2.Text)
        ' InputBox returns an empty string on cancel or a blank entry, which abandons the new
        ' layout.
        If NewLayoutName = "" Then Exit Sub

        ' A ";" would split the name in the stored list, and "Names" would make "Label Layout " &
        ' name equal the list variable "Label Layout Names".
        If InStr(1, NewLayoutName, ";") > 0 Or NewLayoutName = "Names" Then
            MsgBox(zzzLabelNames3.Text)
            Exit Sub
        End If

        ' Requests the names list so that cmdNew_Next can check for duplicates.
        RaiseEvent LabelGetVarHidden("Label Layout Names", 9)

    End Sub

    Public Sub cmdNew_Next()
        ' Check if yet exists and if not add to list of names
        Dim WorkString As String
        Dim Result As Integer

        Try
            WorkString = VarStringUpdate

            ' CompareMethod.Text ignores case, so "a4" counts as existing when "A4;" is stored.
            If InStr(1, WorkString, NewLayoutName & ";", CompareMethod.Text) <= 0 Then
                'Layout does not exist - create it
                WorkString = WorkString & NewLayoutName & ";"
                RaiseEvent SetVarHidden("Label Layout Names", WorkString)
                cboPaperTypes.Items.Add(NewLayoutName)

                For Result = 0 To cboPaperTypes.Items.Count - 1
                    If cboPaperTypes.Items.Item(Result) Is NewLayoutName Then
                        cboPaperTypes.SelectedIndex = Result
                        Exit For
                    End If
                Next

            Else
                'Layout exists
                MsgBox(zzzLabelNames4.Text & NewLayoutName & zzzLabelNames5.Text)
                Exit Sub
            End If

            'Just say from the control what should be done
            strcmdNew = WorkString
            ' Tag 10 leads to cmdNew_Last, which saves the geometry currently on screen under the
            ' new name.
            RaiseEvent LabelGetVarHidden("Label Layout " & NewLayoutName, 10)

        Catch ex As Exception
            GerrorMessenger(ModNum, 7, ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Builds the layout string from the on-screen values on top of whatever VarStringUpdate holds
    ''' for that layout, then stores and saves it.
    ''' </summary>
    Public Sub cmdNew_Last()
        Dim EnvString As EnvString
        Dim strWork As String
        Dim NumIn As Integer
        Dim NumOut As Integer

        Try
            EnvString = New EnvString
            EnvString.EnvironStack = VarStringUpdate

            'Fill text boxes with the label information 

            strWork = strcmdNew

            NumOut = 0
            If EnvString.GetEnvString("Numbers", strWork) Then NumOut = CInt(strWork)
            NumIn = System.Convert.ToInt32(numLabelsPerRow.Value)
            ' At least one label per row is stored; a value of 0 is raised to 1 on screen as well.
            If NumIn < 1 Then
                NumIn = 1
                numLabelsPerRow.Value = 1
            End If
            EnvString.SetEnvString("Numbers", NumIn & "")

            ' DVal followed by & "" turns the displayed text back into a number string; because
            ' the boxes mirror the spin controls, each value has at most two decimals.
            strWork = DVal(txtTopMargin.Text) & ""
            EnvString.SetEnvString("Top", strWork)
            strWork = DVal(txtSideMargin.Text) & ""
            EnvString.SetEnvString("Side", strWork)
            strWork = DVal(txtPitchH.Text) & ""
            EnvString.SetEnvString("H-Pitch", strWork)
            strWork = DVal(txtPitchV.Text) & ""
            EnvString.SetEnvString("V-Pitch", strWork)
            strWork = DVal(txtWidth.Text) & ""
            EnvString.SetEnvString("Width", strWork)
            strWork = DVal(txtHeight.Text) & ""
            EnvString.SetEnvString("Height", strWork)

            RaiseEvent SetVarHidden("Label Layout " & NewLayoutName, EnvString.EnvironStack)
            RaiseEvent SaveToFile("Label Layout")
            EnvString = Nothing

        Catch ex As Exception
            GerrorMessenger(ModNum, 8, ex.Message)
            EnvString = Nothing
        End Try
    End Sub

    Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDelete.Click
        RaiseEvent LabelGetVarHidden("Label Layout Names", 11)
    End Sub

    ''' <summary>
    ''' Removes the selected layout from the names list, deletes its variable and its dropdown
    ''' entry, and saves.
    ''' </summary>
    Public Sub cmdDelete_Rest()
        Dim Index As Integer
        Dim LayoutName, WorkString, WordString As String

        Try
            LayoutName = cboPaperTypes.Text
            WordString = LayoutName & ";"
            WorkString = VarStringUpdate

            ' Putting ";" in front of both the list and the word anchors the match at a name
            ' boundary. Example: the list "A4;Letter;" and the word "Letter;" give Index 4 in
            ' ";A4;Letter;".
            Index = InStr(1, ";" & WorkString, ";" & WordString, CompareMethod.Text)
            If Index > 0 Then
                ' With Index 4 and the word "Letter;", Left keeps "A4;" and Mid from position 11
                ' adds nothing, which leaves "A4;".
                WorkString = Strings.Left(WorkString, Index - 1) & Mid(WorkString, Index + Len(WordString))
                RaiseEvent SetVarHidden("Label Layout Names", WorkString)
                RaiseEvent DeleteVariable("Label Layout " & LayoutName)

            Else
                'Layout Name do not stand in the list of names
                MsgBox(zzzLabelFormat1.Text & WordString & zzzLabelFormat2.Text)
                Exit Sub

            End If

            'Remove from the dropdown box
            For Index = 0 To cboPaperTypes.Items.Count - 1
                ' Only the first entry equal to the name is removed.
                If CStr(cboPaperTypes.Items.Item(Index)) = LayoutName Then
                    cboPaperTypes.Items.RemoveAt(Index)
                    Exit For
                End If
            Next
            ' Saving runs only after the names list, the variable and the dropdown have all been
            ' updated.
            RaiseEvent SaveToFile("Label Layout")

        Catch ex As Exception
            GerrorMessenger(ModNum, 9, ex.Message)

        End Try
    End Sub

    Private Sub frmLabelSetup_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim Index As Integer
        Dim EnvString As EnvString
        Dim testStr As String
        Dim strWork As String = ""

        Try
            ' Sets the spin increments from the checkboxes' starting states, because the Click
            ' handlers do not run at load.
            FineTuning_Click()
            FineTuning2_Click()

            EnvString = New EnvString
            ' One EnvString is reused for three strings by reassigning EnvironStack.
            EnvString.EnvironStack = UserItem1
            If EnvString.GetEnvString("Default", strWork) Then txtCompanyLogo.Text = strWork
            EnvString.EnvironStack = UserItem2
            If EnvString.GetEnvString("Default", strWork) Then txtBatchNumber.Text = strWork

            'Gather the possible label item names
            cboItemNames.Items.Add(zzzItemNames1.Text)
            cboItemNames.Items.Add(zzzItemNames2.Text)
            cboItemNames.Items.Add(zzzItemNames3.Text)
            cboItemNames.Items.Add(zzzItemNames4.Text)
            cboItemNames.Items.Add(zzzItemNames5.Text)
            cboItemNames.Items.Add(zzzItemNames6.Text)
            cboItemNames.Items.Add(zzzItemNames7.Text)
            cboItemNames.Items.Add(zzzItemNames8.Text)
            ' Setting the index raises cboItemNames_SelectedIndexChanged, which requests the first
            ' item's format.
            cboItemNames.SelectedIndex = 0

            'Gather the possible layout names
            strWork = LayoutNames
            Do
                'Separate the names and add to the combobox 
                Index = InStr(1, strWork, ";")
                ' Index > 1 requires a non-empty name before the ";". For "A4;Letter;", the loop
                ' adds A4 and Letter and then stops when no ";" is left; an empty name or text
                ' without a final ";" ends the loop.
                If Index > 1 Then
                    testStr = Trim(Strings.Left(strWork, Index - 1))
                    strWork = Mid(strWork, Index + 1)
                    cboPaperTypes.Items.Add(testStr)
                End If
            Loop While Index > 1
            'Select the wanted paper format
            If LabelPaperFormat <> "" Then
                cboPaperTypes.Text = LabelPaperFormat
            Else
                ' If no layout names were parsed, this throws; the catch reports it, and the loss
                ' types below are not filled.
                cboPaperTypes.SelectedIndex = 0
            End If

            'Gather the possible loss types
            cboLossTypes.Items.Add(zzzLossTypes1.Text)
            cboLossTypes.Items.Add(zzzLossTypes2.Text)
            cboLossTypes.Items.Add(zzzLossTypes3.Text)
            EnvString.EnvironStack = LossType
            ' The stored Default names the loss type shown; without one the first is shown.
            If EnvString.GetEnvString("Default", strWork) Then
                cboLossTypes.Text = strWork
            Else
                cboLossTypes.SelectedIndex = 0

            End If

            EnvString = Nothing

        Catch ex As Exception
            GerrorMessenger(ModNum, 10, ex.Message)
            EnvString = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Show is made modal, so a caller of Show waits until the form closes.
    ''' </summary>
    Public Shadows Sub Show()
        ShowDialog()
    End Sub

    Private Sub cmdPreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPreview.Click
        ' The print event is raised straight after the apply chain has been started.
        UpdateLabelParas()
        RaiseEvent PrintAsLabelsEvt()
    End Sub

    Private Sub txtFontName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtFontName.TextChanged
        'Dummy event procedure

    End Sub

    Private Sub txtFontStyle_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtFontStyle.TextChanged
        'Dummy event procedure
    End Sub

    Private Sub txtFontSize_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtFontSize.TextChanged
        'Dummy event procedure
    End Sub

    Private Sub txtTopMargin_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtTopMargin.TextChanged
        ' Any typed text is replaced with the spin value divided by 100, so the box cannot differ
        ' from its control; assigning the same text again does not raise the event a second time.
        txtTopMargin.Text = System.Convert.ToDouble(numTopMargin.Value) / 100
    End Sub

    Private Sub txtSideMargin_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSideMargin.TextChanged
        txtSideMargin.Text = System.Convert.ToDouble(numSideMargin.Value) / 100
    End Sub

    Private Sub txtPitchH_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPitchH.TextChanged
        txtPitchH.Text = System.Convert.ToDouble(numPitchH.Value) / 100
    End Sub

    Private Sub txtPitchV_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPitchV.TextChanged
        txtPitchV.Text = System.Convert.ToDouble(numPitchV.Value) / 100
    End Sub

    Private Sub txtWidth_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtWidth.TextChanged
        txtWidth.Text = System.Convert.ToDouble(numWidth.Value) / 100
    End Sub

    Private Sub txtHeight_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtHeight.TextChanged
        txtHeight.Text = System.Convert.ToDouble(numHeight.Value) / 100
    End Sub
End Class
End Namespace
