' Shared helpers for an Excel add-in: message boxes with numbered error codes, saving a
' loss-testing report or a template through Excel's Save As dialog, cursor and cell formatting,
' parsing numbers whatever the decimal separator, and packing test-direction flags into one stored
' integer. State is kept in module-level fields that every caller shares: the Excel application
' and workbook set through the two properties, the program name used in message titles, and the
' data-changed flags that the save routines clear. The Application property must be set before any
' routine that touches Excel runs. EncodeTestDirections, DecodeTestDirections and IsDirection all
' read the same layout: loss direction in the units digit and ORL sites in the tens digit.
Option Strict Off
Option Explicit On

Imports System.Resources

Namespace RendaLio
Module General

    ''' <summary>
    ''' Looks up localized message and dialog strings from the resources tied to the General type.
    ''' </summary>
    Dim locRM As ResourceManager = New ResourceManager(GetType(General))

    ' Constants
    Public TOOLBAR_NAME As String = "Sollemex"
    ''' <summary>
    ''' SaveReport gives its own branch only to TEXT, EXCEL40 and CSV. Any other value, including
    ''' SAVE_FORMAT_EXCEL97 and SAVE_FORMAT_KILOG, takes the Case Else path: a native .xls file
    ''' saved in the Reports folder.
    ''' </summary>
    Public Const SAVE_FORMAT_EXCEL97 = 0
    Public Const SAVE_FORMAT_TEXT = 1
    Public Const SAVE_FORMAT_EXCEL40 = 2
    Public Const SAVE_FORMAT_CSV = 3
    Public Const SAVE_FORMAT_KILOG = 4

    ' Global Variables
    Public m_CompanyName As String
    Public m_MainMenuName As String
    Public m_WebUrl As String
    Public m_SplashFile As String
    Public m_LogoFile As String
    Public m_ProgName As String
    Public m_HelpFile As String
    Public m_PID As String
    ''' <summary>
    ''' SaveReport clears this flag after a report is written, and SaveTemplateFile clears
    ''' m_HC_Data_Changed after a template is written.
    ''' </summary>
    Public m_LT_Data_Changed As Boolean
    Public m_HC_Data_Changed As Boolean
    Public m_WB_Data_Changed As Boolean
    Public m_Close_From_Timer As Boolean

    Dim ReportSeqNo As Long
    Private m_wbk As Excel.Workbook
    Private m_app As Excel.Application
    Public m_tester As Tester

    ''' <summary>
    ''' Backing for the unqualified Application calls throughout the module, so it must be assigned
    ''' before any of them run.
    ''' </summary>
    Public Property Application() As Excel.Application
        Get
            Return m_app
        End Get
        Set(ByVal Value As Excel.Application)
            m_app = Value
        End Set
    End Property
    Public Property workbook() As Excel.Workbook
        Get
            Return m_wbk
        End Get
        Set(ByVal Value As Excel.Workbook)
            m_wbk = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads the global Err object, so it must be called while the error is still pending, before
    ''' Resume or On Error clears it. With no pending error it shows nothing. Codes are shown
    ''' two-digit, so MM=11 and NN=3 display as "11-03" followed by the error description.
    ''' </summary>
    Public Sub GerrorMessenger(ByVal MM As Integer, ByVal NN As Integer)
        ' Conditional error message procedure.
        If Err.Number = 0 Then
        Else
            MsgBox(locRM.GetString("GenericError1") & CStr(Err.Number) & _
            locRM.GetString("GenericError2") & Format(MM, "00") & _
                "-" & Format(NN, "00") + vbCrLf + Err.Description, , _
                    m_ProgName & locRM.GetString("GenericError3"))
        End If
    End Sub

    ''' <summary>
    ''' Shows the same "MM-NN" code as GerrorMessenger with caller-supplied text instead of Err
    ''' data. An empty title falls back to the program name plus the generic error title.
    ''' </summary>
    Public Sub GtextMessenger(ByVal MM As Integer, ByVal NN As Integer, ByVal strText As String, Optional ByVal strTitle As String = "")
        If strTitle = "" Then strTitle = m_ProgName & locRM.GetString("GenericError3")
        MsgBox(locRM.GetString("GenericError4") & Format(MM, "00") & "-" & Format(NN, "00") + vbCrLf + strText, , strTitle)
    End Sub

    ''' <summary>
    ''' Copies every cell of this workbook's "Loss Testing" sheet into a new workbook, saves it in
    ''' the chosen format and closes it. It then restores the user's original workbook, sheet and
    ''' active cell.
    ''' </summary>
    Public Sub SaveReport(ByVal strFile As String, Optional ByVal WhichFormat As Integer = SAVE_FORMAT_EXCEL97, Optional ByVal bChangeRepNo As Boolean = True)
        ' Purpose: Save report.
        On Error GoTo ErrHandler

        Dim idx As Integer
        Dim cellActive As Excel.Range

        Dim strReportFile As String
        Dim strOriginalFile As String
        Dim strOriginalSheet As String
        Dim varFileName As Object

        ' Get the file name to save as
        Select Case WhichFormat

            ' Text and CSV files default to the Data folder and Excel formats to Reports. Changing
            ' the current directory first makes the Save As dialog open there.
            Case SAVE_FORMAT_TEXT
                ForceDriveDirectory(CType(Application.ThisWorkbook.m_AppDirectory & "\Data", String))
                varFileName = Application.GetSaveAsFilename(strFile, locRM.GetString("SaveReportMenu2") & " (*.txt),*.txt", 0, locRM.GetString("SaveReportMenu1"))

            Case SAVE_FORMAT_EXCEL40
                ForceDriveDirectory(CType(Application.ThisWorkbook.m_AppDirectory & "\Reports", String))
                varFileName = Application.GetSaveAsFilename(strFile, locRM.GetString("SaveReportMenu3") & " (*.xls),*.xls", 0, locRM.GetString("SaveReportMenu1"))

            Case SAVE_FORMAT_CSV
                ForceDriveDirectory(CType(Application.ThisWorkbook.m_AppDirectory & "\Data", String))
                varFileName = Application.GetSaveAsFilename(strFile, locRM.GetString("SaveReportMenu4") & " (*.csv),*.csv", 0, locRM.GetString("SaveReportMenu1"))

            Case Else
                ForceDriveDirectory(CType(Application.ThisWorkbook.m_AppDirectory & "\Reports", String))
                varFileName = Application.GetSaveAsFilename(strFile, locRM.GetString("SaveReportMenu5") & " (*.xls),*.xls", 0, locRM.GetString("SaveReportMenu1"))

        End Select

        ' GetSaveAsFilename returns the Boolean False when the user cancels and a path string
        ' otherwise, so only a Boolean False ends the routine here.
        If VarType(varFileName) = vbBoolean Then If Not CBool(varFileName) Then GoTo ExitSub ' cancelled

        ' Initialize variables to use for restoring workbooks and sheets
        strOriginalFile = Application.ActiveWorkbook.Name
        strOriginalSheet = Application.ActiveSheet.Name
        cellActive = Application.ActiveCell

        ' Add new workbook and rename its first sheet to Loss Testing Report
        Application.Workbooks.Add()
        ' strReportFile stays empty until this point, which lets the cleanup tell whether a report
        ' workbook exists that needs closing.
        strReportFile = Application.ActiveWorkbook.Name
        Application.Windows(strReportFile).Activate()
        Application.Sheets(1).Name = "Loss Testing Report"

        ' Hide all sheets except for Loss Testing Report
        For idx = 2 To Application.Sheets.Count
            Application.Sheets(idx).Visible = False
        Next idx

        ' Copy the Loss Test sheet and paste it to sheet 1 of report
        Application.Windows(strReportFile).Activate()
        Application.Sheets("Loss Testing Report").Select()
        Application.ThisWorkbook.Sheets("Loss Testing").Cells.Copy()
        Application.ActiveSheet.Paste()
        Application.Range("A1").Select()

        ' The IsSaving flag on ThisWorkbook is held True only around the SaveAs call, and the
        ' cleanup resets it if SaveAs fails.
        Application.ThisWorkbook.IsSaving = True

        'Save the report
        Select Case WhichFormat
            Case SAVE_FORMAT_TEXT
                CType(Application.ActiveWorkbook, Excel._Workbook).SaveAs(CStr(varFileName), Excel.XlFileFormat.xlCurrentPlatformText)
            Case SAVE_FORMAT_EXCEL40
                CType(Application.ActiveWorkbook, Excel._Workbook).SaveAs(CStr(varFileName), Excel.XlFileFormat.xlExcel4Workbook)
            Case SAVE_FORMAT_CSV
                CType(Application.ActiveWorkbook, Excel._Workbook).SaveAs(CStr(varFileName), Excel.XlFileFormat.xlCSV)
            Case Else
                CType(Application.ActiveWorkbook, Excel._Workbook).SaveAs(CStr(varFileName))
        End Select
        Application.ThisWorkbook.IsSaving = False

        ' Close the saved workbook
        CType(Application.ActiveWorkbook, Excel._Workbook).Close(False)

        ' if its a report then increment the report number
        If bChangeRepNo Then
            ' Reports are marked read-only on disk only when bChangeRepNo is True, right before
            ' the report number is advanced.
            SetAttr(CStr(varFileName), vbReadOnly)
            SaveNextReportNo()
        End If

        m_LT_Data_Changed = False
        Application.ThisWorkbook.Saved = True

        ' Reactivate the original file and sheet
        Application.Windows(strOriginalFile).Activate()
        Application.Sheets(strOriginalSheet).Select()
        cellActive.Select()

        Exit Sub

ExitSub:
        Exit Sub

ErrHandler:
        GerrorMessenger(11, 3)
        ' Resume clears the pending error and jumps to the cleanup. On Error Resume Next there
        ' lets each undo step run even if an earlier one fails.
        Resume ErrCleanup

ErrCleanup:
        On Error Resume Next
        Application.ThisWorkbook.IsSaving = False
        If strReportFile <> "" Then CType(Application.Workbooks(strReportFile), Excel._Workbook).Close(False)
        If strOriginalFile <> "" Then
            Application.Windows(strOriginalFile).Activate()
            Application.Sheets(strOriginalSheet).Select()
            cellActive.Select()
        End If

    End Sub

    ''' <summary>
    ''' Saves the workbook held by the module as an Excel template, with default location Templates.
    ''' BeforeSave and AfterSave bracket the SaveAs, and IsSaving is set only while it runs.
    ''' </summary>
    Public Sub SaveTemplateFile(ByVal strFile As String)
        Dim varFileName As Object
        On Error GoTo ErrHandler

        ForceDriveDirectory(ThisWorkbook.m_AppDirectory & "\Templates")
        varFileName = Application.GetSaveAsFilename(strFile, locRM.GetString("SaveTemplate2") & " (*.xlt),*.xlt", 0, locRM.GetString("SaveTemplate1"))
        If VarType(varFileName) = vbBoolean Then If Not CBool(varFileName) Then GoTo ExitSub ' cancelled

        ThisWorkbook.BeforeSave()
        ThisWorkbook.IsSaving = True
        workbook.SaveAs(CStr(varFileName), Excel.XlFileFormat.xlTemplate)
        ThisWorkbook.IsSaving = False
        ThisWorkbook.AfterSave()

        m_HC_Data_Changed = False
        workbook.Saved = True

        Exit Sub

ExitSub:
        Exit Sub

ErrHandler:
        GerrorMessenger(11, 4)
        Resume ErrCleanup

ErrCleanup:
        On Error Resume Next
        ' IsSaving is still True only if SaveAs failed. In that case the AfterSave step that was
        ' skipped is run here, so the workbook is not left in its before-save state.
        If ThisWorkbook.IsSaving Then
            ThisWorkbook.IsSaving = False
            ThisWorkbook.AfterSave()
        End If

    End Sub

    ''' <summary>
    ''' Sets an explicit arrow first, then returns pointer control to Excel with xlDefault.
    ''' </summary>
    Public Sub RestoreCursor()
        Application.Cursor = Excel.XlMousePointer.xlNorthwestArrow
        Application.Cursor = Excel.XlMousePointer.xlDefault
    End Sub

    Public Sub SetWaitCursor()
        Application.Cursor = Excel.XlMousePointer.xlWait
    End Sub

    ''' <summary>
    ''' Only reports any pending error under code 11-05; no value is assigned, so callers receive
    ''' Nothing.
    ''' </summary>
    Public Function GetNextReportNo() As String
        GerrorMessenger(11, 5)
    End Function

    Public Sub SaveNextReportNo()
        GerrorMessenger(11, 6)
    End Sub

    ''' <summary>
    ''' CStr follows the current culture, so a comma decimal separator is replaced by a dot, for
    ''' example 1,5 becomes "1.5". Only the first comma is changed.
    ''' </summary>
    Public Function DStr(ByVal dblX As Double) As String

        Dim idx As Integer
        Dim strX As String

        strX = CStr(dblX)

        idx = InStr(1, strX, ",")

        If idx > 0 Then
            DStr = Left(strX, idx - 1) & "." & Mid(strX, idx + 1)
        Else
            DStr = strX
        End If

    End Function

    ''' <summary>
    ''' Accepts either a comma or a dot as the decimal separator, because Val alone reads only dots.
    ''' For example, "-3,25" becomes sign negative, whole part 3 and "25" over 10^2, giving -3.25.
    ''' Empty or blank input returns 0, and any runtime error is skipped, leaving the last value
    ''' assigned.
    ''' </summary>
    Public Function DVal(ByVal strX As String) As Double
        On Error Resume Next

        Dim lenDecimal As Integer
        Dim idx As Integer
        Dim bNeg As Boolean     ' true if negative number

        DVal = 0

        strX = Trim(strX)
        If Len(strX) = 0 Then Exit Function

        If Left(strX, 1) = "-" Then
            bNeg = True
            strX = Mid(strX, 2)
        Else
            bNeg = False
        End If

        idx = InStr(1, strX, ",")
        ' A comma takes priority; the dot is searched for only when no comma is present.
        If idx <= 0 Then idx = InStr(1, strX, ".")
        If idx > 0 Then
            Dim wholePart As Double
            Dim strDecPart As String
            Dim decPart As Double

            wholePart = Val(Left(strX, idx - 1))
            strDecPart = Trim(Mid(strX, idx + 1))
            lenDecimal = Len(strDecPart)
            decPart = Val(strDecPart)
            DVal = wholePart + decPart / 10 ^ lenDecimal
        Else
            DVal = Val(strX)
        End If

        If bNeg Then DVal = -DVal

    End Function

    ''' <summary>
    ''' Changes drive and folder so Excel's Save As dialog opens in strDir. For "C:\App\Data" the
    ''' colon sits at position 2, so ChDrive("C") runs first. A path with no drive letter skips
    ''' ChDrive. Errors are ignored, so a missing folder leaves the current directory unchanged.
    ''' </summary>
    Public Sub ForceDriveDirectory(ByVal strDir As String)
        Dim idx As Integer

        On Error Resume Next


        idx = InStr(1, strDir, ":")

        ' change drives if the string contains a drive letter
        If idx > 1 Then ChDrive(Left(strDir, idx - 1))

        ' set the directory
        ChDir(strDir)

    End Sub

    Public Sub OpenUserManualBookmark(ByVal ContentID As Integer)

        Application.MeterReading.OpenUserManualMark(ContentID)

    End Sub

    ''' <summary>
    ''' Strings that IsNumeric accepts under the current culture become Double; every other value,
    ''' including non-numeric strings, is returned unchanged.
    ''' </summary>
    Public Function SafeTypeVariant(ByVal varInput As Object) As Object

        SafeTypeVariant = varInput

        If VarType(varInput) = vbString Then
            If IsNumeric(varInput) Then SafeTypeVariant = CDbl(varInput)
        End If

    End Function

    Public Function IsDevelopment() As Boolean
    End Function

    Public Function Log10(ByVal x As Double) As Double
        ' Natural-log ratio; x of 0 gives negative infinity and negative x gives NaN.
        Log10 = Math.Log(x) / Math.Log(10)
    End Function

    ''' <summary>
    ''' Colors Count cells going down from the top-left of objRange, one row per step. A Count of 0
    ''' or less colors nothing.
    ''' </summary>
    Public Sub SetCellColor(ByVal objRange As Excel.Range, ByVal color As Excel.XlColorIndex, Optional ByVal Count As Integer = 1)
        Dim i As Integer
        For i = 1 To Count
            objRange.Offset(i - 1, 0).Interior.ColorIndex = color
        Next i
    End Sub
    Public Sub SetCellFormatCondition(ByVal objRange As Excel.Range, ByVal strCondition As String)
        ' Existing conditions are removed so the new one is always index 1, the one the next line
        ' sets to palette color index 7.
        objRange.FormatConditions.Delete()
        objRange.FormatConditions.Add(Excel.XlFormatConditionType.xlExpression, , strCondition)
        objRange.FormatConditions(1).Font.ColorIndex = 7
    End Sub

    ''' <summary>
    ''' Takes the text after the last space and drops one trailing U, F or P. For example, "Ver 2U"
    ''' gives "2", which returns 200. Only numeric values above 0 and below 4 produce a result,
    ''' scaled by 100. Anything else returns 0. With no space, the whole string is used.
    ''' </summary>
    Public Function ExtractVersionInteger(ByVal strVer As String) As Integer
        Dim idx As Integer
        Dim ipeStr As String

        idx = InStrRev(strVer, " ")

        If Right(strVer, 1) = "U" Or Right(strVer, 1) = "F" Or Right(strVer, 1) = "P" Then
            ipeStr = Mid(strVer, idx + 1, Len(strVer) - idx - 1)
        Else
            ipeStr = Mid(strVer, idx + 1, Len(strVer))
        End If

        If IsNumeric(ipeStr) Then
            If Val(ipeStr) > 0 And Val(ipeStr) < 4 Then ExtractVersionInteger = Val(ipeStr) * 100
        Else
            ExtractVersionInteger = 0
        End If

    End Function

    Public Function EncodeTestDirections(ByVal LossTestAtoB As Boolean, ByVal LossTestBtoA As Boolean, ByVal ORLTestAtA As Boolean, ByVal ORLTestAtB As Boolean, ByRef TestDirection As Integer) As Boolean
        ' encodes the test directions into a single integer for storage into the database
        ' TestDirection = TestDirection% + 10 * ORLD%
        ' where  TestDirection%; 0 = A->B and B->A
        '                        1 = A->B only
        '                        2 = B->A only
        '               and ORL%;   0 = ORL not tested
        '                           1 = ConnectA
        '                           2 = ConnectB
        '                           3 = ConnectA and ConnectB
        ' Returns True if at least one test direction is selected, False if neither are selected and does not combine values in that case.


        Dim TestDirNum As Integer
        ' Example: A->B only with ORL at B gives 1 + 10*2 = 21. With no loss direction but ORL at
        ' A, the units digit becomes 3, giving 13. When nothing at all is selected, the function
        ' returns False and TestDirection is left untouched.
        Dim ORLNum As Integer

        If LossTestAtoB And LossTestBtoA Then
            TestDirNum = 0
        ElseIf LossTestAtoB Then
            TestDirNum = 1
        ElseIf LossTestBtoA Then
            TestDirNum = 2
        Else
            TestDirNum = 3
        End If

        If ORLTestAtA And ORLTestAtB Then
            ORLNum = 3
        ElseIf ORLTestAtB Then
            ORLNum = 2
        ElseIf ORLTestAtA Then
            ORLNum = 1
        Else
            ORLNum = 0
        End If

        If TestDirNum = 3 And ORLNum = 0 Then
            EncodeTestDirections = False
        Else
            EncodeTestDirections = True
            TestDirection = TestDirNum + 10 * ORLNum
        End If
    End Function

    Public Sub DecodeTestDirections(ByVal TestDirection As Integer, ByRef LossTestAtoB As Boolean, ByRef LossTestBtoA As Boolean, ByRef ORLTestAtA As Boolean, ByRef ORLTestAtB As Boolean)
        ' decodes the test directions from a single integer to individual booleans for displaying in GUI
        ' TestDirection = TestDirection% + 10 * ORLD%
        ' where  TestDirection%; 0 = A->B and B->A
        '                        1 = A->B only
        '                        2 = B->A only
        '               and ORL%;   0 = ORL not tested
        '                           1 = ConnectA
        '                           2 = ConnectB
        '                           3 = ConnectA and ConnectB

        LossTestAtoB = False
        ' All flags are reset first, so a digit that matches no case leaves those flags False. For
        ' example, 13 sets only ORLTestAtA.
        LossTestBtoA = False
        ORLTestAtA = False
        ORLTestAtB = False

        Dim TestDirNum As Integer
        Dim ORLNum As Integer

        ' Reverses EncodeTestDirections. For 21, Mod gives 1 (A->B only) and integer division
        ' gives 2 (ORL at B).
        TestDirNum = TestDirection Mod 10
        ORLNum = TestDirection \ 10

        Select Case TestDirNum
            Case 0
                LossTestAtoB = True
                LossTestBtoA = True
            Case 1
                LossTestAtoB = True
            Case 2
                LossTestBtoA = True
        End Select

        Select Case ORLNum
            Case 1
                ORLTestAtA = True
            Case 2
                ORLTestAtB = True
            Case 3
                ORLTestAtA = True
                ORLTestAtB = True
        End Select

    End Sub

    ''' <summary>
    ''' Builds a comma-separated wavelength list. SetRange holds "start,end,step" and addrange holds
    ''' extra points. For "1260,1360,10" and "1305", grid points 1270 to 1300 are added before 1305.
    ''' Then the grid continues from 1310 to 1360, giving "1260,1270,...,1300,1305,1310,...,1360".
    ''' SetRange with fewer than two commas returns Nothing. The step is used as an integer divisor,
    ''' so it must be nonzero.
    ''' </summary>
    Public Function SpanWavelengths(ByVal SetRange As String, ByVal addrange As String) As String
        Dim comma1, idxFirst, idxLast As Integer
        Dim SetStart, setEnd, span1, span2, addEnd As Integer
        Dim spanTokens, restTokens, SpanOfWavelengths As String
        Dim i As Integer


        comma1 = InStr(1, SetRange, ",", vbTextCompare)
        If comma1 < 1 Then Exit Function

        spanTokens = Trim(Left(SetRange, comma1 - 1))
        SetStart = Val(spanTokens)

        restTokens = Trim(Right(SetRange, Len(SetRange) - comma1))
        comma1 = InStr(1, restTokens, ",", vbTextCompare)
        If comma1 < 1 Then Exit Function
        spanTokens = Trim(Left(restTokens, comma1 - 1))
        setEnd = Val(spanTokens)

        restTokens = Trim(Right(restTokens, Len(restTokens) - comma1))
        span1 = Val(restTokens)
        SpanOfWavelengths = CStr(SetStart)
        restTokens = addrange
        addEnd = SetStart
        If Trim(addrange) <> "" Then
        Do
            comma1 = InStr(1, restTokens, ",", vbTextCompare)
            If comma1 > 0 Then
                spanTokens = Trim(Left(restTokens, comma1 - 1))
                restTokens = Mid(restTokens, comma1 + 1)
            Else
                spanTokens = Trim(restTokens)
            End If
            ' A "0" token restarts the list as just "0" and resets the previous point to 0.
            If spanTokens = "0" Then
                SpanOfWavelengths = CStr(0)
                span2 = 0
                addEnd = 0
            Else
                addEnd = Val(spanTokens)
                ' For the first added point, span2 is still 0. The grid is filled from the start
                ' up to the point, and the start itself is skipped while the list is still just
                ' the start value.
                If span2 <= SetStart And addEnd > SetStart Then
                    idxLast = (addEnd - SetStart) \ span1
                    For i = IIf(SpanOfWavelengths = CStr(SetStart), 1, 0) To idxLast
                        SpanOfWavelengths = SpanOfWavelengths & "," & CStr((SetStart + i * span1))
                    Next
                End If

                ' For later points, grid values are added strictly after the previous point up to
                ' the new one. Integer division rounds each index down to a grid step.
                If span2 > SetStart Then
                    idxFirst = (span2 - SetStart) \ span1
                    idxLast = (addEnd - SetStart) \ span1
                    For i = idxFirst + 1 To idxLast
                        SpanOfWavelengths = SpanOfWavelengths & "," & CStr((SetStart + i * span1))
                    Next
                End If
                SpanOfWavelengths = SpanOfWavelengths & "," & CStr(addEnd)
                span2 = addEnd
            End If
        Loop While comma1 > 0
        End If

        ' After the added points, the remaining grid steps up to the set end are appended. With no
        ' added points, addEnd is the start, so the full grid is produced.
        If addEnd < setEnd Then
            idxFirst = (addEnd - SetStart) \ span1
            idxLast = (setEnd - SetStart) \ span1
            For comma1 = idxFirst + 1 To idxLast
                SpanOfWavelengths = SpanOfWavelengths & "," & CStr((SetStart + comma1 * span1))
            Next
        End If

        SpanWavelengths = SpanOfWavelengths

    End Function

    ''' <summary>
    ''' Reads the same digit layout as DecodeTestDirections. For 21, direction 1 is True (units
    ''' digit 1), 2 is False, 3 is False (tens digit 2) and 4 is True. A Direction outside 1 to 4
    ''' returns False.
    ''' </summary>
    Public Function IsDirection(ByVal Direction As Integer, ByVal TestDirection As Integer) As Boolean

        ' tests if the test direction integer "TestDirection" as stored in the database is a direction.  TestDirection should
        ' contain an integer describing both loss test directions and ORL test directions as well.  "Direction" should be one of
        ' the following constants:
        '   1 = AtoB
        '   2 = BtoA
        '   3 = AtoAR (far end reverse measurement sent from site A)
        '   4 = AtoBR (far end reverse measurement sent from site B)
        ' The result of the test is returned by the function.

        IsDirection = False

        Select Case Direction
            Case 1
                If TestDirection Mod 10 <= 1 Then IsDirection = True
            Case 2
                If TestDirection Mod 10 = 0 Or TestDirection Mod 10 = 2 Then IsDirection = True
            Case 3
                If TestDirection \ 10 = 1 Or TestDirection \ 10 = 3 Then IsDirection = True
            Case 4
                If TestDirection \ 10 = 2 Or TestDirection \ 10 = 3 Then IsDirection = True
        End Select
    End Function

End Module
End Namespace
