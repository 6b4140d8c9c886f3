' Holds shared state and helper routines for an Excel-based loss-testing program. This includes
' record structures for job, terminal and CSV test data, constants, the Excel application and
' workbook that other code works through, and small parsing and cell-address helpers. Its largest
' job is loading loss-test standards: LoadLTStandards opens the internal standards workbook and
' then the user one, read-only. For each it either reads an XML-mapped sheet through
' LoadLTStandardsXML and CheckInStdRecordXML, or locates a header row and reads the columns that
' CheckInStdHeadersNoXML finds with CheckColumn. Both paths write into one array with user entries
' after internal ones, and the private StdLayout carries column positions from the header check to
' the row reader. Length helpers convert units by Excel's metric setting, and two registry helpers
' store and fetch string settings for the current user.
Imports Microsoft.Office.Interop.Excel
Imports KIDriver
Imports WelsaNix

Namespace TaltaDor
Module General
    ''' <summary>
    ''' Passed as the first argument to every GerrorMessenger call in this module, together with a
    ''' code per call site (2 to 7 and 10, with 7 shared by both standards readers), so a reported
    ''' error can be traced to the failing step.
    ''' </summary>
    Private Const ModNum As Integer = 55

    ''' <summary>
    ''' Excel ranges for the job header cells; JobDetailInfoData mirrors the same fields as plain
    ''' strings, with TerminalDetailsData in place of this per-terminal range set.
    ''' </summary>
    Structure JobDetailCellData
        Dim JobNo As Range
        Dim Project As Range
        Dim Operator1 As Range
        Dim Operator2 As Range
        Dim TestDate As Range
        Dim ReportNo As Range
        Dim ChannLink As Range
        Dim TerminalA1 As TerminalDetailsCellData
        Dim TerminalB1 As TerminalDetailsCellData
    End Structure

    Structure JobDetailInfoData
        Dim JobNo As String
        Dim Project As String
        Dim Operator1 As String
        Dim Operator2 As String
        Dim TestDate As String
        Dim ReportNo As String
        Dim ChannLink As String
        Dim TerminalA As TerminalDetailsData
        Dim TerminalB As TerminalDetailsData
    End Structure

    ''' <summary>
    ''' Cell ranges for one terminal's fields; each JobDetailCellData holds two of these.
    ''' </summary>
    Structure TerminalDetailsCellData
        Dim TerminalName As Range
        Dim SourceType As Range
        Dim SourceSN As Range
        Dim MeterType As Range
        Dim MeterSN As Range
        Dim CalYN As Range
    End Structure

    ''' <summary>
    ''' Sheet regions kept as address strings, plus two integer row fields, for a live-data sheet
    ''' layout.
    ''' </summary>
    Structure LiveDataSheetRegionsData
        Dim JobDetailsCol1 As String
        Dim JobDetailsCol2 As String
        Dim JobDetailsCol3 As String
        Dim AddressCol1 As String
        Dim AddressCol2 As String
        Dim TerminalCell As String
        Dim CableDetailsCol1 As String
        Dim CableDetailsCol2 As String
        Dim PassFailFormulaCell As String
        Dim LengthUnitCell As String
        Dim StatAnalysisCol As String
        Dim StatAnalysisRow As Integer
        Dim TestDataCell As String
        Dim m_MeasRow As Integer
    End Structure

    ''' <summary>
    ''' One LiveDataDataColumn for each measured quantity: reference, power and link loss for each
    ''' direction, their average, and return loss at each end.
    ''' </summary>
    Structure TestDataRangeData
        Dim FibreMaxLoss As LiveDataDataColumn
        Dim ReferenceA As LiveDataDataColumn
        Dim PowerB As LiveDataDataColumn
        Dim LinkLossAtoB As LiveDataDataColumn
        Dim ReferenceB As LiveDataDataColumn
        Dim PowerA As LiveDataDataColumn
        Dim LinkLossBtoA As LiveDataDataColumn
        Dim LinkLossAverage As LiveDataDataColumn
        Dim ReturnLossA As LiveDataDataColumn
        Dim ReturnLossB As LiveDataDataColumn
    End Structure

    Structure LTWLDisplayData
        Dim iWavelen1 As Integer
        Dim iWavelen2 As Integer
    End Structure

    ''' <summary>
    ''' Bundles job, cable and pass/fail settings with wavelength and direction counts; Wavelength()
    ''' is a dynamic array that whoever fills this record must size.
    ''' </summary>
    Structure ReportLogParaData
        Dim JobDetail As JobDetailInfoData
        Dim CableDetail As CableDetailSettings
        Dim PassFail As PassFailSettingData
        Dim NumOfWavelength As Integer
        Dim TestDirections As Integer
        Dim MeterConnections As Integer
        Dim NumCharDisplay As Integer
        Dim MeterSN As String
        Dim Wavelength() As Integer
    End Structure
    Public m_OutputDiag As OutputDiag
    Public Const KITSHIDDEN As String = "Hidden"
    Public Const KITSUNLINK As String = "Unlink"
    Public Const KITSFORMULAE As String = "Formulae"
    Public Const KITSBLANKFILE As String = "KITSBLANK"
    Public Const KITSSTYLEFILE As String = "KitsXls 4.15.xlsx"
    Public Const KITSXSDFILE As String = "KitsXml40.xsd"
    Public Const KITSINTSTANDARD As String = "Int-LossTest-Standards.xls"
    Public Const KITSUSERSTANDARD As String = "User-LossTest-Standards.xls"
    Public Const KITSFOLDER As String = "Contoso\"
    Public Const KITS410FOLDER As String = "Contoso\KITS4\"
    Public Const KITSDRIVERFOLDER As String = "Contoso\KI2000 USB Driver Installer\"
    Public Const KITSVERSION As String = "V4.15"
    Public Const KITSLOSSTESTING As String = "Loss Testing"
    Public Const KITSLIVEDATA As String = "Live Data"
    Public Const KITSMETERREADING As String = "Meter Reading"
    Public Const KITSDATALOGGING As String = "Data Logging"
    Public Const KITSLABELPRINTING As String = "Label Printing"
    Public Const KITSMETERDUMP As String = "Meter Dump"
    Public Const KITSNEWREPORT As String = "New Report"
    Public Const DATAISSECURE As String = " (Data Is Secure)"
    Public Const DATAISNOTSECURE As String = " (Data Is NOT Secure)"
    Public Const MAXVARS As Integer = 4000
    Public Const DefaultDataCellColor As Long = -4105

    Public Const SAVE_FORMAT_EXCEL97 As Integer = 0
    Public Const SAVE_FORMAT_TEXT As Integer = 1
    Public Const SAVE_FORMAT_EXCEL40 As Integer = 2
    Public Const SAVE_FORMAT_CSV As Integer = 3
    Public Const SAVE_FORMAT_KILOG As Integer = 4

    Public Const MAXCSVDATAROW As Integer = 10000
    Public Const NUMERICNODATA As Double = -99
    Public Const METERNODATA As Double = -99.99
    Public Const WAVELENGTHNODATA As Integer = -1000
    Public Const OfflineNumOfWavelen As Integer = 2
    Public Const OffLineLambda1 As Integer = 1310
    Public Const OffLineLambda2 As Integer = 1550
    Public Const LTDefaultWL1 As Integer = 0
    Public Const LTDefaultWL2 As Integer = 1
    Public Const LTDefaultRows As Integer = 1
    Public Const AutotestWaitTime As Integer = 10
    Public Const MaxNewReport As Integer = 6
    Public Const SpellingCnt As Integer = 10
    Public Const DefaultFibreLength As Integer = 300
    Public Const DefaultNumConnectors As Integer = 2
    Public Const UPDATESHEETONCONNECT As String = "UpDateSheetOnConnect"
    Public Const SET_TRUE As String = "TRUE"
    Public Const SET_FALSE As String = "FALSE"

    Public Enum Standard
        IntOtherStandars = 0
        CustSpec = 1
        SimpleLimit = 2
    End Enum
    Public Enum AuthenType
        Authentic = 1
        NotSupported = 2
        Modified = 3
        NoCrossCheck = 4
    End Enum

    Public Enum SpellRow
        rIF = 1
        rAND = 2
        rLOG10 = 3
        rPOWER = 4
        rMIN = 5
        rMAX = 6
        rAVERAGE = 7
        rSTDEV = 8
        rEXP = 9
        rLN = 10
    End Enum

    Public Enum TestCol
        PowerA = 0
        PowerB = 1
        RefA = 2
        RefB = 3
        ORLA = 4
        ORLB = 5
    End Enum

    ''' <summary>
    ''' One parsed CSV data row: cable and fibre identity, length, splice and connector counts, then
    ''' one CsvWLData per wavelength in the dynamic Wl() array.
    ''' </summary>
    Public Structure CsvDataColumn
        Dim CableID As String
        Dim FibreA As String
        Dim FibreB As String
        Dim Length As Double
        Dim NumSplices As Integer
        Dim NumConnectors As Integer
        Dim MemA As String
        Dim MemB As String
        Dim ID_TagA As String
        Dim ID_TagB As String
        Dim Type As String
        Dim RemSN As String
        Dim Wavelen As Integer
        Dim Wl() As CsvWLData
    End Structure

    ''' <summary>
    ''' Readings for one wavelength of a CSV row: power, reference and ORL at each end, plus a
    ''' nominal value and date and time text.
    ''' </summary>
    Public Structure CsvWLData
        Dim Wav As Integer
        Dim PwrA As Double
        Dim PwrB As Double
        Dim RefA As Double
        Dim RefB As Double
        Dim OrlA As Double
        Dim OrlB As Double
        Dim Nom As Double
        Dim Dat As String
        Dim Tim As String
    End Structure


#Region "New Standard "
    ''' <summary>
    ''' Header row and column numbers found by CheckInStdHeadersNoXML. CheckColumn reads HeadRow
    ''' from here and LoadLTStandardsNoXML reads the column numbers, so the header check must run on
    ''' a sheet before its rows are read. Each check overwrites what the previous sheet or file
    ''' left.
    ''' </summary>
    Private StdLayout As StdLayoutData
    ''' <summary>
    ''' When True, LoadLTStandards takes the header-scanning path even for a workbook that has an
    ''' XML map.
    ''' </summary>
    Public bGermanXMLError As Boolean = False
#End Region

#Region "KITS Cobiz"
    Public m_CompanyName As String
    Public m_MainMenuName As String
    Public m_WebUrl As String
    Public m_AppDirectory As String
    Public m_LogoFile As String
    Public m_StandardFile As String
    Public m_ProgName As String
    Public m_HelpFile As String
    Public m_PID As String
    Public m_ReleaseVersion As String
    Public m_LicenseNo As String
    ''' <summary>
    ''' Replaced by the company name text when SetProductInfo runs.
    ''' </summary>
    Public TOOLBAR_NAME As String = "Contoso"
    Private ReportSeqNo As Long

    Public m_LD_Data_Changed As Boolean
    Public m_HC_Data_Changed As Boolean
    Public m_WB_Data_Changed As Boolean

    ''' <summary>
    ''' Backing fields for KitsApplication and KitsWorkbook. They must be set before the standards
    ''' loader, the length helpers or the hyperlink commands run, since each of those dereferences
    ''' them.
    ''' </summary>
    Private m_wbk As Microsoft.Office.Interop.Excel.Workbook
    Private m_app As Microsoft.Office.Interop.Excel.Application
    Public Property KitsApplication() As Microsoft.Office.Interop.Excel.Application
        Get
            Return m_app
        End Get
        Set(ByVal value As Microsoft.Office.Interop.Excel.Application)
            m_app = value
        End Set
    End Property
    Public Property KitsWorkbook() As Microsoft.Office.Interop.Excel.Workbook
        Get
            Return m_wbk
        End Get
        Set(ByVal value As Microsoft.Office.Interop.Excel.Workbook)
            m_wbk = value
        End Set
    End Property

#End Region
    Public CsvDataRow() As CsvDataColumn
    Public iCsvDataCnt As Integer
    Public t_CsvType As CsvType
    Public t_AuthenType As AuthenType

    ''' <summary>
    ''' Sets m_AppDirectory to the folder of the assembly that defines LiveData; if no path is
    ''' obtained, the field keeps its earlier value.
    ''' </summary>
    Public Sub SetAppDirInfo()
        Dim m_strPath As String = Nothing
        ' Starts as a permission with no access and is widened only to path discovery, so the
        ' Assert below covers reading the assembly location and nothing more.
        Dim MYPERMISSION As New System.Security.Permissions.FileIOPermission(Security.Permissions.PermissionState.None)
        MYPERMISSION.AllFiles = Security.Permissions.FileIOPermissionAccess.PathDiscovery
        MYPERMISSION.Assert()
        Try

            'Usually the ASSEMBLY File
            'is in the same path as the APPLICATION (*.exe) file.

            'Locate this ASSEMBLY file's full-access file-system path.
            m_strPath = GetType(LiveData).Assembly.Location
        Finally
            'Remove permission to discover paths.
            System.Security.CodeAccessPermission.RevertAssert()
        End Try

        If m_strPath IsNot Nothing Then
            'We successfully accessed the location of the executing ASSEMBLY, so use that location.
            m_AppDirectory = System.IO.Path.GetDirectoryName(m_strPath)
        End If
    End Sub

    ''' <summary>
    ''' Fills the product fields. The three company texts come from KITSMsg by key and the toolbar
    ''' name takes the company name, while the program, help-file and licence fields are fixed
    ''' strings.
    ''' </summary>
    Public Sub SetProductInfo()
        m_CompanyName = KITSMsg.GetString("Company_Name.Text")
        m_MainMenuName = KITSMsg.GetString("Company_Menu.Text")
        m_WebUrl = KITSMsg.GetString("Company_URL.Text")
        TOOLBAR_NAME = m_CompanyName

        'Below strings do not need to me translated since they contain software/file names.
        m_HelpFile = "UserGuide"

        m_ProgName = "KITS"
        ' The program name followed by one space, giving "KITS ".
        m_PID = m_ProgName & " "
        m_ReleaseVersion = "ReleaseType"
        m_LicenseNo = "1"

    End Sub

    ''' <summary>
    ''' Treats as blank any Nothing, any cell whose value reads as an empty string (an empty cell's
    ''' Nothing compares equal to ""), and any value that cannot be converted to a string. A cell
    ''' holding 0 reads as "0" and is not blank. The object is late-bound and must expose Row,
    ''' Column and Value.
    ''' </summary>
    Public Function IsBlank(ByVal objRange As Object) As Boolean
        Dim str As String
        Dim sr As String = ""
        Dim sClm As String = ""
        str = ""

        ' The result starts True so that the early exit for Nothing reports blank; only a
        ' non-empty string value reaches the False at the end.
        IsBlank = True
        If objRange Is Nothing Then Exit Function
        Try
            sr = objRange.Row
            sClm = objRange.Column
            str = objRange.Value
            If (str = "") Then Return True
        Catch ex As InvalidCastException
            Return True
        End Try

        IsBlank = False
    End Function

    ''' <summary>
    ''' Writes dval, converted with CDate, only into a blank cell and leaves a filled one alone. If
    ''' CDate cannot convert dval, the InvalidCastException is reported with code 2 and nothing is
    ''' written.
    ''' </summary>
    Public Sub FillIfBlank(ByVal objRange As Object, ByVal dval As Object)
        Try
            If IsBlank(objRange) = True Then
                objRange.Value = CDate(dval)
            End If
        Catch ex As InvalidCastException
            GerrorMessenger(ModNum, 2, ex.Message)
        End Try


    End Sub

    ''' <summary>
    ''' Base-10 logarithm by change of base; Math.Log gives NaN for negative x and negative infinity
    ''' for 0, and these pass straight through.
    ''' </summary>
    Public Function Log10(ByVal x As Double) As Double
        Log10 = Math.Log(x) / Math.Log(10)
    End Function

    ''' <summary>
    ''' Decodes TestDirections as two decimal digits. The units digit governs directions 1 and 2: 1
    ''' means only direction 1, 2 only direction 2, 0 or 3 both, and other digits neither. The tens
    ''' digit governs directions 3 and 4 the same way. For example, 31 gives True for 1, 3 and 4 and
    ''' False for 2, and any Direction outside 1 to 4 gives False.
    ''' </summary>
    Function IsDirection(ByVal Direction As Integer, ByVal TestDirections As Integer) As Boolean

        IsDirection = False

        Dim TestDirection As Integer
        TestDirection = TestDirections Mod 10
        ' Mapping 3 to 0 lets each of the two checks below cover "both directions" with a single
        ' comparison.
        If TestDirection = 3 Then TestDirection = 0

        Select Case Direction
            Case 1
                If TestDirection <= 1 Then IsDirection = True
            Case 2
                If TestDirection = 0 Or TestDirection = 2 Then IsDirection = True
            Case 3
                If TestDirections \ 10 = 1 Or TestDirections \ 10 = 3 Then IsDirection = True
            Case 4
                If TestDirections \ 10 = 2 Or TestDirections \ 10 = 3 Then IsDirection = True
        End Select

    End Function

    ''' <summary>
    ''' Builds an A1-style address from 1-based column and row numbers. Only one- and two-letter
    ''' columns are formed, so ColNo is meant to run from 1 to 702 (ZZ).
    ''' </summary>
    Public Function MakeCell(ByVal ColNo As Integer, ByVal RowNo As Integer) As String
        MakeCell = ""

        Dim CellRowNo As Integer
        Dim CellColNo As Integer

        'convert sheet column number to valid Excel cell address
        '(eg column 26 gives column Z , column 27 gives AA)
        CellRowNo = (ColNo - 1) \ 26
        ' CellRowNo is the first letter's index (0 for none) and CellColNo the last letter's. Both
        ' are taken from ColNo - 1 so that multiples of 26 stay on Z: column 28 gives 1 and 2, so
        ' MakeCell(28, 5) returns "AB5", while column 26 gives 0 and 26, returning "Z" and the
        ' row.
        CellColNo = (ColNo - 1) Mod 26 + 1

        If CellRowNo > 0 Then
            MakeCell = Chr(Asc("A") + CellRowNo - 1) & Chr(Asc("A") + CellColNo - 1) & RowNo
        Else
            MakeCell = Chr(Asc("A") + CellColNo - 1) & RowNo
        End If

    End Function

    ''' <summary>
    ''' Returns the part of a range address before its first colon, so "A1:C9" gives "A1" and an
    ''' address without a colon comes back whole. A leading colon leaves nothing to return, so the
    ''' user is warned and an empty string comes back.
    ''' </summary>
    Public Function FirstCellAddress(ByVal strAddress As String) As String
        If Left(strAddress, 1) = ":" Then
            MsgBox("FirstCellAddress received an invalid address " & strAddress, MsgBoxStyle.Exclamation)
            FirstCellAddress = ""
            Exit Function
        End If

        Dim i As Integer

        ' Starts at 2 because position 1 was checked above; Right(Left(s, i), 1) is the i-th
        ' character.
        For i = 2 To Len(strAddress)
            If Right(Left(strAddress, i), 1) = ":" Then
                FirstCellAddress = Left(strAddress, i - 1)
                Exit Function
            End If
        Next
        FirstCellAddress = strAddress
    End Function

    ''' <summary>
    ''' Drops the second dollar sign of an absolute address, so the column stays fixed and the row
    ''' becomes relative. The search starts at position 2 to skip the column's leading dollar:
    ''' "$A$1" finds the sign at 3 and yields "$A" &amp; "1" = "$A1".
    ''' </summary>
    Public Function FilterRow(ByVal oAddr As Object) As String
        Dim iIndex As Integer
        Dim strAddress As String

        strAddress = oAddr
        iIndex = InStr(2, strAddress, "$")
        FilterRow = Left(strAddress, iIndex - 1) & Right(strAddress, Len(strAddress) - iIndex)
    End Function

    ''' <summary>
    ''' Only a Double counts as existing data. For a Double the user is asked, and the function
    ''' returns 1 for Yes and 2 for No. Nothing makes GetType throw NullReferenceException, which
    ''' also yields 0, as does any value that is not a Double.
    ''' </summary>
    Public Function AskOverwrite(ByVal varValue As Object) As Integer
        'returns 0 if data is text and no need to overwrite
        Try
            If varValue.GetType().Name = "Double" Then
                If MsgBox(KITSMsg.GetString("LossTestOverwrite1.Text"), MsgBoxStyle.YesNo, KITSMsg.GetString("LossTestOverwrite2.Text")) = MsgBoxResult.Yes Then
                    Return 1
                End If
                Return 2
            End If
            Return 0
        Catch ex As System.NullReferenceException
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' The same test as AskOverwrite without the question: True only for a Double, so numbers held
    ''' as text, dates and Nothing all give False.
    ''' </summary>
    Public Function AskDataExists(ByVal varValue As Object) As Boolean
        'returns False if nothing There
        Try
            If varValue.GetType().Name = "Double" Then
                Return True
            End If
            Return False
        Catch ex As System.NullReferenceException
            Return False
        End Try
    End Function

    ''' <summary>
    ''' True when the value, converted to a string and trimmed, is not empty, so text made only of
    ''' spaces gives False.
    ''' </summary>
    Public Function AskTextExists(ByVal varValue As Object) As Boolean
        'returns False if nothing There
        Try
            If Not Trim(varValue) = "" Then
                Return True
            End If
        Catch ex As System.NullReferenceException
            Return False
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Splits a "name = value" line at its first equals sign: bToken True returns the trimmed name
    ''' and False the trimmed value. One pair of surrounding double quotes is removed first, so the
    ''' quoted line "Length = 300" gives "Length" or "300". If the sign is missing, first or last,
    ''' or if any step throws, the result is an empty string.
    ''' </summary>
    Public Function LogDataToken(ByVal bToken As Boolean, ByVal sItem As String) As String
        Dim ipos As Integer
        LogDataToken = ""
        Try
            Dim sResult As String = sItem
            If Left(sItem, 1) = ControlChars.Quote And Right(sItem, 1) = ControlChars.Quote Then
                sResult = Mid(sItem, 2, Len(sItem) - 2)
            End If

            ipos = InStr(sResult, "=")
            ' ipos > 1 requires at least one character before the sign, and ipos < Len requires at
            ' least one after it.
            If ipos > 1 And ipos < Len(sResult) Then
                If bToken Then
                    LogDataToken = Trim(Left(sResult, ipos - 1))
                Else
                    LogDataToken = Trim(Right(sResult, Len(sResult) - ipos))
                End If
            End If
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Reads exactly one line from the open file number iFile on every call, match or not, so
    ''' callers must ask for tags in the order the file holds them. When the line contains sTag, its
    ''' value part from LogDataToken is returned as a String for iType 1, or as a Double for iType 2
    ''' when numeric. Otherwise the result stays an empty string, and a read error is reported with
    ''' code 3 and the line text.
    ''' </summary>
    Public Function CheckinLine(ByVal iFile As Integer, ByVal sTag As String, ByVal iType As Integer) As Object
        Dim strTemp As String
        Dim sResult As String
        CheckinLine = ""
        strTemp = ""
        sResult = ""
        Try
            'read in next line of file
            strTemp = LineInput(iFile)

            ' InStr finds sTag anywhere in the line, including inside the value part.
            If InStr(strTemp, sTag) > 0 Then
                sResult = LogDataToken(False, strTemp)
                Select Case iType
                    Case 1
                        CheckinLine = sResult
                    Case 2
                        If IsNumeric(sResult) Then
                            CheckinLine = CDbl(sResult)
                        End If
                End Select
            End If
        Catch ex As Exception
            GerrorMessenger(ModNum, 3, ex.Message & vbLf & vbLf & strTemp)
        End Try
    End Function

    ''' <summary>
    ''' True when the string starts with a tab or a space; an empty string gives False because Left
    ''' returns an empty string.
    ''' </summary>
    Public Function isBlankChr(ByVal sStr As String) As Boolean
        If Left(sStr, 1) = vbTab Then
            Return True
        ElseIf Left(sStr, 1) = " " Then
            Return True
        Else
            Return False
        End If
    End Function

#Region "Help"
    ''' <summary>
    ''' Hands the port setup to the UI manager held by ThisWorkbook.
    ''' </summary>
    Public Sub OnSetupMeterPort()
        ThisWorkbook.m_uimanager.DoMeterPort()
    End Sub
    ''' <summary>
    ''' Shows the about form without blocking, inside a theming scope. DoEvents lets the form
    ''' process its pending messages before the scope ends, and any exception is swallowed, so a
    ''' failure simply shows nothing.
    ''' </summary>
    Public Sub OnAboutKITS()
        Dim frm As New WelsaNix.frmAbout
        Try
            Using New EnableThemingInScope(True)
                frm.Show()
                System.Windows.Forms.Application.DoEvents()
            End Using
        Catch e As Exception
        Finally
            frm = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Needs SetProductInfo to have set m_WebUrl; the empty trailing arguments leave
    ''' FollowHyperlink's optional parameters at their defaults.
    ''' </summary>
    Public Sub OnGotoWeb()
        KitsWorkbook.FollowHyperlink(m_WebUrl,,,,,,)
    End Sub

    Public Sub OnUserManual()
        OnWordManual()
    End Sub

    ''' <summary>
    ''' Starts Word through late-bound automation, opens the help document from the documentation
    ''' folder with revisions hidden, then makes Word visible. If any step in the Try fails, Word is
    ''' closed without saving and the exception is rethrown. A failure of CreateObject itself
    ''' happens before the Try and goes straight to the caller.
    ''' </summary>
    Public Sub OnWordManual()
        Dim wdapp
        wdapp = CreateObject("word.application")
        Try
            wdapp.documents.Open(WelsaNix.General.KITSAppDocPath & m_HelpFile & ".docx")
            wdapp.activedocument.showrevisions = False
            wdapp.Visible = True
        Catch
            wdapp.Quit(False)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Opens the HTML form of the same help file through the workbook's hyperlink handling.
    ''' </summary>
    Public Sub OnHtmlManual()
        KitsWorkbook.FollowHyperlink(WelsaNix.General.KITSAppDocPath & m_HelpFile & ".htm",,,,,,)
    End Sub
#End Region

#Region "Standard Details"
    ''' <summary>
    ''' Fills aStandardSet from the internal standards workbook, then the user one, and returns True
    ''' once the internal file gives a positive count. Each reader gives that only for two or more
    ''' standards. iStandardCnt1 receives the internal count and iStandardCnt2 the total, so 12
    ''' internal and 3 user standards give 12 and 15. A missing or failing user file leaves both
    ''' counts equal to the internal one and does not change the result.
    ''' </summary>
    Public Function LoadLTStandards(ByRef aStandardSet() As LTStandards, ByRef iStandardCnt1 As Integer, ByRef iStandardCnt2 As Integer) As Boolean
        Dim iNum1 As Integer
        Dim iNum2 As Integer
        Dim b_OK As Boolean
        Dim wbFile As Workbook = Nothing
        Dim stdWorksheet As Worksheet = Nothing
        Dim sError As String
        Dim [NameSpace] As String
        Dim nStdCount As Range
        sError = ""
        [NameSpace] = ""
        b_OK = False

        Try
            ' Both ThisWorkbook flags are raised while the support file is opened, and the Finally
            ' below lowers them however the block ends.
            ThisWorkbook.bOpenKitsTemplate = True
            Try
                ThisWorkbook.bIsKITSSupport = True
                ' Opened read-only (third argument True); a failed open leaves wbFile Nothing,
                ' which the check below reports.
                wbFile = KitsApplication.Workbooks.Open(ThisWorkbook.sIntStandardFile, , True)
                ThisWorkbook.bIsKITSSupport = False
            Catch ex As Exception
                sError = ex.Message
            End Try

            If wbFile Is Nothing Then
                MsgBox(KITSMsg.GetString("UIManagerMsg11.Text") & ThisWorkbook.sIntStandardFile, MsgBoxStyle.Exclamation)
                ' Leaving here still runs the Finally, and the result stays False because the
                ' function value is never assigned.
                Exit Function
            End If

            Try
                ' Element paths in the workbook's XML map; _x0020_ is the escape for a space in
                ' XML element names.
                [NameSpace] = "/KITS_x0020_Standards/"
                ' Takes the first worksheet where querying the Num element returns a range. A
                ' query that raises ends the search, leaving stdWorksheet Nothing and sending the
                ' file to the header-scanning reader.
                For iNum1 = 1 To wbFile.Worksheets.Count
                    nStdCount = wbFile.Worksheets(iNum1).XmlMapQuery([NameSpace] & "Num") ' count standards
                    If Not nStdCount Is Nothing Then
                        stdWorksheet = wbFile.Worksheets(iNum1)
                        Exit For
                    End If
                Next
            Catch ex As Exception
            End Try

            ' Uses the XML reader for a mapped sheet unless bGermanXMLError forces the header
            ' scan, which receives the whole workbook and finds its own sheet. Both write internal
            ' standards from index 0.
            If Not stdWorksheet Is Nothing And Not bGermanXMLError Then
                iNum1 = LoadLTStandardsXML(stdWorksheet, 1, [NameSpace], aStandardSet, 0, ThisWorkbook.sIntStandardFile)
            Else
                iNum1 = LoadLTStandardsNoXML(wbFile, 1, aStandardSet, 0, ThisWorkbook.sIntStandardFile)
            End If
            ' A count of zero ends loading with False, and the user file is never opened.
            If iNum1 <= 0 Then Exit Function
            iStandardCnt1 = iNum1
            iStandardCnt2 = iNum1
            b_OK = True
        Catch ex As Exception
            GerrorMessenger(ModNum, 4, ex.Message & vbLf & vbLf & KITSMsg.GetString("UIManagerMsg5.Text") & ThisWorkbook.sIntStandardFile & vbLf)
            Exit Function
        Finally
            If Not wbFile Is Nothing Then
                wbFile.Close(False)
            End If
            ' Resetting both references matters because the user pass below tests them for
            ' Nothing; otherwise a failed open or a missing map there would pick up the internal
            ' file's objects.
            stdWorksheet = Nothing
            wbFile = Nothing
            ThisWorkbook.bOpenKitsTemplate = False
            ThisWorkbook.bIsKITSSupport = False
        End Try


        ' Mirrors the internal pass for the user file. Every failure here only skips the user
        ' standards and keeps the True result already set.
        Try
            ThisWorkbook.bOpenKitsTemplate = True
            Try
                ThisWorkbook.bIsKITSSupport = True
                wbFile = KitsApplication.Workbooks.Open(ThisWorkbook.sUserStandardFile, , True)
                ThisWorkbook.bIsKITSSupport = False
            Catch ex As Exception
            End Try

            If wbFile Is Nothing Then
                MsgBox(KITSMsg.GetString("UIManagerMsg11.Text") & ThisWorkbook.sUserStandardFile & vbLf, vbInformation, m_ProgName & " " & KITSMsg.GetString("WarningText.Text"))
                ' Exit Try jumps to the Finally, keeping the internal standards.
                Exit Try
            End If

            Try
                [NameSpace] = "/KITS_x0020_Standards/"
                For iNum2 = 1 To wbFile.Worksheets.Count
                    nStdCount = wbFile.Worksheets(iNum2).XmlMapQuery([NameSpace] & "Num") ' count standards
                    If Not nStdCount Is Nothing Then
                        stdWorksheet = wbFile.Worksheets(iNum2)
                        Exit For
                    End If
                Next
            Catch ex As Exception
            End Try

            If Not stdWorksheet Is Nothing And Not bGermanXMLError Then
                ' Passing iNum1 as the base count places user standards straight after the
                ' internal ones in the same array.
                iNum2 = LoadLTStandardsXML(stdWorksheet, 2, [NameSpace], aStandardSet, iNum1, ThisWorkbook.sUserStandardFile)
            Else
                iNum2 = LoadLTStandardsNoXML(wbFile, 2, aStandardSet, iNum1, ThisWorkbook.sUserStandardFile)
            End If
            If iNum2 <= 0 Then Exit Try
            iStandardCnt2 = iNum1 + iNum2
        Catch ex As Exception
            GerrorMessenger(ModNum, 5, ex.Message & vbLf & vbLf & KITSMsg.GetString("UIManagerMsg5.Text") & ThisWorkbook.sUserStandardFile & vbLf)
        Finally
            If Not wbFile Is Nothing Then
                wbFile.Close(False)
            End If
            stdWorksheet = Nothing
            wbFile = Nothing
            ThisWorkbook.bOpenKitsTemplate = False
            ThisWorkbook.bIsKITSSupport = False
        End Try


        LoadLTStandards = b_OK

    End Function

    ''' <summary>
    ''' Counts the cells in the Num list. Since the last cell is the list's empty insert row, a
    ''' count of 2 or less means at most one standard and is refused: as an exclamation for the
    ''' internal file (iStd 1), as an information box otherwise. It then returns 0, which it also
    ''' returns after an error reported with code 6.
    ''' </summary>
    Private Function LoadLTStandardsXML(ByVal ws As Worksheet, ByVal iStd As Integer, ByVal ns As String, ByRef aStandardSet() As LTStandards, ByVal iBaseCount As Integer, ByVal sStdFile As String) As Integer
        Dim nStdCount As Range
        Dim iStdCount As Integer

        LoadLTStandardsXML = 0
        Try
            nStdCount = ws.XmlMapQuery(ns & "Num") ' count standards
            iStdCount = nStdCount.Count
            If iStdCount <= 2 Then
                If iStd = 1 Then
                    MsgBox("LoadLTStandardsXML: " & KITSMsg.GetString("UIManagerMsg10.Text") & KITSMsg.GetString("UIManagerMsg7.Text"), MsgBoxStyle.Exclamation)
                Else
                    MsgBox("LoadLTStandardsXML: " & KITSMsg.GetString("UIManagerMsg10.Text") & KITSMsg.GetString("UIManagerMsg8.Text"), vbInformation, m_ProgName & " " & KITSMsg.GetString("WarningText.Text"))
                End If
                Exit Function
            End If
            ' Preserve keeps entries below iBaseCount: base 5 with 4 cells gives ReDim (7), adding
            ' slots 5 to 7 for the 3 standards.
            ReDim Preserve aStandardSet(iBaseCount + iStdCount - 2)

            LoadLTStandardsXML = CheckInStdRecordXML(ws, aStandardSet, iStdCount, iBaseCount, ns, sStdFile)
        Catch ex As Exception
            GerrorMessenger(ModNum, 6, ex.Message & vbLf & vbLf & KITSMsg.GetString("UIManagerMsg5.Text") & sStdFile & vbLf)
        End Try
    End Function

    ''' <summary>
    ''' Records the standards of an XML-mapped sheet: each field is the list mapped to ns and the
    ''' field's element, whose last cell is the list's empty insert row, so iStdCount cells hold
    ''' iStdCount - 1 standards. Returns that number; the field being read is named on an error.
    ''' </summary>
    Private Function CheckInStdRecordXML(ByVal ws As Worksheet, ByRef aStandardSet() As LTStandards, ByVal iStdCount As Integer, ByVal iBaseCount As Integer, ByVal ns As String, ByVal sStdFile As String) As Integer
        ' sError names the field about to be read, so an exception reports which field and
        ' standard index stopped the reading; any fields and standards after that point are left
        ' as they were.
        Dim sError As String = ""
        Dim i As Integer, w As Integer

        Try
            For i = 0 To iStdCount - 2
                ' Standard i of this file goes into slot iBaseCount + i, after anything already
                ' loaded.
                With aStandardSet(iBaseCount + i)
                    sError = "Num (" & CStr(i) & "), "
                    .Num = StdField(ws, ns, "Num", i)
                    sError = "Standard_x0020_Name (" & CStr(i) & "), "
                    .StandardName = StdField(ws, ns, "Standard_x0020_Name", i)
                    sError = "Issue_x0020_No (" & CStr(i) & "), "
                    .IssueNo = StdField(ws, ns, "Issue_x0020_No", i)
                    sError = "Pass_x002F_Fail_x0020_IL (" & CStr(i) & "), "
                    ' Only the first letter counts: a value starting with A in either case sets
                    ' AvePassFailIL, and anything else, including an empty cell, clears it.
                    .AvePassFailIL = (UCase(Left(CStr(StdField(ws, ns, "Pass_x002F_Fail_x0020_IL", i)), 1)) = "A")
                    sError = "Allowed_x0020_Ref_x0020_Config (" & CStr(i) & "), "
                    .AllowedRefConfig = StdField(ws, ns, "Allowed_x0020_Ref_x0020_Config", i)
                    sError = "Reference_x0020_Loss (" & CStr(i) & "), "
                    .ReferenceLoss = StdField(ws, ns, "Reference_x0020_Loss", i)
                    sError = "Connector_x0020_Loss (" & CStr(i) & "), "
                    .ConnectorLoss1 = StdField(ws, ns, "Connector_x0020_Loss", i)
                    sError = "Connector_x0020_Other_x0020_Loss (" & CStr(i) & "), "
                    .ConnectorLossOther = StdField(ws, ns, "Connector_x0020_Other_x0020_Loss", i)
                    sError = "Splice_x0020_Loss (" & CStr(i) & "), "
                    .SpliceLoss = StdField(ws, ns, "Splice_x0020_Loss", i)
                    sError = "ORL_x0020_Loss (" & CStr(i) & "), "
                    .ORLLoss = StdField(ws, ns, "ORL_x0020_Loss", i)
                    sError = "Uncertainty (" & CStr(i) & "), "
                    .Uncertainty = StdField(ws, ns, "Uncertainty", i)
                    sError = "Max_x0020_Length (" & CStr(i) & "), "
                    .MaxLength = StdField(ws, ns, "Max_x0020_Length", i)
                    sError = "Propagation_x0020_Delay (" & CStr(i) & "), "
                    .PropagationDelay = StdField(ws, ns, "Propagation_x0020_Delay", i)
                    ' WavelengLoss is sized 0 to 4; the loop fills slots 0 to 3 from the elements
                    ' numbered 1 to 4.
                    ReDim .WavelengLoss(4)
                    For w = 0 To 3
                        sError = "Wavelength_x0020_" & CStr(w + 1) & " (" & CStr(i) & "), "
                        .WavelengLoss(w).Wavelength = StdField(ws, ns, "Wavelength_x0020_" & CStr(w + 1), i)
                        sError = "LossPerKm_x0020_" & CStr(w + 1) & " (" & CStr(i) & "), "
                        .WavelengLoss(w).LossPerKm = StdField(ws, ns, "LossPerKm_x0020_" & CStr(w + 1), i)
                        sError = "Max_x0020_Loss_x0020_" & CStr(w + 1) & " (" & CStr(i) & "), "
                        .WavelengLoss(w).MaxLoss = StdField(ws, ns, "Max_x0020_Loss_x0020_" & CStr(w + 1), i)
                    Next w
                End With
            Next i
        Catch ex As Exception
            sError = KITSMsg.GetString("UIManagerMsg1.Text") & sStdFile & vbLf & KITSMsg.GetString("UIManagerMsg18.Text") & " " & sError
            GerrorMessenger(ModNum, 7, ex.Message & vbLf & vbLf & sError)
        End Try
        ' Returns iStdCount - 1 in every case, matching the slots LoadLTStandardsXML added,
        ' including after a read error.
        CheckInStdRecordXML = iStdCount - 1
    End Function

    ''' <summary>
    ''' The value of standard i (from 0) in the list mapped to ns and sElement.
    ''' </summary>
    Private Function StdField(ByVal ws As Worksheet, ByVal ns As String, ByVal sElement As String, ByVal i As Integer) As Object
        ' Cells is 1-based, so standard i sits in row i + 1 of the mapped list; the map is queried
        ' afresh for every field read.
        Return ws.XmlMapQuery(ns & sElement).Cells(i + 1, 1).Value
    End Function

    ''' <summary>
    ''' Reads a standards workbook without a usable XML map. It searches column A, rows 1 to 200 of
    ''' each sheet, for text containing No, checks that row's headers, counts the numbered rows
    ''' below, then reads each field from the columns stored in StdLayout. It returns the number of
    ''' standards, or 0 after a warning listing the missing headers when fewer than two are found.
    ''' </summary>
    Private Function LoadLTStandardsNoXML(ByVal wb As Workbook, ByVal iStd As Integer, ByRef aStandardSet() As LTStandards, ByVal iBaseCount As Integer, ByVal sStdFile As String) As Integer
        Dim i As Integer
        Dim j As Integer
        Dim sError As String
        Dim wsWorksheet As Worksheet = Nothing
        Dim sKeyword As String
        Dim iStdCount As Integer
        sError = ""
        iStdCount = 0
        Try
            sError = "No, "
            For i = 1 To wb.Worksheets.Count
                ' The scan stops at the first match whose headers pass the check, so a later row or
                ' sheet containing "No" does not replace that result.
                For j = LTDefaultRows To 200
                    sKeyword = wb.Worksheets(i).range("A" & CStr(j)).value
                    If InStr(sKeyword, "No") > 0 Then
                        ' HeadRow must be set before the header check, because CheckColumn reads
                        ' header text from StdLayout.HeadRow; the Num column is A.
                        StdLayout.HeadRow = j
                        StdLayout.Num = 1
                        sError = CheckInStdHeadersNoXML(wb.Worksheets(i), StdLayout.HeadRow)
                        ' A sheet whose headers are incomplete is abandoned at its first No row:
                        ' the row loop ends, the next sheet is tried, and sError keeps the missing
                        ' list for the final warning.
                        If sError <> "" Then Exit For
                        wsWorksheet = wb.Worksheets(i)

                        For k = j + 1 To 201
                            'get all standards from A (Num) to 200 row
                            If Not IsNumeric(wsWorksheet.range("A" & CStr(k)).value) Then
                                ' The rows from j + 1 down to the first non-numeric value in
                                ' column A are standards. A header in row 3 with numbers in rows 4
                                ' to 8 stops at k = 9, giving 5. If every row to 201 is numeric,
                                ' the count stays 0.
                                iStdCount = (k - j) - 1
                                ReDim Preserve aStandardSet(iBaseCount + iStdCount - 1)
                                Exit For
                            End If
                        Next

                        For k = 0 To iStdCount - 1
                            ' Num comes from column A, and each entry's WavelengLoss is sized here
                            ' before the field loop fills slots 0 to 3.
                            aStandardSet(iBaseCount + k).Num = wsWorksheet.range("A" & CStr(StdLayout.HeadRow + k + 1)).value
                            ReDim aStandardSet(iBaseCount + k).WavelengLoss(4)
                        Next
                        Exit For
                    End If

                Next
                If Not wsWorksheet Is Nothing Then Exit For
            Next
            'no rows found
            If wsWorksheet Is Nothing Or iStdCount < 2 Then
                ' Reached when no sheet had valid headers or fewer than two standards were found;
                ' the internal file (iStd 1) gets an exclamation and the user file an information
                ' box.
                If iStd = 1 Then
                    MsgBox("LoadLTStandardsNoXML: " & KITSMsg.GetString("UIManagerMsg10.Text") & " " & KITSMsg.GetString("UIManagerMsg7.Text") & vbLf & vbLf & sError, MsgBoxStyle.Exclamation)
                Else
                    MsgBox("LoadLTStandardsNoXML: " & KITSMsg.GetString("UIManagerMsg10.Text") & " " & KITSMsg.GetString("UIManagerMsg8.Text") & vbLf & vbLf & sError, vbInformation, m_ProgName & " " & KITSMsg.GetString("WarningText.Text"))
                End If
                Exit Function
            End If

            'updating standard record starts
            For i = 0 To iStdCount - 1
                ' Each field of standard i is read from row HeadRow + i + 1 at its recorded
                ' column. sError names the field first, so a failing read is reported by name with
                ' code 7, as in the XML reader.
                sError = "Standard Name (" & CStr(i) & "), "
                aStandardSet(iBaseCount + i).StandardName = wsWorksheet.range(MakeCell(StdLayout.StandardName, StdLayout.HeadRow + i + 1)).value
                sError = "Issue_x0020_No (" & CStr(i) & "), "
                aStandardSet(iBaseCount + i).IssueNo = wsWorksheet.range(MakeCell(StdLayout.IssueNo, StdLayout.HeadRow + i + 1)).value
                sError = "Pass/Fail IL (" & CStr(i) & "), "
                ' Same rule as the XML reader: a first letter A in either case sets AvePassFailIL.
                If UCase(Left(CStr(wsWorksheet.range(MakeCell(StdLayout.AvePassFailIL, StdLayout.HeadRow + i + 1)).value), 1)) = "A" Then
                    aStandardSet(iBaseCount + i).AvePassFailIL = True
                Else
                    aStandardSet(iBaseCount + i).AvePassFailIL = False
                End If
                sError = "Allowed Ref Config (" & CStr(i) & "), "
                aStandardSet(iBaseCount + i).AllowedRefConfig = wsWorksheet.range(MakeCell(StdLayout.AllowedRefConfig, StdLayout.HeadRow + i + 1)).value
                sError = "Reference Loss (" & CStr(i) & "), "
                aStandardSet(iBaseCount + i).ReferenceLoss = wsWorksheet.range(MakeCell(StdLayout.ReferenceLoss, StdLayout.HeadRow + i + 1)).value
                sError = "Connector Loss (" & CStr(i) & "), "
                aStandardSet(iBaseCount + i).ConnectorLoss1 = wsWorksheet.range(MakeCell(StdLayout.ConnectorLoss1, StdLayout.HeadRow + i + 1)).value
                sError = "Connector Other Loss (" & CStr(i) & "), "
                aStandardSet(iBaseCount + i).ConnectorLossOther = wsWorksheet.range(MakeCell(StdLayout.ConnectorLossOther, StdLayout.HeadRow + i + 1)).value
                sError = "Splice Loss (" & CStr(i) & "), "
                aStandardSet(iBaseCount + i).SpliceLoss = wsWorksheet.range(MakeCell(StdLayout.SpliceLoss, StdLayout.HeadRow + i + 1)).value
                sError = "ORL Loss (" & CStr(i) & "), "
                aStandardSet(iBaseCount + i).ORLLoss = wsWorksheet.range(MakeCell(StdLayout.ORLLoss, StdLayout.HeadRow + i + 1)).value
                sError = "Uncertainty (" & CStr(i) & "), "
                aStandardSet(iBaseCount + i).Uncertainty = wsWorksheet.range(MakeCell(StdLayout.Uncertainty, StdLayout.HeadRow + i + 1)).value
                sError = "Max Length (" & CStr(i) & "), "
                aStandardSet(iBaseCount + i).MaxLength = wsWorksheet.range(MakeCell(StdLayout.Maxlength, StdLayout.HeadRow + i + 1)).value
                sError = "Propagation Delay (" & CStr(i) & "), "
                aStandardSet(iBaseCount + i).PropagationDelay = wsWorksheet.range(MakeCell(StdLayout.PropagationDelay, StdLayout.HeadRow + i + 1)).value
                sError = "Wavelength 1 (" & CStr(i) & "), "
                aStandardSet(iBaseCount + i).WavelengLoss(0).Wavelength = wsWorksheet.range(MakeCell(StdLayout.Wavelength1, StdLayout.HeadRow + i + 1)).value
                sError = "LossPerKm 1 (" & CStr(i) & "), "
                aStandardSet(iBaseCount + i).WavelengLoss(0).LossPerKm = wsWorksheet.range(MakeCell(StdLayout.LossPerKm1, StdLayout.HeadRow + i + 1)).value
                sError = "Max Loss 1 (" & CStr(i) & "), "
                aStandardSet(iBaseCount + i).WavelengLoss(0).MaxLoss = wsWorksheet.range(MakeCell(StdLayout.MaxLoss1, StdLayout.HeadRow + i + 1)).value
                sError = "Wavelength 2 (" & CStr(i) & "), "
                aStandardSet(iBaseCount + i).WavelengLoss(1).Wavelength = wsWorksheet.range(MakeCell(StdLayout.Wavelength2, StdLayout.HeadRow + i + 1)).value
                sError = "LossPerKm 2 (" & CStr(i) & "), "
                aStandardSet(iBaseCount + i).WavelengLoss(1).LossPerKm = wsWorksheet.range(MakeCell(StdLayout.LossPerKm2, StdLayout.HeadRow + i + 1)).value
                sError = "Max Loss 2 (" & CStr(i) & "), "
                aStandardSet(iBaseCount + i).WavelengLoss(1).MaxLoss = wsWorksheet.range(MakeCell(StdLayout.MaxLoss2, StdLayout.HeadRow + i + 1)).value
                sError = "Wavelength 3 (" & CStr(i) & "), "
                aStandardSet(iBaseCount + i).WavelengLoss(2).Wavelength = wsWorksheet.range(MakeCell(StdLayout.Wavelength3, StdLayout.HeadRow + i + 1)).value
                sError = "LossPerKm 3 (" & CStr(i) & "), "
                aStandardSet(iBaseCount + i).WavelengLoss(2).LossPerKm = wsWorksheet.range(MakeCell(StdLayout.LossPerKm3, StdLayout.HeadRow + i + 1)).value
                sError = "Max Loss 3 (" & CStr(i) & "), "
                aStandardSet(iBaseCount + i).WavelengLoss(2).MaxLoss = wsWorksheet.range(MakeCell(StdLayout.MaxLoss3, StdLayout.HeadRow + i + 1)).value
                sError = "Wavelength 4 (" & CStr(i) & "), "
                aStandardSet(iBaseCount + i).WavelengLoss(3).Wavelength = wsWorksheet.range(MakeCell(StdLayout.Wavelength4, StdLayout.HeadRow + i + 1)).value
                sError = "LossPerKm 4 (" & CStr(i) & "), "
                aStandardSet(iBaseCount + i).WavelengLoss(3).LossPerKm = wsWorksheet.range(MakeCell(StdLayout.LossPerKm4, StdLayout.HeadRow + i + 1)).value
                sError = "Max Loss 4 (" & CStr(i) & "), "
                aStandardSet(iBaseCount + i).WavelengLoss(3).MaxLoss = wsWorksheet.range(MakeCell(StdLayout.MaxLoss4, StdLayout.HeadRow + i + 1)).value
            Next
        Catch ex As Exception
            sError = KITSMsg.GetString("UIManagerMsg1.Text") & sStdFile & vbLf & KITSMsg.GetString("UIManagerMsg18.Text") & " " & sError
            GerrorMessenger(ModNum, 7, ex.Message & vbLf & vbLf & sError)
        End Try
        LoadLTStandardsNoXML = iStdCount
    End Function

    ''' <summary>
    ''' Returns the first column from iStart to iEnd whose header cell in StdLayout.HeadRow contains
    ''' sKey1 and each non-empty sKey2 and sKey3. The match is by substring, so "Max Loss 2" passes
    ''' the keys Max, Loss and 2. It returns 0 when no column matches, when a cell read throws, or
    ''' when iEnd is below iStart and the loop never runs.
    ''' </summary>
    Private Function CheckColumn(ByVal ws As Worksheet, ByVal iStart As Integer, ByVal iEnd As Integer, ByVal sKey1 As String, Optional ByVal sKey2 As String = "", Optional ByVal sKey3 As String = "") As Integer
        Dim i As Integer
        Dim m_bCheckOK As Boolean
        CheckColumn = 0
        Try
            For i = iStart To iEnd
                m_bCheckOK = True
                If InStr(CStr(ws.Range(MakeCell(i, StdLayout.HeadRow)).Value), sKey1) <= 0 Then m_bCheckOK = False
                If sKey2 <> "" Then
                    If InStr(CStr(ws.Range(MakeCell(i, StdLayout.HeadRow)).Value), sKey2) <= 0 Then m_bCheckOK = False
                End If
                If sKey3 <> "" Then
                    If InStr(CStr(ws.Range(MakeCell(i, StdLayout.HeadRow)).Value), sKey3) <= 0 Then m_bCheckOK = False
                End If
                If m_bCheckOK Then
                    CheckColumn = i
                    Exit Function
                End If
            Next
        Catch ex As Exception
            CheckColumn = 0
        End Try
    End Function

    ''' <summary>
    ''' Finds each standards column in the header row, records it in StdLayout, and returns the
    ''' missing header names separated by commas, or an empty string when all are found. Name and
    ''' issue must be in columns B and C. The first wavelength group is three adjacent columns: a
    ''' header with 1, then one with 1 and Loss, then one with Max and Loss.
    ''' </summary>
    Private Function CheckInStdHeadersNoXML(ByVal ws As Worksheet, ByVal iHeadRow As Integer) As String
        Dim Wavelength1 As Integer
        Dim sError As String = ""
        CheckInStdHeadersNoXML = sError
        Try
            Dim LossPerKm1 As Integer
            Dim MaxLoss1 As Integer
            Dim clm As Integer

            '-------check all info is correct start------ ( compulsory headers only)
            StdLayout.StandardName = CheckColumn(ws, 2, 2, "Standard", "", "")
            If StdLayout.StandardName = 0 Then sError = sError & "Standard Name, "
            StdLayout.IssueNo = CheckColumn(ws, 3, 3, "Issue", "", "")
            If StdLayout.IssueNo = 0 Then sError = sError & "Issue No, "

            ' Each pass takes the first header containing 1 in a seven-column window. An earlier
            ' header that contains 1 but is not followed by the two loss columns is passed over as
            ' the start moves one column right, up to a start of 30.
            For Wavelength1 = 5 To 30 'Start checking Wavelength within 30
                LossPerKm1 = 0
                MaxLoss1 = 0
                clm = CheckColumn(ws, Wavelength1, (Wavelength1 + 6), "1", "", "")

                If clm > 0 Then
                    LossPerKm1 = CheckColumn(ws, clm + 1, clm + 1, "1", "Loss", "")
                End If

                If LossPerKm1 > 0 Then
                    MaxLoss1 = CheckColumn(ws, clm + 2, clm + 2, "Max", "Loss", "")
                End If

                If clm > 0 And LossPerKm1 > 0 And MaxLoss1 > 0 Then
                    StdLayout.Wavelength1 = clm
                    StdLayout.LossPerKm1 = LossPerKm1
                    StdLayout.MaxLoss1 = MaxLoss1
                    Exit For 'end loop if records found
                End If
            Next

            ' Without a complete first group there is no anchor column, so the remaining checks
            ' are skipped and only this entry is reported.
            If MaxLoss1 <= 0 Then ' end if no records found
                sError = sError & "Wavelength data, "
                Exit Try
            End If

            'Continue checking if records are correct.
            If StdLayout.Wavelength1 = 0 Then sError = sError & "Lambda1, "
            If StdLayout.LossPerKm1 = 0 Then sError = sError & "Lambda1 Loss, "
            If StdLayout.MaxLoss1 = 0 Then sError = sError & "Max Loss 1, "
            ' Groups 2 to 4 must follow the first at fixed offsets: with clm at 10, group 2 sits
            ' in 13 to 15, group 3 in 16 to 18 and group 4 in 19 to 21.
            StdLayout.Wavelength2 = CheckColumn(ws, clm + 3, clm + 3, "2", "", "")
            If StdLayout.Wavelength2 = 0 Then sError = sError & "Lambda2, "
            StdLayout.LossPerKm2 = CheckColumn(ws, clm + 4, clm + 4, "2", "Loss", "")
            If StdLayout.LossPerKm2 = 0 Then sError = sError & "Lambda2 Loss, "
            StdLayout.MaxLoss2 = CheckColumn(ws, clm + 5, clm + 5, "Max", "Loss", "2")
            If StdLayout.MaxLoss2 = 0 Then sError = sError & "Max Loss 2, "

            StdLayout.Wavelength3 = CheckColumn(ws, clm + 6, clm + 6, "3", "", "")
            If StdLayout.Wavelength3 = 0 Then sError = sError & "Lambda3, "
            StdLayout.LossPerKm3 = CheckColumn(ws, clm + 7, clm + 7, "3", "Loss", "")
            If StdLayout.LossPerKm3 = 0 Then sError = sError & "Lambda3 Loss, "
            StdLayout.MaxLoss3 = CheckColumn(ws, clm + 8, clm + 8, "Max", "Loss", "3")
            If StdLayout.MaxLoss3 = 0 Then sError = sError & "Max Loss 3, "

            StdLayout.Wavelength4 = CheckColumn(ws, clm + 9, clm + 9, "4", "", "")
            If StdLayout.Wavelength4 = 0 Then sError = sError & "Lambda4, "
            StdLayout.LossPerKm4 = CheckColumn(ws, clm + 10, clm + 10, "4", "Loss", "")
            If StdLayout.LossPerKm4 = 0 Then sError = sError & "Lambda4 Loss, "
            StdLayout.MaxLoss4 = CheckColumn(ws, clm + 11, clm + 11, "Max", "Loss", "4")
            If StdLayout.MaxLoss4 = 0 Then sError = sError & "Max Loss 4, "

            ' The remaining fields may come in any order, but only in columns 4 to clm - 1,
            ' between the issue column and the first wavelength group.
            StdLayout.AvePassFailIL = CheckColumn(ws, 4, clm - 1, "Pass", "Insertion", "Loss")
            If StdLayout.AvePassFailIL = 0 Then sError = sError & "Pass Fail Insertion Loss, "
            StdLayout.AllowedRefConfig = CheckColumn(ws, 4, clm - 1, "Allowed", "Reference", "Config")
            If StdLayout.AllowedRefConfig = 0 Then sError = sError & "Allowed Reference Config, "
            StdLayout.ReferenceLoss = CheckColumn(ws, 4, clm - 1, "Reference", "Loss", "")
            If StdLayout.ReferenceLoss = 0 Then sError = sError & "Reference Loss, "
            StdLayout.ConnectorLoss1 = CheckColumn(ws, 4, clm - 1, "Connector", "1", "Loss")
            If StdLayout.ConnectorLoss1 = 0 Then sError = sError & "Connector 1-2 Loss, "
            ' The header must contain the text Embeded as written here, since matching is by
            ' substring.
            StdLayout.ConnectorLossOther = CheckColumn(ws, 4, clm - 1, "Embeded", "Connector", "Loss")
            If StdLayout.ConnectorLossOther = 0 Then sError = sError & "Connector Other Loss, "
            StdLayout.SpliceLoss = CheckColumn(ws, 4, clm - 1, "Splice", "Loss", "")
            If StdLayout.SpliceLoss = 0 Then sError = sError & "Splice Loss, "
            StdLayout.ORLLoss = CheckColumn(ws, 4, clm - 1, "ORL", "", "")
            If StdLayout.ORLLoss = 0 Then sError = sError & "ORL, "
            StdLayout.Uncertainty = CheckColumn(ws, 4, clm - 1, "Uncertainty", "Allowance", "")
            If StdLayout.Uncertainty = 0 Then sError = sError & "Uncertainty Allowance, "
            StdLayout.Maxlength = CheckColumn(ws, 4, clm - 1, "Max", "Length", "")
            If StdLayout.Maxlength = 0 Then sError = sError & "Max Length, "
            StdLayout.PropagationDelay = CheckColumn(ws, 4, clm - 1, "Prop", "Delay", "")
            If StdLayout.PropagationDelay = 0 Then sError = sError & "Prop Delay, "

        Catch ex As Exception
            ' An exception keeps the list built so far behind a prefix, and the Finally returns it
            ' in both cases; the caller treats any non-empty result as a failed sheet.
            sError = "CheckStdColumns Exception:  " & sError
        Finally
            CheckInStdHeadersNoXML = sError
        End Try
    End Function
#End Region

#Region "KitsApp"
    ''' <summary>
    ''' Picks the length-unit label from Excel's measurement system: LengthUnit3 or LengthUnit1 when
    ''' metric, LengthUnit4 or LengthUnit2 otherwise, the first of each pair when bKUnit is True.
    ''' "Meter" is returned if the lookup throws before assigning.
    ''' </summary>
    Public Function FibreLengthText(ByVal bKUnit As Boolean) As String
        FibreLengthText = "Meter"
        Try
            If KitsApplication.International(XlApplicationInternational.xlMetricSystemCode) Then
                If bKUnit Then
                    FibreLengthText = KITSMsg.GetString("LengthUnit3.Text")
                Else
                    FibreLengthText = KITSMsg.GetString("LengthUnit1.Text")
                End If
            Else
                If bKUnit Then
                    FibreLengthText = KITSMsg.GetString("LengthUnit4.Text")
                Else
                    FibreLengthText = KITSMsg.GetString("LengthUnit2.Text")
                End If
            End If
        Catch ex As Exception
            GerrorMessenger(ModNum, 10, ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Converts a length in the unit named by sLengthUnit into the matching unit of Excel's
    ''' measurement system, keeping large units large and small units small. When metric, miles
    ''' become kilometres and any unrecognised unit is treated as feet and becomes metres; otherwise
    ''' kilometres become miles and metres become feet. For example, 2 in LengthUnit4 gives 3.218688
    ''' when metric, and 100 in LengthUnit1 gives 328.084 otherwise.
    ''' </summary>
    Public Function FibreLengthValue(ByVal dLengthValue As Double, ByVal sLengthUnit As String) As Double
        If KitsApplication.International(XlApplicationInternational.xlMetricSystemCode) Then
            '1km = 0.621 mile
            If sLengthUnit = KITSMsg.GetString("LengthUnit3.Text") Then
                FibreLengthValue = dLengthValue
            ElseIf sLengthUnit = KITSMsg.GetString("LengthUnit4.Text") Then
                FibreLengthValue = dLengthValue * 1.609344
            ElseIf sLengthUnit = KITSMsg.GetString("LengthUnit1.Text") Then
                FibreLengthValue = dLengthValue
            Else
                ' Any unit other than the three named above is taken as feet.
                FibreLengthValue = dLengthValue * 0.3048
            End If
        Else
            '1 mile = 1.609 km
            If sLengthUnit = KITSMsg.GetString("LengthUnit3.Text") Then
                FibreLengthValue = dLengthValue * 0.62137
            ElseIf sLengthUnit = KITSMsg.GetString("LengthUnit4.Text") Then
                FibreLengthValue = dLengthValue
            ElseIf sLengthUnit = KITSMsg.GetString("LengthUnit1.Text") Then
                FibreLengthValue = dLengthValue * 3.28084
            Else
                ' An unrecognised unit is again taken as feet, which needs no conversion here.
                FibreLengthValue = dLengthValue
            End If
        End If
    End Function

    ''' <summary>
    ''' Takes a value in kilometres and returns it in the unit named by sLengthUnit: 1.5 gives 1500
    ''' for LengthUnit1, and 4921.26 for any unit not matching the first three.
    ''' </summary>
    Public Function MeasureInKm__(ByVal dValue As Double, ByVal sLengthUnit As String) As Double
        If sLengthUnit = KITSMsg.GetString("LengthUnit3.Text") Then
            'kilometer
            MeasureInKm__ = dValue
        ElseIf sLengthUnit = KITSMsg.GetString("LengthUnit4.Text") Then
            'kilometer to mile
            MeasureInKm__ = dValue * 0.62137
        ElseIf sLengthUnit = KITSMsg.GetString("LengthUnit1.Text") Then
            'km to meter
            MeasureInKm__ = dValue * 1000
        Else
            'km to feet
            MeasureInKm__ = dValue * 3280.84
        End If
    End Function

    ''' <summary>
    ''' Stores sValue as a string value named sKey under the program's key in
    ''' HKEY_CURRENT_USER\Software, creating the key when it cannot be opened. The handle is closed
    ''' before Registry.SetValue writes by full path, and every error is swallowed, so a failed save
    ''' is silent.
    ''' </summary>
    Public Sub SaveKITSEnvKey(ByVal sKey As String, ByVal sValue As String)
        Try
            Dim RegKey As Microsoft.Win32.RegistryKey
            RegKey = My.Computer.Registry.CurrentUser.OpenSubKey("Software\Contoso", True)
            If RegKey Is Nothing Then
                Dim sPath As String = "Software\Contoso"
                RegKey = My.Computer.Registry.CurrentUser.CreateSubKey(sPath)
            End If
            If RegKey IsNot Nothing Then RegKey.Close()
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\Contoso", sKey, sValue)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Reads sKey from the same registry key. Registry.GetValue returns Nothing for a missing key
    ''' or value, so ToString throws. The handler then returns an empty string and writes SET_TRUE
    ''' under that name, so the next read of a setting that was absent yields "TRUE".
    ''' </summary>
    Public Function GetKITSEnvTag(ByVal sKey As String) As String
        Try
            GetKITSEnvTag = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\Contoso", sKey, Nothing).ToString
        Catch ex As Exception
            GetKITSEnvTag = ""
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\Contoso", sKey, SET_TRUE)
        End Try
    End Function

#End Region

End Module

End Namespace
