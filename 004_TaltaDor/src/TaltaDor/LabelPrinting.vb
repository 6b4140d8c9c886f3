' Lays out fibre loss test results as printable labels on an Excel worksheet, one label per cell,
' in a grid whose size comes from a stored paper layout. PrintAsLabels reads each fibre's values
' from the Live Data sheet through GetLabelData and passes them to AddLabel. AddLabel joins the
' configured items into one cell's text and applies a font to each item's span of characters.
' Layout, format and paper settings are name/value strings in the hidden variable store,
' optionally refreshed from a text file, and are read through EnvString. m_Index counts placed
' labels and, with m_Numbers, fixes every label's cell, so clearing, border toggling, the print
' area and single-label printing all depend on it. Toolbar buttons built on sheet activation route
' their clicks back through Dispatch by caption.
Option Strict Off
Option Explicit On

Imports WelsaNix.General
Imports Microsoft.Office.Interop
Imports WelsaNix

Namespace TaltaDor
''' <summary>
''' Construction binds each instance to the Label Printing sheet and loads its layout once; Dispose
''' releases the sheet's COM reference.
''' </summary>
Public Class LabelPrinting
    ''' <summary>
    ''' Set only while LabelSetupOptions has the setup form open; WithEvents wires the form's events
    ''' to the handlers near the end of the class, and setting it to Nothing stops them.
    ''' </summary>
    Private WithEvents objLabelForm As WelsaNix.frmLabelSetup
    ''' <summary>
    ''' Passed as the first argument to every GerrorMessenger call here, with each catch adding its
    ''' own second number.
    ''' </summary>
    Private Const ModNum As Integer = 56
    Private Const HyperLinkCell As String = "A1"

    ''' <summary>
    ''' Labels per row. Every cell mapping divides by it, so InitialiseMe forces it to 2 when the
    ''' layout gives zero or less.
    ''' </summary>
    Private m_Numbers As Integer
    ''' <summary>
    ''' m_Height and m_Width hold one label's size in points, after the layout value is multiplied
    ''' by 72.
    ''' </summary>
    Private m_Height As Double
    Private m_Width As Double
    ''' <summary>
    ''' Distance in points from one label's start to the next, across (H) and down (V); pitch minus
    ''' size gives the gap column width or gap row height, clamped at zero.
    ''' </summary>
    Private m_PitchH As Double
    Private m_PitchV As Double
    ''' <summary>
    ''' Page margins in points, applied to PageSetup by OnPrintLabels; the side margin is used for
    ''' both the left and the right margin.
    ''' </summary>
    Private m_TopMargin As Double
    Private m_SideMargin As Double
    ''' <summary>
    ''' Name of the paper layout whose settings are loaded; changing it through CurrentLayout
    ''' resizes the grid.
    ''' </summary>
    Private m_CurrentLayout As String
    ''' <summary>
    ''' Number of labels placed, which is also the zero-based slot of the next label; InitialiseMe
    ''' and OnClearLabels reset it to 0.
    ''' </summary>
    Private m_Index As Integer
    ''' <summary>
    ''' Read and set only by the constructor, so it is False for every new instance.
    ''' </summary>
    Private m_Initialised As Boolean

    ''' <summary>
    ''' Supplies the ToolBarButton2 to ToolBarButton6 captions and tooltips; Dispatch matches clicks
    ''' against the same captions.
    ''' </summary>
    Private ctlToolbar As System.Resources.ResourceManager

    ''' <summary>
    ''' Format slots for the items of the label being built; the constructor creates slots 1 to 20
    ''' and slot 0 is never used. AddLabel makes at most 11 AddItemToLabel calls, so one label stays
    ''' inside the 20 slots.
    ''' </summary>
    Private m_Formats(20) As FormatStruct
    ''' <summary>
    ''' Next free slot in m_Formats; AddLabel resets it to 1 before each label.
    ''' </summary>
    Private m_FormatIndex As Integer

    ''' <summary>
    ''' One fibre's label values as read by GetLabelData; a zero wavelength tells AddLabel to leave
    ''' that wavelength's loss off the label.
    ''' </summary>
    Public Structure LossTestingPrintData
        Dim strTestDate As String
        Dim strPassFail As String
        Dim Lambda1 As Integer
        Dim Lambda2 As Integer
        Dim Loss1 As Double
        Dim Loss2 As Double
        Dim FI As String
    End Structure

    ''' <summary>
    ''' A span of the label text, given as a 1-based Start and a Length in characters, and the font
    ''' that Range.Characters applies to it.
    ''' </summary>
    Private Class FormatStruct
        Public Start As Integer
        Public Length As Integer
        Public Font As String
        Public Style As String
        Public Size As Single
    End Class

    ''' <summary>
    ''' The Label Printing worksheet, bound in the constructor; WithEvents routes its Activate and
    ''' Deactivate events to the handlers below.
    ''' </summary>
    Private WithEvents mysheet As Microsoft.Office.Interop.Excel.Worksheet

    ''' <summary>
    ''' Loads the current paper layout into the size and margin fields and resets m_Index, so labels
    ''' start again from B3. Any key absent from the layout leaves that field's previous value in
    ''' place.
    ''' </summary>
    Private Sub InitialiseMe()
        Dim Env As EnvString
        Dim EnvString As String = ""
        Try
            'UPGRADE_WARNING: Couldn't resolve default property of object mysheet.Unprotect(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            mysheet.Protect(, False, False, False, False)

            SetDefaultPosition()
            ' GetLabelPaperFormat first reloads the external formats file, so the file's values
            ' take precedence over the stored ones.
            m_CurrentLayout = GetLabelPaperFormat()
            Env = New EnvString
            'UPGRADE_WARNING: Couldn't resolve default property of object GetLabelLayout(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            Env.EnvironStack = GetLabelLayout(m_CurrentLayout)
            'These will be needed for the printing.
            If Env.GetEnvString("Numbers", EnvString) Then m_Numbers = CInt(EnvString)
            ' Each layout value is multiplied by 72, taking it as inches and giving points, the
            ' unit Excel uses for row heights and page margins. A Top of 0.5 gives a 36-point top
            ' margin.
            If Env.GetEnvString("Top", EnvString) Then m_TopMargin = DVal(EnvString) * 72
            If Env.GetEnvString("Side", EnvString) Then m_SideMargin = DVal(EnvString) * 72
            If Env.GetEnvString("H-Pitch", EnvString) Then m_PitchH = DVal(EnvString) * 72
            If Env.GetEnvString("V-Pitch", EnvString) Then m_PitchV = DVal(EnvString) * 72
            If Env.GetEnvString("Width", EnvString) Then m_Width = DVal(EnvString) * 72
            If Env.GetEnvString("Height", EnvString) Then m_Height = DVal(EnvString) * 72

            Env = Nothing
            ' Every cell mapping divides by m_Numbers, so a missing or non-positive count falls
            ' back to two labels per row.
            If m_Numbers <= 0 Then m_Numbers = 2
            m_Index = 0

        Catch ex As Exception
            GerrorMessenger(ModNum, 1, ex.Message)
        End Try
    End Sub

    Private Sub OnClearLabels1()
        MsgBox("OnClearLabels1: To be reviewed.")
        OnClearLabels()
    End Sub

    ''' <summary>
    ''' Hides the borders of every placed label before clearing all cell contents, then restarts
    ''' placement at B3. Borders go first because ShowLabelBorders walks the labels counted by
    ''' m_Index, and that count is lost once m_Index is reset.
    ''' </summary>
    Private Sub OnClearLabels()
        ShowLabelBorders(False)
        'UPGRADE_WARNING: Couldn't resolve default property of object mysheet.Cells.ClearContents(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        mysheet.Cells.ClearContents()
        m_Index = 0
    End Sub

    ''' <summary>
    ''' Builds one label's text from the configured items in a fixed order, writes it into the next
    ''' grid cell and applies each item's font. Zero-based slot m_Index maps to column Chr(66 + 2 *
    ''' I) and row 2 * row + 3. With 3 labels per row, slot 4 gives row 1 and I 1, so cell D5.
    ''' Columns C, E and rows 4, 6 between labels are gaps.
    ''' </summary>
    Public Sub AddLabel(ByVal FibreNo As String, ByVal L1 As Integer, ByVal L2 As Integer, ByVal Loss1 As Double, ByVal Loss2 As Double, ByVal strPass As String, ByVal strTestDate As String)
        Dim I, J As Integer
        Dim TheRange As Excel.Range
        Dim row As Integer
        Dim strCellText As String
        Dim strCellText2 As String
        Dim strCell As String
        Try
            row = m_Index \ m_Numbers
            I = m_Index Mod m_Numbers
            ' Each label's format slots start again at 1; AddItemToLabel advances m_FormatIndex
            ' once per printed item.
            m_FormatIndex = 1
            ' strCellText starts as Nothing, which Len treats as length 0, so the first printed
            ' item gets no leading separator. The two user items are passed empty and take their
            ' text from each format's Default entry.
            AddItemToLabel(strCellText, "", "User Item 1", True)
            AddItemToLabel(strCellText, "", "User Item 2", True)
            AddItemToLabel(strCellText, strTestDate, "Test Date")
            AddItemToLabel(strCellText, "Fiber No." & FibreNo, "Fiber No")
            AddItemToLabel(strCellText, strPass, "Pass/Fail")
            ' A wavelength of 0 drops that loss block. GetLabelData leaves it at 0 when no data is
            ' read or when only one wavelength exists.
            If L1 > 0 Then
                AddItemToLabel(strCellText, "", "Loss Type", True)
                AddItemToLabel(strCellText, "(" & CStr(L1) & "nm) =", "Wavelength")
                ' The "#0.00" format prints two decimals, so a loss of 0.256 prints as 0.26dB.
                AddItemToLabel(strCellText, "" & Format(Loss1, "#0.00") & "dB", "Test Result")
            End If
            If L2 > 0 Then
                AddItemToLabel(strCellText, "", "Loss Type", True)
                AddItemToLabel(strCellText, "(" & CStr(L2) & "nm) =", "Wavelength")
                AddItemToLabel(strCellText, "" & Format(Loss2, "#0.00") & "dB", "Test Result")
            End If

            strCellText2 = Chr(66 + 2 * I) 'Col A is 65, col C is 67, col E is 69 ...
            ' With Option Strict Off the Integer is converted to text, so grid row 1 becomes "5".
            strCell = 2 * row + 3

            TheRange = mysheet.Range(strCellText2 & strCell)
            ' The text must be in the cell before the loop below, because Characters addresses
            ' positions in the cell's existing value.
            TheRange.Value = strCellText

            ' Slots 1 to m_FormatIndex - 1 hold this label's spans; leftover slots from a longer
            ' earlier label are ignored.
            For J = 1 To m_FormatIndex - 1
                With TheRange.Characters(m_Formats(J).Start, m_Formats(J).Length).Font
                    .Name = m_Formats(J).Font
                    .FontStyle = m_Formats(J).Style
                    .Size = m_Formats(J).Size
                End With
            Next

            ' The border marks the label's edge on screen; printing hides it.
            ShowBorders(TheRange)

            m_Index = m_Index + 1
            ' Row heights are set once per grid row, when its first label is placed. The label row
            ' gets the label height, and the gap row below gets the vertical pitch minus that
            ' height, never below zero. A pitch of 108 points and a height of 72 give a 36-point
            ' gap row.
            If I = 0 Then
                mysheet.Rows("" & 2 * row + 3 & ":" & 2 * row + 3).RowHeight = m_Height
                mysheet.Rows("" & 2 * row + 4 & ":" & 2 * row + 4).RowHeight = IIf((m_PitchV - m_Height) < 0, 0, (m_PitchV - m_Height))
            End If

        Catch ex As Exception
            GerrorMessenger(ModNum, 2, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the print area to the placed labels, at least five grid rows, applies the margins, and
    ''' opens the print dialog with borders hidden. With 2 labels per row and 7 labels, Rows is 4,
    ''' raised to 5, and the last label column is Chr(68) = D, so the print area is B3:D11.
    ''' </summary>
    Private Sub OnPrintLabels()
        Dim Rows As Integer
        Dim LetterCode As String
        Try
            ShowLabelBorders(False)
            ' Divides the label count by labels per row; m_Numbers must be positive, which
            ' InitialiseMe enforces.
            Rows = m_Index \ m_Numbers
            ' Rounds up so a part-filled last row is included.
            If (m_Index Mod m_Numbers) <> 0 Then Rows = Rows + 1
            If Rows < 5 Then Rows = 5

            ' Last label column: B plus two letters for each further label across.
            LetterCode = Chr(66 + 2 * (m_Numbers - 1))
            'UPGRADE_WARNING: Couldn't resolve default property of object mysheet.PageSetup.PrintArea. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            mysheet.PageSetup.PrintArea = "B3:" & LetterCode & (3 + 2 * (Rows - 1))
            'UPGRADE_WARNING: Couldn't resolve default property of object mysheet.PageSetup.TopMargin. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            mysheet.PageSetup.TopMargin = m_TopMargin
            'UPGRADE_WARNING: Couldn't resolve default property of object mysheet.PageSetup.LeftMargin. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            mysheet.PageSetup.LeftMargin = m_SideMargin
            'UPGRADE_WARNING: Couldn't resolve default property of object mysheet.PageSetup.RightMargin. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            mysheet.PageSetup.RightMargin = m_SideMargin

            ' The built-in print dialog runs through the toolbar manager, so the user chooses the
            ' printer and the pages.
            ThisWorkbook.m_tbMan.ExecuteBulitInCommand("File", "Print...")
            ' Puts the on-screen borders back after the dialog closes.
            ShowLabelBorders(True)
        Catch ex As Exception
            GerrorMessenger(ModNum, 3, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Lets the user pick one label by number and prints only that cell; the form opens on the
    ''' label after the last one placed. m_Index is saved first because InitialiseMe resets it. On
    ''' OK it takes the chosen label number; otherwise the saved count is restored.
    ''' </summary>
    Private Sub OnPrintOneByOne()
        Dim ThemeScope As EnableThemingInScope = Nothing
        Dim j As Integer
        Dim TheForm As WelsaNix.frmPrintOneLabel
        Try
            ' Theming is enabled for the form's lifetime, and the scope is disposed in Finally on
            ' every path.
            ThemeScope = New EnableThemingInScope(True)
            TheForm = New WelsaNix.frmPrintOneLabel
            j = m_Index
            ' Reloads the layout so the chosen label number maps to cells using the current
            ' per-row count.
            InitialiseMe()
            TheForm.ActiveLabel = j + 1
            TheForm.Show()
            System.Windows.Forms.Application.DoEvents()
            If TheForm.DialogResult = System.Windows.Forms.DialogResult.OK Then
                PrintOneLabel(TheForm.ActiveLabel)
                ' Storing the printed 1-based number as m_Index makes the next one-by-one print
                ' offer the label after it.
                m_Index = TheForm.ActiveLabel
            Else
                m_Index = j
            End If


        Catch ex As Exception
            GerrorMessenger(ModNum, 4, ex.Message)
        Finally
            TheForm = Nothing
            If ThemeScope IsNot Nothing Then ThemeScope.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Selects the cell of 1-based label LPos, using the same mapping as AddLabel. With 3 labels
    ''' per row, label 4 gives J 1 and I 0, so cell B5.
    ''' </summary>
    Private Sub SetActiveLabel(ByVal LPos As Integer)
        Dim I, J As Integer
        Dim strCell As String
        Dim strRow As String

        Try
            J = (LPos - 1) \ m_Numbers
            I = (LPos - 1) Mod m_Numbers
            strCell = Chr(66 + 2 * I)
            strRow = CStr(2 * J + 3)
            'UPGRADE_WARNING: Couldn't resolve default property of object mysheet.Select(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            mysheet.Range(strCell & strRow).Select()
        Catch ex As Exception
            GerrorMessenger(ModNum, 5, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Prints only the cell that SetActiveLabel selected, hiding its borders for the print and
    ''' restoring them afterwards. This relies on selecting a single cell making it the
    ''' application's ActiveCell.
    ''' </summary>
    Private Sub PrintOneLabel(ByVal LabelNo As Integer)
        Try
            SetActiveLabel(LabelNo)
            HideBorders(General.KitsApplication.ActiveCell)
            General.KitsApplication.ActiveCell.PrintOut()
            ShowBorders(General.KitsApplication.ActiveCell)
        Catch ex As Exception
            GerrorMessenger(ModNum, 6, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the named layout into the size fields and resizes the grid. It sets label and gap
    ''' column widths for each label across, then label and gap row heights for the placed rows, at
    ''' least five. It does not set m_CurrentLayout; the CurrentLayout setter stores the name after
    ''' calling it.
    ''' </summary>
    Private Sub ChangeSize(ByVal LayoutName As String)
        Dim i As Integer
        Dim j As Integer
        Dim EnvString As String = ""
        Dim env As EnvString
        Dim strCell As String
        Dim strWidth As String
        Dim ratio As Double
        Try
            env = New EnvString
            env.EnvironStack = GetLabelLayout(LayoutName)
            If env.GetEnvString("Numbers", EnvString) Then m_Numbers = CInt(EnvString)
            If env.GetEnvString("Top", EnvString) Then m_TopMargin = DVal(EnvString) * 72
            If env.GetEnvString("Side", EnvString) Then m_SideMargin = DVal(EnvString) * 72
            If env.GetEnvString("H-Pitch", EnvString) Then m_PitchH = DVal(EnvString) * 72
            If env.GetEnvString("V-Pitch", EnvString) Then m_PitchV = DVal(EnvString) * 72
            If env.GetEnvString("Width", EnvString) Then m_Width = DVal(EnvString) * 72
            If env.GetEnvString("Height", EnvString) Then m_Height = DVal(EnvString) * 72

            ' ColumnWidth is in character units while Width is in points, so this ratio converts
            ' the point sizes below into ColumnWidth values. If column B is 48 points wide at
            ' ColumnWidth 8, a 144-point label becomes a ColumnWidth of 24.
            ratio = mysheet.Columns("B:B").ColumnWidth / mysheet.Columns("B:B").Width
            'UPGRADE_WARNING: Couldn't resolve default property of object Chr(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            For i = 1 To m_Numbers
                ' Label i sits in column Chr(66 + 2 * (i - 1)), and its gap column is the next
                ' letter; i = 2 gives columns D and E.
                strCell = Chr(66 + 2 * (i - 1))
                strWidth = strCell & ":" & strCell
                'UPGRADE_WARNING: Couldn't resolve default property of object mysheet.Columns(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                mysheet.Columns(strWidth).ColumnWidth = ratio * IIf(m_Width <= 0, 0, m_Width)
                strCell = Chr(67 + 2 * (i - 1))
                strWidth = strCell & ":" & strCell
                'UPGRADE_WARNING: Couldn't resolve default property of object mysheet.Columns(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                mysheet.Columns(strWidth).ColumnWidth = ratio * IIf((m_PitchH - m_Width) < 0, 0, (m_PitchH - m_Width))
            Next

            ' CInt rounds the quotient, with halves going to even. 5 labels at 2 per row gives
            ' 2.5, rounded to 2, so j is 3, which is then raised to the minimum of 5 rows.
            j = 1 + (CInt(m_Index / m_Numbers))
            If j < 5 Then j = 5
            For i = 1 To j
                ' Grid row i is worksheet row 3 + 2 * (i - 1), with its gap row just below; i = 2
                ' gives rows 5 and 6.
                strCell = "" & 3 + 2 * (i - 1) & ":" & 3 + 2 * (i - 1)
                mysheet.Rows(strCell).RowHeight = m_Height
                strCell = "" & 4 + 2 * (i - 1) & ":" & 4 + 2 * (i - 1)
                'UPGRADE_WARNING: Couldn't resolve default property of object mysheet.Rows(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                mysheet.Rows(strCell).RowHeight = IIf((m_PitchV - m_Height) < 0, 0, (m_PitchV - m_Height))
            Next

        Catch ex As Exception
            GerrorMessenger(ModNum, 7, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Protects contents and scenarios with UserInterfaceOnly set. Excel then blocks edits by the
    ''' user but still lets code such as AddLabel write to the cells.
    ''' </summary>
    Private Sub SetProtection()
        Try
            'UPGRADE_WARNING: Couldn't resolve default property of object mysheet.Protect(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            mysheet.Protect(, , True, True, True)
        Catch ex As Exception
            GerrorMessenger(ModNum, 8, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Public entry point that rebuilds this sheet's toolbar buttons.
    ''' </summary>
    Public Sub ReloadDalviren()
        CreateDalviRen()
    End Sub

    ''' <summary>
    ''' Rebuilds the toolbar for the label sheet. It makes sure the sheet's bars exist, clears the
    ''' named command bar, adds five buttons captioned from the resource strings, then adds the jump
    ''' button. Dispatch identifies clicks by these same captions, so captions must match between
    ''' the two methods.
    ''' </summary>
    Private Sub CreateDalviRen()
        Dim oKingBar As Microsoft.Office.Core.CommandBar
        Dim strCaption As String = ""
        Dim strTooltip As String = ""
        Dim shtIdx As Integer

        ' Position of the Label Printing sheet in the sheet list; it is passed to AddSollemexBars
        ' and to every AddButtonToBar call.
        shtIdx = ThisWorkbook.m_sheets.IndexOf(ThisWorkbook.KitsSheet.SheetId.LabelPrinting, -1)

        Try
            ' Only ArgumentOutOfRangeException is caught here, so that failure is reported and the
            ' command bar lookup still runs. Any other error goes to the outer handler and ends
            ' the rebuild.
            Try
                ThisWorkbook.m_tbMan.AddSollemexBars(shtIdx)
            Catch ex As ArgumentOutOfRangeException
                GerrorMessenger(ModNum, 9, ex.Message)
            End Try

            oKingBar = General.KitsApplication.CommandBars.Item(General.TOOLBAR_NAME)
            ' With no command bar of that name there is nothing to fill, so no buttons are added.
            If oKingBar Is Nothing Then Exit Sub

            ThisWorkbook.m_tbMan.ClearSollemexbar()
            strCaption = ctlToolbar.GetString("ToolBarButton2.Text")
            strTooltip = ctlToolbar.GetString("ToolBarButton2.ToolTipText")
            ' The numbers around the caption go to AddButtonToBar unchanged; the ids 5 to 9 pair
            ' with resource buttons 2 to 6.
            ThisWorkbook.m_tbMan.AddButtonToBar(oKingBar, strCaption, 5, strTooltip, 16, shtIdx)

            strCaption = ctlToolbar.GetString("ToolBarButton3.Text")
            strTooltip = ctlToolbar.GetString("ToolBarButton3.ToolTipText")
            ThisWorkbook.m_tbMan.AddButtonToBar(oKingBar, strCaption, 6, strTooltip, 593, shtIdx)
            strCaption = ctlToolbar.GetString("ToolBarButton4.Text")
            strTooltip = ctlToolbar.GetString("ToolBarButton4.ToolTipText")
            ThisWorkbook.m_tbMan.AddButtonToBar(oKingBar, strCaption, 7, strTooltip, 4, shtIdx)
            strCaption = ctlToolbar.GetString("ToolBarButton5.Text")
            strTooltip = ctlToolbar.GetString("ToolBarButton5.ToolTipText")
            ThisWorkbook.m_tbMan.AddButtonToBar(oKingBar, strCaption, 8, strTooltip, 580, shtIdx)
            strCaption = ctlToolbar.GetString("ToolBarButton6.Text")
            strTooltip = ctlToolbar.GetString("ToolBarButton6.ToolTipText")
            ThisWorkbook.m_tbMan.AddButtonToBar(oKingBar, strCaption, 9, strTooltip, 1088, shtIdx)

            ' GetJumpNameTip fills the caption and tooltip by reference for the last button.
            ThisWorkbook.m_tbMan.GetJumpNameTip(strCaption, strTooltip)
            ThisWorkbook.m_tbMan.AddButtonToBar(oKingBar, strCaption, 1, strTooltip, 983, shtIdx)

        Catch ex As Exception
            GerrorMessenger(ModNum, 10, ex.Message)
        End Try
    End Sub

    Private Sub SetDefaultPosition()
        Try
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Appends one configured item to the label text and records its font span in the next
    ''' m_Formats slot. The item's format string supplies Print, Font, Style, Size and NewLine.
    ''' Missing keys default to printing, Arial, Regular, size 10 and no new line. An item with
    ''' Print set to No adds neither text nor a slot.
    ''' </summary>
    Private Sub AddItemToLabel(ByRef strValue As String, ByVal strItem As String, ByVal strName As String, Optional ByVal UseDefault As Boolean = False)
        Dim strFont As String = ""
        Dim strSize As String = ""
        Dim strStyle As String = ""
        Dim strNewLine As String = ""
        Dim L1, L2 As Integer
        Dim Env As EnvString
        Dim EnvString As String = ""
        Dim strPrint As String = ""
        Try
            Env = New EnvString
            'UPGRADE_WARNING: Couldn't resolve default property of object GetLabelFormat(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            Env.EnvironStack = GetLabelFormat(strName)

            If Not Env.GetEnvString("Print", strPrint) Then strPrint = "Yes"
            If strPrint = "No" Then Exit Sub

            If Not Env.GetEnvString("Font", strFont) Then strFont = "Arial"
            If Not Env.GetEnvString("Style", strStyle) Then strStyle = "Regular"
            If Not Env.GetEnvString("Size", strSize) Then strSize = "10"
            If Not Env.GetEnvString("NewLine", strNewLine) Then strNewLine = "No"
            ' An empty value on a user or loss-type item is filled from the format's Default
            ' entry; if that key is missing, the item stays empty.
            If UseDefault And strItem = "" Then Env.GetEnvString("Default", strItem)

            Env = Nothing

            ' A separator comes before every item except the first, even an empty item: a line
            ' feed when NewLine is Yes, otherwise a space.
            L1 = Len(strValue)
            If L1 > 0 Then
                If strNewLine = "Yes" Then
                    strValue = strValue & Chr(10)
                Else
                    strValue = strValue & " "
                End If
                ' L1 now counts the separator, so the item's first character is at position L1 +
                ' 1.
                L1 = L1 + 1
            End If

            ' Worked span: text "Fiber No.3" (10 characters) plus item "PASS" without a new line
            ' gives L1 of 11. The span then starts at 12 with length 4, which Characters(12, 4)
            ' later formats.
            L2 = Len(strItem)
            strValue = strValue & strItem

            'UPGRADE_WARNING: Array 'm_Formats' has new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6BA9B8D2-2A32-4B6E-8D36-44949974A5B4"'
            m_Formats(m_FormatIndex).Start = L1 + 1
            'UPGRADE_WARNING: Array 'm_Formats' has new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6BA9B8D2-2A32-4B6E-8D36-44949974A5B4"'
            m_Formats(m_FormatIndex).Length = L2
            'UPGRADE_WARNING: Array 'm_Formats' has new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6BA9B8D2-2A32-4B6E-8D36-44949974A5B4"'
            m_Formats(m_FormatIndex).Font = strFont
            'UPGRADE_WARNING: Array 'm_Formats' has new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6BA9B8D2-2A32-4B6E-8D36-44949974A5B4"'
            m_Formats(m_FormatIndex).Style = strStyle
            'UPGRADE_WARNING: Array 'm_Formats' has new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6BA9B8D2-2A32-4B6E-8D36-44949974A5B4"'
            m_Formats(m_FormatIndex).Size = CSng(strSize)
            ' If Size is not numeric, CSng throws and the catch reports it; the text has already
            ' been appended, but the slot is not advanced.
            m_FormatIndex = m_FormatIndex + 1

        Catch ex As Exception
            GerrorMessenger(ModNum, 11, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Draws a thin continuous outline in palette colour index 15 on all four edges of the range;
    ''' HideBorders removes it.
    ''' </summary>
    Private Sub ShowBorders(ByVal objRange As Excel.Range)
        Dim objBorder As Excel.Border

        With objRange
            objBorder = .Borders(Excel.XlBordersIndex.xlEdgeLeft)
            objBorder.LineStyle = Excel.XlLineStyle.xlContinuous
            objBorder.Weight = Excel.XlBorderWeight.xlThin
            objBorder.ColorIndex = 15
            objBorder = Nothing

            objBorder = .Borders(Excel.XlBordersIndex.xlEdgeTop)
            objBorder.LineStyle = Excel.XlLineStyle.xlContinuous
            objBorder.Weight = Excel.XlBorderWeight.xlThin
            objBorder.ColorIndex = 15
            objBorder = Nothing

            objBorder = .Borders(Excel.XlBordersIndex.xlEdgeBottom)
            objBorder.LineStyle = Excel.XlLineStyle.xlContinuous
            objBorder.Weight = Excel.XlBorderWeight.xlThin
            objBorder.ColorIndex = 15
            objBorder = Nothing

            objBorder = .Borders(Excel.XlBordersIndex.xlEdgeRight)
            objBorder.LineStyle = Excel.XlLineStyle.xlContinuous
            objBorder.Weight = Excel.XlBorderWeight.xlThin
            objBorder.ColorIndex = 15
            objBorder = Nothing
        End With
    End Sub

    ''' <summary>
    ''' Sets all four edges to no line, so the label prints without its on-screen outline.
    ''' </summary>
    Private Sub HideBorders(ByVal objRange As Excel.Range)
        With objRange
            .Borders(Excel.XlBordersIndex.xlEdgeLeft).LineStyle = Excel.XlLineStyle.xlLineStyleNone
            .Borders(Excel.XlBordersIndex.xlEdgeTop).LineStyle = Excel.XlLineStyle.xlLineStyleNone
            .Borders(Excel.XlBordersIndex.xlEdgeBottom).LineStyle = Excel.XlLineStyle.xlLineStyleNone
            .Borders(Excel.XlBordersIndex.xlEdgeRight).LineStyle = Excel.XlLineStyle.xlLineStyleNone
        End With
    End Sub

    ''' <summary>
    ''' Shows or hides the outline of every placed label, slots 0 to m_Index - 1, using the same
    ''' cell mapping as AddLabel. When m_Index is 0 the loop does nothing.
    ''' </summary>
    Private Sub ShowLabelBorders(ByVal bShow As Boolean)
        Dim i, J As Integer
        Dim strCellText2 As String
        Dim strCell As String
        Dim rowNumbers As Integer
        Dim TheRange As Excel.Range

        'UPGRADE_WARNING: Couldn't resolve default property of object Chr(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        For J = 0 To m_Index - 1
            rowNumbers = J \ m_Numbers
            i = J Mod m_Numbers
            strCellText2 = Chr(66 + 2 * i) 'Col A is 65, col C is 67, col E is 69 ...
            strCell = 2 * rowNumbers + 3
            TheRange = mysheet.Range(strCellText2 & CStr(strCell))
            If bShow Then
                ShowBorders(TheRange)
            Else
                HideBorders(TheRange)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Runs only when the workbook version check passes, then sets bDoActivateIsDone.
    ''' </summary>
    Private Sub mysheet_Activate() Handles mysheet.Activate
        If Not ThisWorkbook.m_hidden.CheckWorkbookVersion() Then Exit Sub

        DoActivate()
        ThisWorkbook.bDoActivateIsDone = True
    End Sub

    ''' <summary>
    ''' Does nothing while bSheetExclusive is set. Otherwise, on each activation, it records this
    ''' sheet as current, rebuilds its toolbar and reapplies protection.
    ''' </summary>
    Public Sub DoActivate()
        If ThisWorkbook.bSheetExclusive Then Exit Sub

        ThisWorkbook.RecordCurrentSheet(mysheet, -1)
        CreateDalviRen()
        SetProtection()
    End Sub

    ''' <summary>
    ''' Passes the sheet's current name and its LabelPrinting id to UpdateSheetName. Exclusive mode,
    ''' template opening or a failed version check stops it.
    ''' </summary>
    Private Sub mysheet_Deactivate() Handles mysheet.Deactivate
        If ThisWorkbook.bSheetExclusive Then Exit Sub
        If ThisWorkbook.bOpenKitsTemplate Then Exit Sub 'Do not Deactivate when open KITS template.
        If Not ThisWorkbook.m_hidden.CheckWorkbookVersion() Then Exit Sub

        Call ThisWorkbook.UpdateSheetName(mysheet.Name, ThisWorkbook.KitsSheet.SheetId.LabelPrinting)
    End Sub

    ''' <summary>
    ''' Prepares an empty grid for a new run: protection on, layout reloaded, all labels cleared,
    ''' sheet activated. It then returns the Default entry parsed from strEnv. The result starts as
    ''' an empty string, and that empty string is returned if parsing throws.
    ''' </summary>
    Public Function BeforePrepareLabels(ByVal strEnv As String) As String
        Dim EnvString As String = ""
        Dim env As EnvString
        Dim DefaultLayout As String = ""

        BeforePrepareLabels = ""
        SetProtection()

        InitialiseMe()
        OnClearLabels()
        mysheet.Activate()

        Try
            env = New EnvString()
            env.EnvironStack = strEnv
            env.GetEnvString("Default", DefaultLayout)
            BeforePrepareLabels = DefaultLayout
        Catch ex As Exception
            WelsaNix.General.GerrorMessenger(ModNum, 12, ex.Message)
        Finally
            env = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Reading returns the stored name. Setting a different name first resizes the grid through
    ''' ChangeSize and then stores it; setting the same name again does not resize.
    ''' </summary>
    Public Property CurrentLayout() As String
        Get
            'UPGRADE_WARNING: Couldn't resolve default property of object CurrentLayout. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            CurrentLayout = m_CurrentLayout
        End Get
        Set(ByVal Value As String)
            If m_CurrentLayout <> Value Then
                ChangeSize(Value)
            End If
            m_CurrentLayout = Value
        End Set
    End Property

    ''' <summary>
    ''' Routes a toolbar click, by its caption, to the matching action. The captions come from the
    ''' same resource strings CreateDalviRen used, and an unmatched caption does nothing.
    ''' </summary>
    Public Sub Dispatch(ByVal CtrlName As String)
        Select Case CtrlName
            Case ctlToolbar.GetString("ToolBarButton2.Text")
                LabelSetupOptions()
            Case ctlToolbar.GetString("ToolBarButton3.Text")
                PrintAsLabels()
            Case ctlToolbar.GetString("ToolBarButton4.Text")
                OnPrintLabels()
            Case ctlToolbar.GetString("ToolBarButton5.Text")
                OnPrintOneByOne()
            Case ctlToolbar.GetString("ToolBarButton6.Text")
                'UPGRADE_WARNING: Couldn't resolve default property of object ClearLabels(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                OnClearLabels1()
        End Select
    End Sub

    ''' <summary>
    ''' Answers the setup form's request for a stored variable. The value is placed on the form,
    ''' GetVarReady is set, and code i picks which form step continues with it. Codes outside 1 to
    ''' 11 only deliver the value.
    ''' </summary>
    Private Sub LabelGetVarHidden(ByVal VarName As String, ByVal i As Integer) Handles objLabelForm.LabelGetVarHidden
        objLabelForm.VarStringUpdate = ThisWorkbook.m_hidden.GetVariable(VarName)
        objLabelForm.GetVarReady = True

        Select Case i
            Case 1
                objLabelForm.cboItemNames_Rest()
            Case 2
                objLabelForm.cboPaperTypes_Rest()
            Case 3
                objLabelForm.chkNewLine_Rest()
            Case 4
                objLabelForm.chkPrintable_Rest()
            Case 5
                'UPGRADE_WARNING: Couldn't resolve default property of object cmdChangeFont_Rest(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                objLabelForm.cmdChangeFont_Rest()
            Case 6
                objLabelForm.UpdateLabelParas_2()
            Case 7
                objLabelForm.UpdateLabelParas_3()
            Case 8
                objLabelForm.UpdateLabelParas_4()
            Case 9
                'UPGRADE_WARNING: Couldn't resolve default property of object cmdNew_Next(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                objLabelForm.cmdNew_Next()
            Case 10
                'UPGRADE_WARNING: Couldn't resolve default property of object cmdNew_Last(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                objLabelForm.cmdNew_Last()
            Case 11
                'UPGRADE_WARNING: Couldn't resolve default property of object cmdDelete_Rest(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                objLabelForm.cmdDelete_Rest()
        End Select
    End Sub

    ''' <summary>
    ''' Writes a value edited on the form back to the hidden variable store.
    ''' </summary>
    Private Sub SetVarHidden(ByVal VarName As String, ByVal VarStr As String) Handles objLabelForm.SetVarHidden
        ThisWorkbook.m_hidden.SetVariable(VarName, VarStr)
    End Sub

    ''' <summary>
    ''' Exports the variables whose names start with VarName to the external formats file.
    ''' </summary>
    Private Sub SaveToFile(ByVal VarName As String) Handles objLabelForm.SaveToFile
        SaveToExtFile(VarName)
    End Sub

    Private Sub DeleteVariable(ByVal VarName As String) Handles objLabelForm.DeleteVariable
        ThisWorkbook.m_hidden.DeleteVariable(VarName)
    End Sub

    ''' <summary>
    ''' The form's preview event builds the full label set, the same as the toolbar button does.
    ''' </summary>
    Private Sub LabelPreview() Handles objLabelForm.PrintAsLabelsEvt
        PrintAsLabels()
    End Sub

    ''' <summary>
    ''' Refreshes the hidden store from the external formats file before reading, so each call picks
    ''' up the file's current values.
    ''' </summary>
    Public Function GetLabelPaperFormat() As String
        Dim Name As String
        UpdateFromExtFile()
        Name = ThisWorkbook.m_hidden.GetVariable("Label Paper Format")
        'UPGRADE_WARNING: Couldn't resolve default property of object GetLabelPaperFormat. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        GetLabelPaperFormat = Name
    End Function

    ''' <summary>
    ''' Each paper format's layout is stored under "Label Layout " plus its name, as an EnvString
    ''' list holding keys such as Numbers, Top and Height.
    ''' </summary>
    Public Function GetLabelLayout(ByVal strPaperFormat As String) As String
        Dim Name As String
        Name = ThisWorkbook.m_hidden.GetVariable("Label Layout " & strPaperFormat)
        'UPGRADE_WARNING: Couldn't resolve default property of object GetLabelLayout. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        GetLabelLayout = Name
    End Function

    ''' <summary>
    ''' Each label item's format is stored under "Label Format " plus the item name used in
    ''' AddItemToLabel, for example "Label Format Test Date".
    ''' </summary>
    Public Function GetLabelFormat(ByVal strName As String) As String
        Dim Name As String
        Name = ThisWorkbook.m_hidden.GetVariable("Label Format " & strName)
        'UPGRADE_WARNING: Couldn't resolve default property of object GetLabelFormat. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        GetLabelFormat = Name
    End Function

    ''' <summary>
    ''' Fills the setup form from the stored variables and the current layout, then shows it. Unless
    ''' the form reports Cancel, its chosen layout goes through the CurrentLayout setter, which
    ''' resizes the grid if the name changed. Releasing the form afterwards stops its events
    ''' reaching this class.
    ''' </summary>
    Public Sub LabelSetupOptions()
        objLabelForm = New WelsaNix.frmLabelSetup()
        objLabelForm.UserItem1 = ThisWorkbook.m_hidden.GetVariable("Label Format User Item 1")
        objLabelForm.UserItem2 = ThisWorkbook.m_hidden.GetVariable("Label Format User Item 2")
        objLabelForm.LayoutNames = ThisWorkbook.m_hidden.GetVariable("Label Layout Names")
        objLabelForm.LossType = ThisWorkbook.m_hidden.GetVariable("Label Format Loss Type")
        objLabelForm.CurrentLayout = CurrentLayout
        objLabelForm.LabelPaperFormat = GetLabelPaperFormat()
        objLabelForm.Show()

        System.Windows.Forms.Application.DoEvents()

        If objLabelForm.DialogResult <> System.Windows.Forms.DialogResult.Cancel Then
            CurrentLayout = objLabelForm.CurrentLayout
        End If

        objLabelForm = Nothing
    End Sub

    ''' <summary>
    ''' Clears the grid and adds one label per fibre, from 1 to FibreCount in order, so fibre k
    ''' lands in slot k - 1. The Default entry of the Loss Type format selects which loss column
    ''' GetLabelData reads.
    ''' </summary>
    Public Sub PrintAsLabels()
        Dim i As Integer
        Dim FibreCount As Integer
        Dim LossTest As LossTestingPrintData
        Dim strLossType As String
        Dim strDefault As String ' default labeling format

        strLossType = ThisWorkbook.m_hidden.GetVariable("Label Format Loss Type")

        strDefault = BeforePrepareLabels(strLossType) 'always use Label Format Loss Type value

        FibreCount = ThisWorkbook.m_CableDetails.FibreCount

        For i = 1 To FibreCount
            LossTest = GetLabelData(i, strDefault)
            AddLabel(LossTest.FI, LossTest.Lambda1, LossTest.Lambda2, LossTest.Loss1, LossTest.Loss2, LossTest.strPassFail, LossTest.strTestDate)
            LossTest = Nothing
        Next
    End Sub

    ''' <summary>
    ''' Returns an empty record, with zero wavelengths and losses, when there is no Live Data sheet
    ''' or a read fails; AddLabel then prints no loss blocks.
    ''' </summary>
    Private Function GetLabelData(ByVal i As Integer, ByVal strLossType As String) As LossTestingPrintData
        GetLabelData = New LossTestingPrintData
        Try
            Dim L As LossTestingPrintData = New LossTestingPrintData()

            Dim useReturnLoss As Boolean = IIf(strLossType = "Return Loss", True, False)
            Dim v As New DataColumnsData
            Dim iRow, iLoss, N As Integer
            ' A report without a Live Data sheet has no readings: its labels carry none.
            If ThisWorkbook.m_sheets.SheetName(ThisWorkbook.KitsSheet.SheetId.LiveData, -1) = "" Then Exit Function
            Dim ws As Excel.Worksheet = General.KitsWorkbook.Sheets(ThisWorkbook.m_sheets.SheetName(ThisWorkbook.KitsSheet.SheetId.LiveData, -1))

            ' Live Data holds one row per fibre per wavelength; the fibre's id, test time and
            ' pass/fail stand in its first row. Fibre 3 at 2 wavelengths starts 4 rows down.
            ThisWorkbook.GetLiveDataDataLayout(iRow, v)
            N = ThisWorkbook.m_Settings.NumOfWavelength
            iRow = iRow + (i - 1) * N
            ' Loss column choice: Return Loss uses ReturnLossA, Loss B to A uses LinkLossBtoA, and
            ' any other value, including empty, uses LinkLossAtoB.
            iLoss = IIf(useReturnLoss, v.ReturnLossA, IIf(strLossType = "Loss B to A", v.LinkLossBtoA, v.LinkLossAtoB))
            L.FI = CStr(ws.Range(MakeCell(v.FibreID1, iRow)).Value)
            L.strPassFail = CStr(ws.Range(MakeCell(v.PassFailTest, iRow)).Value)
            L.strTestDate = CStr(ws.Range(MakeCell(v.TestTime, iRow)).Value)
            ' A label shows the first two wavelengths.
            L.Lambda1 = CInt(DVal(CStr(ws.Range(MakeCell(v.TestWavelength, iRow)).Value)))
            L.Loss1 = DVal(CStr(ws.Range(MakeCell(iLoss, iRow)).Value))
            ' With a single wavelength Lambda2 stays 0, so AddLabel leaves off the second loss
            ' block.
            If N > 1 Then L.Lambda2 = CInt(DVal(CStr(ws.Range(MakeCell(v.TestWavelength, iRow + 1)).Value)))
            If N > 1 Then L.Loss2 = DVal(CStr(ws.Range(MakeCell(iLoss, iRow + 1)).Value))

            GetLabelData = L

        Catch ex As Exception
            GerrorMessenger(ModNum, 13, ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Opens the built-in print dialog for the sheet, then clears the sheet's print area.
    ''' </summary>
    Public Sub PrintAsReport()
        Dim HideFormulaArea As Boolean
        Dim HideCableArea As Boolean
        Dim HideProjectArea As Boolean

        HideFormulaArea = ThisWorkbook.m_hidden.IsTrue("Print Formula Area")
        HideCableArea = ThisWorkbook.m_hidden.IsTrue("Print Cable Area")
        HideProjectArea = ThisWorkbook.m_hidden.IsTrue("Print Project Area")

        Try
            ThisWorkbook.m_tbMan.ExecuteBulitInCommand("File", "Print...")
            'UPGRADE_WARNING: Couldn't resolve default property of object mysheet.PageSetup.PrintArea. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            mysheet.PageSetup.PrintArea = ""
        Catch ex As Exception
            GerrorMessenger(ModNum, 14, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Writes a two-line header, then each matching hidden variable as a name line followed by a
    ''' value line. Output mode replaces any existing file, and UpdateFromExtFile reads this same
    ''' layout back.
    ''' </summary>
    Public Sub SaveToExtFile(ByVal strPrefix As String)
        Dim i As Integer
        Dim Value As String
        Dim Variable As String
        Dim FileNum As Integer

        FileNum = FreeFile()

        'UPGRADE_WARNING: Empty Command... statement is removed. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="44046A63-069C-45E9-8289-B2425DC7ED9D"'
        'UPGRADE_WARNING: Couldn't resolve default property of object FileNum. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        FileOpen(FileNum, m_AppDirectory & "\Programs\LBFormats.txt", OpenMode.Output, OpenAccess.Write, OpenShare.Default, -1)
        If Err.Number <> 0 Then
            Exit Sub
        End If

        'Write a message at the first line of formats file.
        'UPGRADE_WARNING: Couldn't resolve default property of object FileNum. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        PrintLine(FileNum, "Label Formats - Do not modify")
        'UPGRADE_WARNING: Couldn't resolve default property of object FileNum. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        PrintLine(FileNum, "")

        ' Rows 1 to 4000 of the Hidden sheet's columns A (name) and B (value) are scanned. An empty
        ' prefix writes every named row; otherwise only names that start with the prefix are written.
        For i = 1 To 4000
            Variable = CStr(General.KitsWorkbook.Sheets(KITSHIDDEN).Range("A" & CStr(i)).Value)
            Value = CStr(General.KitsWorkbook.Sheets(KITSHIDDEN).Range("B" & CStr(i)).Value)
            If (Variable <> "") And ((strPrefix = "") Or (strPrefix = Left(Variable, Len(strPrefix)))) Then
                'UPGRADE_WARNING: Couldn't resolve default property of object FileNum. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                PrintLine(FileNum, Variable)
                'UPGRADE_WARNING: Couldn't resolve default property of object FileNum. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                PrintLine(FileNum, Value)
            End If
        Next i
        'UPGRADE_WARNING: Couldn't resolve default property of object FileNum. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        FileClose(FileNum)
    End Sub

    ''' <summary>
    ''' Loads name/value line pairs written by SaveToExtFile into the hidden store, each pair
    ''' overwriting the variable of that name. If the file does not exist, nothing changes.
    ''' </summary>
    Public Sub UpdateFromExtFile()
        Dim FileNum As Integer
        Dim Value As String = ""
        Dim Variable As String = ""

        FileNum = FreeFile()
        'UPGRADE_WARNING: Empty Command... statement is removed. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="44046A63-069C-45E9-8289-B2425DC7ED9D"'
        'UPGRADE_WARNING: Couldn't resolve default property of object FileNum. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        If Not System.IO.File.Exists(m_AppDirectory & "\Programs\LBFormats.txt") Then Exit Sub
        FileOpen(FileNum, m_AppDirectory & "\Programs\LBFormats.txt", OpenMode.Input, OpenAccess.Read, OpenShare.Default, -1)
        If Err.Number <> 0 Then
            Exit Sub
        End If

        'Skip the first two lines in formats file.
        'UPGRADE_WARNING: Couldn't resolve default property of object FileNum. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        Input(FileNum, Value)
        'UPGRADE_WARNING: Couldn't resolve default property of object FileNum. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        Input(FileNum, Value)

        ' Lines are read two at a time, name then value, so the file's lines must stay in aligned
        ' pairs.
        While Not EOF(FileNum)
            'UPGRADE_WARNING: Couldn't resolve default property of object FileNum. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            Variable = LineInput(FileNum)
            'UPGRADE_WARNING: Couldn't resolve default property of object FileNum. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            Value = LineInput(FileNum)
            ThisWorkbook.m_hidden.SetVariable(Variable, Value)
        End While

        'UPGRADE_WARNING: Couldn't resolve default property of object FileNum. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        FileClose(FileNum)
    End Sub

    ''' <summary>
    ''' Binds this instance to the Label Printing sheet, creates the format slots and deletes the
    ''' sheet's Image1 object. It then protects the sheet and loads the layout once.
    ''' </summary>
    Public Sub New()
        Dim I As Integer
        Dim objOLEObject1 As Excel.OLEObject = Nothing
        Dim objOLEObject2 As Excel.OLEObject
        Try
            ctlToolbar = New System.Resources.ResourceManager(GetType(ctlLabelPrintingToolbar))

            mysheet = General.KitsWorkbook.Sheets(ThisWorkbook.m_sheets.SheetName(ThisWorkbook.KitsSheet.SheetId.LabelPrinting, -1))

            For I = 1 To 20
                m_Formats(I) = New FormatStruct()
            Next

            'Delete the Logo Shape, it is a shape in OLEObjects collection.
            For I = 1 To mysheet.OLEObjects().count
                objOLEObject2 = mysheet.OLEObjects(I)
                Select Case (objOLEObject2.Object.Name)
                    Case "Image1"
                        objOLEObject1 = objOLEObject2
                End Select
            Next

            'Delete the Logo image.
            If Not (objOLEObject1 Is Nothing) Then
                objOLEObject1.Delete()
            End If

            If Not m_Initialised Then
                ' UserInterfaceOnly lets this class edit the protected sheet while edits by the
                ' user are blocked.
                mysheet.Protect(DrawingObjects:=True, Contents:=True, Scenarios:=True, UserInterfaceOnly:=True)
                InitialiseMe()
                m_Initialised = True
            End If


        Catch ex As Exception
            GerrorMessenger(ModNum, 15, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Drops the format slots and the resource manager, releases the worksheet's COM reference and
    ''' forces a garbage collection. After ReleaseComObject, mysheet can no longer be used, so the
    ''' instance must not be used afterwards.
    ''' </summary>
    Public Overridable Sub Dispose()
        Dim I As Integer

        For I = 1 To 20
            m_Formats(I) = Nothing
        Next

        ctlToolbar = Nothing
        If System.Runtime.InteropServices.Marshal.IsComObject(mysheet) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(mysheet)
        GC.Collect()

    End Sub

End Class
End Namespace
