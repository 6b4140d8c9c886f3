' Lays out fibre test results as a grid of printable labels on the "Label Printing" worksheet and
' manages that sheet's toolbar buttons, printing and clearing. Label n (0-based in m_Index) goes
' to the cell at column B + 2·(n Mod m_Numbers) and row 3 + 2·(n \ m_Numbers), with the columns
' and rows in between used as gaps sized from the label pitch. InitialiseMe or ChangeSize must
' load the layout values before labels are placed, because the index arithmetic divides by
' m_Numbers. AddItemToLabel builds each label's text and records per-item font runs in m_Formats,
' which AddLabel then applies to the cell.
Option Strict Off
Option Explicit On 

Imports WelsaNix2000 = WelsaNix2000
Imports Office = Microsoft.Office.Core
Imports Interop.MIDRIVESLib

Namespace RendaLio
Public Class LabelPrinting
	Private WithEvents mysheet As Excel.Worksheet
	
	Private Const HyperLinkCell As String = "A1"
	Private WithEvents Image1 As Interop.MSForms.Image
	
	''' <summary>
	''' Labels per row, read from the layout. It is forced to at least 2 by InitialiseMe so that the
	''' \ and Mod arithmetic never divides by zero.
	''' </summary>
	Private m_Numbers As Integer
	''' <summary>
	''' Label size, pitch and margins, all already multiplied by 72 and used directly as Excel row
	''' heights and page margins, which are measured in points.
	''' </summary>
	Private m_Height As Double
	Private m_Width As Double
	Private m_PitchH As Double
	Private m_PitchV As Double
	Private m_TopMargin As Double
	Private m_SideMargin As Double
	Private m_CurrentLayout As String
	''' <summary>
	''' Count of labels placed so far, which is also the 0-based slot the next AddLabel fills.
	''' </summary>
	Private m_Index As Integer
	
	Private Class FormatStruct
		Public Start As Integer
		Public Length As Integer
		Public Font As String
		Public Style As String
		Public Size As Single
	End Class
	'Must limit to less than number of characters possible to print on one label
	Private m_Formats(20) As FormatStruct
	''' <summary>
	''' Next free slot in m_Formats for the label being built. AddLabel restarts it at 1, and
	''' AddItemToLabel advances it by one per printed item. At most 11 items are added per label,
	''' which keeps it within the 20 slots.
	''' </summary>
	Private m_FormatIndex As Integer
	
	Private Sub InitialiseMe()
		Dim TestEnv As EnvString
		Dim objPicture As stdole.IPictureDisp
		
		Dim mybook As Boolean
		
		Dim mypathname As String
		Dim strWork As String
		' Remembers the workbook's saved state so that loading the logo and selecting shapes below
		' do not leave the workbook marked as changed.
		mybook = workbook.Saved
		
		' Logo and hyperlink setup is best effort, so a missing image file does not stop the
		' layout from loading.
		On Error Resume Next
		mypathname = ThisWorkbook.m_AppDirectory & "Custom\" & m_LogoFile
		objPicture = CType(Application.Run("LoadImage", mypathname), stdole.IPictureDisp)
		
		Me.Image1.Picture = objPicture
		mysheet.Shapes.Item("Image1").Select()
		CObj(mysheet).Selection.ShapeRange.Item(1).Hyperlink.Address = m_WebUrl
		SetDefaultPosition()
		
		' From here on, errors jump to L0, which restores the saved flag and reports the failure.
		On Error GoTo L0
		m_CurrentLayout = ThisWorkbook.GetLabelPaperFormat
		
		TestEnv = New EnvString
		TestEnv.EnvironStack = ThisWorkbook.GetLabelLayout(m_CurrentLayout)
		
		' Keys missing from the layout leave the previous value in place.
		If TestEnv.GetEnvString("Numbers", strWork) Then m_Numbers = Val(strWork)
		If TestEnv.GetEnvString("Top", strWork) Then m_TopMargin = DVal(strWork) * 72
		If TestEnv.GetEnvString("Side", strWork) Then m_SideMargin = DVal(strWork) * 72
		If TestEnv.GetEnvString("H-Pitch", strWork) Then m_PitchH = DVal(strWork) * 72
		If TestEnv.GetEnvString("V-Pitch", strWork) Then m_PitchV = DVal(strWork) * 72
		If TestEnv.GetEnvString("Width", strWork) Then m_Width = DVal(strWork) * 72
		If TestEnv.GetEnvString("Height", strWork) Then m_Height = DVal(strWork) * 72
		TestEnv = Nothing
		If m_Numbers <= 0 Then m_Numbers = 2
		
		' InitialiseMe always restarts placement at the first slot. Callers that must keep the
		' count save and restore m_Index around the call.
		m_Index = 0
		workbook.Saved = mybook
		Exit Sub
L0: 	workbook.Saved = mybook
		GerrorMessenger(3, 1)
	End Sub
	
	Private Sub OnClearLabels1()
		' Clears only after the user answers Yes to the confirmation box.
		If MsgBoxResult.Yes <> MsgBox(m_Tester.LegacyError(1002316, 1), MsgBoxStyle.YesNo, m_Tester.LegacyError(1002316, 2)) Then Exit Sub
		
		OnClearLabels()
	End Sub
	
	
	Private Sub OnClearLabels()
		
		' Borders are removed while m_Index still counts the placed labels. ClearContents removes
		' values but not cell formatting, so borders left on would otherwise stay on the sheet.
		ShowLabelBorders(False)
		mysheet.Cells.ClearContents()
		m_Index = 0
	End Sub
	
	Public Sub AddLabel(ByVal FibreNo As String, ByVal L1 As Integer, ByVal L2 As Integer, ByVal Loss1 As Double, ByVal Loss2 As Double, ByVal strPass As String, ByVal strTestDate As String)
		
		Dim strValue As String
		Dim RowNo As Integer
		Dim ColNo As Integer
		
		Dim objRange As Excel.Range
		
		Dim iForm As Integer
		Dim strChar As String
		Dim strRow As String
		
		Try
			' Example with m_Numbers = 3 and m_Index = 4: RowNo = 1 and ColNo = 1, so the label
			' goes to column D, row 5.
			RowNo = CInt(m_Index \ m_Numbers)
			ColNo = CInt(m_Index Mod m_Numbers)
			
			m_FormatIndex = 1 'Format index can never be less than 1
			
			' Items are appended in this fixed order. Each one can be hidden by its format's
			' "Print" entry, and the flagged ones fall back to their "Default" text when empty.
			AddItemToLabel(strValue, "", "User Item 1", True)
			AddItemToLabel(strValue, "", "User Item 2", True)
			AddItemToLabel(strValue, strTestDate, "Test Date")
			AddItemToLabel(strValue, "Fibre No." & FibreNo, "Fibre No")
			AddItemToLabel(strValue, strPass, "Pass/Fail")
			If L1 > 0 Then
				AddItemToLabel(strValue, "", "Loss Type", True)
				AddItemToLabel(strValue, "(" & CStr(L1) & "nm) =", "Wavelength")
				AddItemToLabel(strValue, "" & Format(Loss1, "#0.00") & "dB", "Test Result")
			End If
			If L2 > 0 Then
				AddItemToLabel(strValue, "", "Loss Type", True)
				AddItemToLabel(strValue, "(" & CStr(L2) & "nm) =", "Wavelength")
				AddItemToLabel(strValue, "" & Format(Loss2, "#0.00") & "dB", "Test Result")
			End If
			
			strChar = Chr(Asc("B") + 2 * ColNo)
			strRow = CStr(2 * RowNo + 3)
			objRange = mysheet.Range((strChar & strRow))
			objRange.Value = strValue
			
			With objRange
				' Applies each recorded run to the characters it covers. The loop stops at
				' m_FormatIndex - 1 because the index points one past the last run written.
				For iForm = 1 To m_FormatIndex - 1
					With .Characters(m_Formats(iForm).Start, m_Formats(iForm).Length).Font
						.Name = m_Formats(iForm).Font
						.FontStyle = m_Formats(iForm).Style
						.Size = m_Formats(iForm).Size
					End With
				Next 
				
			End With
			ShowBorders(objRange)
			
			m_Index = m_Index + 1
			' Only the first label in a row sets that row's height and the gap row below it.
			' Example: V-Pitch 72 and Height 60 give a gap row of 12 points, and a negative gap is
			' clamped to 0.
			If ColNo = 0 Then
				With mysheet.Rows(CStr(2 * RowNo + 3) & ":" & CStr(2 * RowNo + 3))
					.RowHeight = m_Height
				End With
				With mysheet.Rows(CStr(2 * RowNo + 4) & ":" & CStr(2 * RowNo + 4))
					.RowHeight = IIf(m_PitchV - m_Height < 0, 0, m_PitchV - m_Height)
				End With
			End If
			
		Catch ex As Exception
			Debug.Assert(False, ex.Message)
		End Try
		
	End Sub
	
	Private Sub OnPrintLabels()
		Dim strarea As String
		Dim iLast As Integer
		Dim strChar As String
		
		Try
			' Borders are hidden only for the print dialog and shown again afterwards.
			ShowLabelBorders(False)
			' Rounds the label count up to whole rows, with a minimum of 5 rows. Example: 3 per
			' row and 7 labels give 3 rows, raised to 5, so the area is B3:F11. A nonzero
			' remainder converts to True because Option Strict is off.
			iLast = CInt(m_Index \ m_Numbers)
			If CInt(m_Index Mod m_Numbers) Then iLast = iLast + 1
			iLast = IIf(iLast < 5, 5, iLast)
			strChar = Chr(Asc("B") + 2 * (m_Numbers - 1))
			mysheet.PageSetup.PrintArea = "B3" & ":" & strChar & CStr(3 + 2 * (iLast - 1))
			mysheet.PageSetup.TopMargin = m_TopMargin
			
			mysheet.PageSetup.LeftMargin = m_SideMargin
			mysheet.PageSetup.RightMargin = m_SideMargin
			
			ActionResponse.m_tbMan.ExecuteBulitInCommand("File", "Print...")
			
			ShowLabelBorders(True)
			
		Catch ex As Exception
			Debug.Assert(False, ex.Message)
		End Try
	End Sub
	
	Private Sub OnPrintOneByOne()
		Dim frm As WelsaNix2000.frmPrintOneLabel
		Dim iLast As Integer

		Dim iActiveLabel As Integer
		
		frm = New WelsaNix2000.frmPrintOneLabel
		
		' InitialiseMe resets m_Index to 0, so the count is saved first. The form is offered the
		' next free 1-based position.
		iLast = m_Index
		
		'Get rid of any changes
		InitialiseMe()
		frm.ActiveLabel = iLast + 1
		frm.Show()
		If frm.PrintOneLabel Then
			PrintOneLabel(frm.ActiveLabel)
			'This will reselect the active cell as the camera will
			'destroy the current selection
			m_Index = frm.ActiveLabel
		Else
			' When nothing is printed, the chosen label is only selected and the original count
			' comes back.
			SetActiveLabel(frm.ActiveLabel)
			m_Index = iLast
		End If
		
		frm = Nothing
	End Sub
	
	Private Sub SetActiveLabel(ByVal LPos As Integer)
		Try
			
			Dim iRow As Integer
			Dim iCol As Integer
			Dim strChar As String
			Dim strRow As String
			' Converts the 1-based position to a 0-based slot. Example: LPos 5 with 2 per row
			' gives slot 4, which is row 2, column 0, cell B7.
			LPos = LPos - 1
			iRow = LPos \ m_Numbers
			iCol = LPos Mod m_Numbers
			strChar = Chr(Asc("B") + 2 * iCol)
			strRow = CStr(2 * iRow + 3)
			mysheet.Range((strChar & strRow)).Select()
		Catch ex As Exception
			Debug.Assert(False, ex.Message)
		End Try
	End Sub
	
	Private Sub PrintOneLabel(ByVal LabelNo As Integer)
		Try
			SetActiveLabel(LabelNo)
			' Prints only the active cell, with its guide borders removed for the printout and
			' restored afterwards.
			HideBorders(Application.ActiveCell)
			Application.ActiveCell.PrintOut()
			ShowBorders(Application.ActiveCell)
		Catch ex As Exception
			Debug.Assert(False, ex.Message)
		End Try
	End Sub
	
	Private Sub ChangeSize(ByVal LayoutName As String)
		Dim objRange As Excel.Range
		
		Dim strWork As String
		
		Dim iCellWidth As Double
		
		Dim iCols As Integer
		Dim iRows As Integer
		
		Dim TestEnv As EnvString
		Dim strChar As String
		Dim strRange As String
        
		Try
			TestEnv = New EnvString
			TestEnv.EnvironStack = ThisWorkbook.GetLabelLayout(LayoutName)
			
			If TestEnv.GetEnvString("Numbers", strWork) Then m_Numbers = Val(strWork)
			If TestEnv.GetEnvString("Top", strWork) Then m_TopMargin = DVal(strWork) * 72
			If TestEnv.GetEnvString("Side", strWork) Then m_SideMargin = DVal(strWork) * 72
			If TestEnv.GetEnvString("H-Pitch", strWork) Then m_PitchH = DVal(strWork) * 72
			If TestEnv.GetEnvString("V-Pitch", strWork) Then m_PitchV = DVal(strWork) * 72
			If TestEnv.GetEnvString("Width", strWork) Then m_Width = DVal(strWork) * 72
			If TestEnv.GetEnvString("Height", strWork) Then m_Height = DVal(strWork) * 72
			
			'UPGRADE_WARNING: Couldn't resolve default property of object mysheet.Columns. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
			iCellWidth = mysheet.Columns("B:B").ColumnWidth / mysheet.Columns("B:B").Width
			' Label columns are B, D, F and so on. The gap column after each one takes H-Pitch
			' minus Width, clamped at 0.
			For iCols = 1 To m_Numbers
				strChar = Chr(Asc("B") + 2 * (iCols - 1))
				strRange = strChar & ":" & strChar
				'UPGRADE_WARNING: Couldn't resolve default property of object mysheet.Columns. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
				mysheet.Columns(strRange).ColumnWidth = iCellWidth * IIf(m_Width <= 0, -1, m_Width)
				strChar = Chr(Asc("C") + 2 * (iCols - 1))
				strRange = strChar & ":" & strChar
				'UPGRADE_WARNING: Couldn't resolve default property of object mysheet.Columns. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
				mysheet.Columns(strRange).ColumnWidth = iCellWidth * IIf(m_PitchH - m_Width < 0, 0, m_PitchH - m_Width)
			Next 
			
			' Uses floating division and rounds with CInt, with a minimum of 5 rows.
			iRows = CInt(1 + (m_Index / m_Numbers))
			iRows = IIf(iRows < 5, 5, iRows)
			
			' The For upper bound is evaluated once before the loop starts, so reusing iRows as
			' the counter still runs to the computed count.
			For iRows = 1 To iRows
				strRange = CStr(3 + 2 * (iRows - 1)) & ":" & CStr(3 + 2 * (iRows - 1))
				'UPGRADE_WARNING: Couldn't resolve default property of object mysheet.Rows. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
				mysheet.Rows(strRange).RowHeight = m_Height
				strRange = CStr(4 + 2 * (iRows - 1)) & ":" & CStr(4 + 2 * (iRows - 1))
				'UPGRADE_WARNING: Couldn't resolve default property of object mysheet.Rows. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
				mysheet.Rows(strRange).RowHeight = IIf(m_PitchV - m_Height < 0, 0, m_PitchV - m_Height)
			Next 
		Catch ex As Exception
			Debug.Assert(False, ex.Message)
		End Try
	End Sub
	
	Private Sub Image1_Click()
        Try
            ' Failures such as an invalid or empty address are ignored.
            workbook.FollowHyperlink(m_WebUrl)
        Catch ex As Exception

        End Try
	End Sub
	
	Private Sub SetProtection()
		Try
			' The positional arguments set Contents, Scenarios and UserInterfaceOnly to True, so
			' the user cannot edit cells while this code can still write to them.
			mysheet.Protect(, , True, True, True)
		Catch ex As Exception
		End Try
	End Sub
	
	Private Sub CreateSollemexBar()
		Try
			Dim SolleMexBar As Office.CommandBar
			Dim strName As String
			Dim strHelp As String
			' Does nothing if the toolbar named TOOLBAR_NAME is absent.
			SolleMexBar = Application.CommandBars(TOOLBAR_NAME)
			If SolleMexBar Is Nothing Then Exit Sub
			' Captions and tooltips come in pairs from LegacyError(1003041, k), with odd k as the
			' caption and even k as the tooltip. Dispatch and mysheet_Deactivate look buttons up
			' by these same captions.
			strName = m_Tester.LegacyError(1003041, 1)
			strHelp = m_Tester.LegacyError(1003041, 2)
			ActionResponse.m_tbMan.AddButtonToBar(SolleMexBar, strName, 5, strHelp, 16)
			strName = m_Tester.LegacyError(1003041, 3)
			strHelp = m_Tester.LegacyError(1003041, 4)
			ActionResponse.m_tbMan.AddButtonToBar(SolleMexBar, strName, 6, strHelp, 593)
			
			strName = m_Tester.LegacyError(1003041, 5)
			strHelp = m_Tester.LegacyError(1003041, 6)
			ActionResponse.m_tbMan.AddButtonToBar(SolleMexBar, strName, 7, strHelp, 4)
			strName = m_Tester.LegacyError(1003041, 7)
			strHelp = m_Tester.LegacyError(1003041, 8)
			ActionResponse.m_tbMan.AddButtonToBar(SolleMexBar, strName, 8, strHelp, 580)
			
			strName = m_Tester.LegacyError(1003041, 9)
			strHelp = m_Tester.LegacyError(1003041, 10)
			ActionResponse.m_tbMan.AddButtonToBar(SolleMexBar, strName, 9, strHelp, 1088)
			
			' The last button has an empty caption and is identified by its tooltip alone.
			strName = ""
			strHelp = m_Tester.LegacyError(1003041, 11)
			ActionResponse.m_tbMan.AddButtonToBar(SolleMexBar, strName, 1, strHelp, 983)
			
		Catch ex As Exception
			Debug.Assert(False, ex.Message)
		End Try
	End Sub
	
	Private Sub SetDefaultPosition()
		
		Try
            mysheet.Range("H1").Select()
		Catch ex As Exception
		End Try
	End Sub
	
	Private Sub AddItemToLabel(ByRef strValue As String, ByVal strItem As String, ByVal strName As String, Optional ByVal UseDefault As Boolean = False)
		Dim strUnderline As String
		Dim strFont As String
		Dim strStyle As String
		Dim strSize As String
		
		Dim TestEnv As EnvString
        
		Dim strNewLine As String
		Dim strPrint As String
		Dim lLen As Long
		Dim lStart As Long
		
		'Get the text, font and font style for the Label
		Try
			TestEnv = New EnvString
			TestEnv.EnvironStack = ThisWorkbook.GetLabelFormat(strName)
			' A format without a "Print" entry is printed. "No" skips the item entirely, so it
			' adds no text and no format run.
			If Not TestEnv.GetEnvString("Print", strPrint) Then strPrint = "Yes"
			If strPrint = "No" Then Exit Sub
			If Not TestEnv.GetEnvString("Font", strFont) Then strFont = "Arial"
			If Not TestEnv.GetEnvString("Style", strStyle) Then strStyle = "Regular"
			If Not TestEnv.GetEnvString("Size", strSize) Then strSize = "10"
			If Not TestEnv.GetEnvString("NewLine", strNewLine) Then strNewLine = "No"
			If UseDefault And (strItem = "") Then TestEnv.GetEnvString("Default", strItem)
			
			TestEnv = Nothing
			
			
			lLen = Len(strValue)
			
			' Separators go only between items, either a line feed or a space depending on
			' "NewLine". The separator is counted in lLen so that the run starts after it.
			If lLen > 0 Then
				If strNewLine = "Yes" Then strValue = strValue & vbLf Else strValue = strValue & " "
				lLen = lLen + 1
			End If
			' Example: strValue "ABC" and item "Fibre No.7". A separator is added, so lLen is 4,
			' and the run is Start 5, Length 10, matching Excel's 1-based Characters positions.
			lStart = Len(strItem)
			strValue = strValue & strItem
			
			With m_Formats(m_FormatIndex)
				.Start = CInt(lLen + 1)
				.Length = CInt(lStart)
				.Font = strFont
				.Style = strStyle
				.Size = CSng(DVal(strSize))
			End With
			m_FormatIndex = m_FormatIndex + 1
			
		Catch ex As Exception
			Debug.Assert(False, ex.Message)
		End Try
	End Sub
	
	''' <summary>
	''' Gives each of the four edges a thin continuous line with colour index 15. Errors are
	''' ignored.
	''' </summary>
	Private Sub ShowBorders(ByVal objRange As Excel.Range)
		On Error Resume Next
		Dim objTop As Excel.Border
		Dim objBottom As Excel.Border
		Dim objLeft As Excel.Border
		Dim objRight As Excel.Border
		
		With objRange
			objLeft = .Borders(Excel.XlBordersIndex.xlEdgeLeft)
			With objLeft
				.LineStyle = Excel.XlLineStyle.xlContinuous
				.Weight = Excel.XlBorderWeight.xlThin
				.ColorIndex = 15
			End With
			objLeft = Nothing
			objTop = .Borders(Excel.XlBordersIndex.xlEdgeTop)
			With objTop
				.LineStyle = Excel.XlLineStyle.xlContinuous
				.Weight = Excel.XlBorderWeight.xlThin
				.ColorIndex = 15
			End With
			objTop = Nothing
			objBottom = .Borders(Excel.XlBordersIndex.xlEdgeBottom)
			With objBottom
				.LineStyle = Excel.XlLineStyle.xlContinuous
				.Weight = Excel.XlBorderWeight.xlThin
				.ColorIndex = 15
			End With
			objBottom = Nothing
			objRight = .Borders(Excel.XlBordersIndex.xlEdgeRight)
			With objRight
				.LineStyle = Excel.XlLineStyle.xlContinuous
				.Weight = Excel.XlBorderWeight.xlThin
				.ColorIndex = 15
			End With
			objRight = Nothing
			
		End With
	End Sub
	
    Private Sub HideBorders(ByVal objRange As Excel.Range)
        Dim objTop As Excel.Border

        With objRange
            With .Borders(Excel.XlBordersIndex.xlEdgeLeft)
                .LineStyle = Excel.XlLineStyle.xlLineStyleNone
            End With
            With .Borders(Excel.XlBordersIndex.xlEdgeTop)
                .LineStyle = Excel.XlLineStyle.xlLineStyleNone
            End With
            With .Borders(Excel.XlBordersIndex.xlEdgeBottom)
                .LineStyle = Excel.XlLineStyle.xlLineStyleNone
            End With
            With .Borders(Excel.XlBordersIndex.xlEdgeRight)
                .LineStyle = Excel.XlLineStyle.xlLineStyleNone
            End With
        End With
    End Sub
	
	Private Sub ShowLabelBorders(ByVal bShow As Boolean)
		On Error Resume Next
		Dim RowNo As Integer
		Dim ColNo As Integer
		Dim iIndex As Integer
		Dim objRange As Excel.Range
		Dim strAddress As String
		
		' Walks every placed label, using the same row and column mapping as AddLabel.
		For iIndex = 0 To m_Index - 1
			RowNo = CInt(iIndex \ m_Numbers)
			ColNo = CInt(iIndex Mod m_Numbers)
			strAddress = Chr(Asc("B") + 2 * ColNo)
			objRange = mysheet.Range(strAddress & CStr(2 * RowNo + 3))
			If bShow Then ShowBorders(objRange) Else HideBorders(objRange)
		Next 
	End Sub
	
	Private Sub mysheet_Activate()
		' Activation reloads the layout, which zeroes m_Index, so the count of placed labels is
		' kept across the call.
		Dim iPlaced As Integer = m_Index
		'Set the custom toolbar
		InitialiseMe()
		m_Index = iPlaced
		CreateSollemexBar()
		SetProtection()
		mysheet.Range(HyperLinkCell, "I1").Interior.ColorIndex = 40
	End Sub
	
	Private Sub mysheet_Deactivate()
		Try
			
			Dim SolleMexBar As Office.CommandBar
			Dim strName As String
			Dim strHelp As String
			SolleMexBar = Application.CommandBars(TOOLBAR_NAME)
			If SolleMexBar Is Nothing Then Exit Sub
			Dim SolleMexButton As Office.CommandBarControl
			
			' This removes the five captioned buttons added in CreateSollemexBar. If a caption
			' is not found, a second caption is tried.
			For IB As Integer = 0 To 4
				' IB 0 to 4 gives caption indices 1, 3, 5, 7 and 9, with the tooltips at the next
				' index, matching the pairs added in CreateSollemexBar.
				strName = m_Tester.LegacyError(1003041, 2 * IB + 1)
				strHelp = m_Tester.LegacyError(1003041, 2 * IB + 2)
				Try
					SolleMexButton = SolleMexBar.Controls(strName)
                Catch ex As ArgumentException
                    strName = m_Tester.LegacyError(1004142, 2)
                    SolleMexButton = SolleMexBar.Controls(strName)
                End Try
                Debug.Assert(SolleMexButton.TooltipText = strHelp)
                SolleMexButton.Delete()
            Next
			strName = ""
			strHelp = m_Tester.LegacyError(1003041, 11)
			' The button with the empty caption is looked up by that empty caption.
			SolleMexButton = SolleMexBar.Controls(strName)
            Debug.Assert(SolleMexButton.TooltipText = strHelp)
            SolleMexButton.Delete()

        Catch ex As Exception
        End Try
	End Sub
	
	Public Function BeforePrepareLabels(ByVal strEnv As String) As String
		Dim TestEnv As EnvString
		'UPGRADE_NOTE: TempPrintEnv was upgraded to TempPrintEnv_Renamed. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="A9E4979A-37FA-4718-9994-97DD76ED70A7"'
		Dim TempPrintEnv_Renamed As String
		
        ' If the user does not answer Yes, nothing changes and the function returns Nothing.
        If vbYes <> MsgBox(m_Tester.LegacyError(1002231, 1), MsgBoxStyle.YesNo, m_Tester.LegacyError(1002231, 2)) Then Exit Function
		SetProtection()
		InitialiseMe()
		' The sheet is emptied and the count reset before the caller adds new labels.
		OnClearLabels()
        mysheet.Activate()
		Try
			TestEnv = New EnvString
            TestEnv.EnvironStack = strEnv
			' Returns the "Default" entry of the environment string passed in by the caller.
			TestEnv.GetEnvString("Default", TempPrintEnv_Renamed)
			BeforePrepareLabels = TempPrintEnv_Renamed
        Catch ex As Exception
        Finally
            TestEnv = Nothing
		End Try
	End Function
	
	
	Public Property CurrentLayout() As Object
		Get
			CurrentLayout = m_CurrentLayout
		End Get
		Set(ByVal Value As Object)
			' Columns and rows are resized only when the layout name actually changes. The
			' comparison is late-bound because the value is an Object.
			If m_CurrentLayout <> Value Then
				ChangeSize(Value)
			End If
			m_CurrentLayout = Value
		End Set
	End Property
	
    Public Sub Dispatch(ByVal CtrlName As String)

        ' Matches the clicked button caption against the caption strings created in
        ' CreateSollemexBar.
        Select Case CtrlName
            Case m_Tester.LegacyError(1003041, 5)
                OnPrintLabels()
            Case m_Tester.LegacyError(1003041, 7)
                OnPrintOneByOne()
            Case m_Tester.LegacyError(1003041, 9)
                OnClearLabels1()
            Case Else
                ' Any caption not matched above is only written to the debug output.
                Debug.WriteLine("TODO: Implement " & CtrlName & " in LabelPrinting Dispatch")
        End Select
    End Sub
	
	
	Public Sub New()
		MyBase.New()
        Dim CI As Integer
		
		Dim objOleObject As Excel.OLEObject
        Dim var As Object
		
		Try
            mysheet = General.workbook.Sheets("Label Printing")
			' Slots 1 to 20 are filled because format runs are numbered from 1.
			For CI = 1 To 20
				m_Formats(CI) = New FormatStruct
			Next 
			'UPGRADE_WARNING: Couldn't resolve default property of object mysheet.OLEObjects.count. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            For CI = 1 To mysheet.OLEObjects.count
                objOleObject = mysheet.OLEObjects(CI)
                var = objOleObject.Object.Name
                If var = "Image1" Then
                    Image1 = CType(objOleObject.Object, Interop.MSForms.Image)
                Else
                    Debug.WriteLine("Todo:" & objOleObject.Object.Name)
                End If

            Next CI

        Catch ex As Exception
            Debug.Assert(False, ex.Message)
        End Try

    End Sub
End Class
End Namespace
