' Holds the add-in's shared state and helpers: product and path settings, file-name and menu
' constants, the host Excel application and workbook, and small parsers for cell addresses and
' whitespace-separated text fields. Its main job is loading loss-test standards into one array
' from two workbooks. The internal file is read first, starting at index 0, and the user file is
' appended after it. Each workbook is read through an XML map when one is found; otherwise its
' headings are located and recorded in the module-level StdLayout, which then drives the row
' reads. KitsApplication must be assigned before loading, and SetProductInfo must run before the
' web and manual openers, because they read the fields it sets.
Imports System.Security
Imports System.Security.Permissions
Imports System.IO
Imports LorraTra
Imports Microsoft.Office.Interop.Excel
Imports System.Runtime.InteropServices

Namespace SelvaRo
Partial Module General
    ''' <summary>
    ''' Passed as the first argument of every GerrorMessenger call here, with a separate number at
    ''' each call site (2 to 7), so a report can be traced to the place that raised it.
    ''' </summary>
    Const ModNum As Integer = 55
    ''' <summary>
    ''' Starts with a fixed value but is replaced by the localized company name when SetProductInfo
    ''' runs.
    ''' </summary>
    Public TOOLBAR_NAME As String = "Northbeam"
    Public m_CompanyName As String
    Public m_MainMenuName As String
    Public m_WebUrl As String
    ''' <summary>
    ''' Set by SetAppDirInfo to the folder of the assembly that defines LiveData; stays Nothing if
    ''' that lookup yields no path.
    ''' </summary>
    Public m_AppDirectory As String
    Public m_LogoFile As String
    Public m_StandardFile As String
    Public m_ProgName As String
    Public m_HelpFile As String
    Public m_PID As String
    Public m_ReleaseVersion As String
    Public m_LicenseNo As String
    Public Const KITSHIDDEN As String = "Hidden"
    Public Const KITSFORMULAE As String = "Formulae"
    Public Const KITSBLANKFILE As String = "KITSBLANK"
    Public Const KITSSTYLEFILE As String = "KitsXls.xls"
    Public Const KITSXSDFILE As String = "KitsXml40.xsd"
    Public Const KITSINTSTANDARD As String = "Int-LossTest-Standards.xls"
    Public Const KITSUSERSTANDARD As String = "User-LossTest-Standards.xls"
    Public Const KITS410FOLDER As String = "Northbeam\KITS4\"
    Public Const KITSVERSION As String = "4.10"
    'New Report Menu Item
    Public Const KITSLOSSTESTING As String = "Loss Testing"
    Public Const KITSLIVEDATA As String = "Live Data"
    Public Const KITSMETERREADING As String = "Meter Reading"
    Public Const KITSDATALOGGING As String = "Data Logging"
    Public Const KITSLABELPRINTING As String = "Label Printing"
    Public Const KITSMETERDUMP As String = "Meter Dump"
    Public Const KITSNEWREPORT As String = "New Report"

    Public Const MAXVARS As Integer = 4000

    Public Const DefaultDataCellColor As Long = -4105
    ''' <summary>
    ''' Distinct integer codes for the save formats, numbered 0 through 4; callers compare against
    ''' these values, so they must stay unique.
    ''' </summary>
    Public Const SAVE_FORMAT_EXCEL97 As Integer = 0
    Public Const SAVE_FORMAT_TEXT As Integer = 1
    Public Const SAVE_FORMAT_EXCEL40 As Integer = 2
    Public Const SAVE_FORMAT_CSV As Integer = 3
    Public Const SAVE_FORMAT_KILOG As Integer = 4

    Public Const OfflineNumOfWavelen As Integer = 2
    Public Const OffLineLambda1 As Integer = 1310
    Public Const OffLineLambda2 As Integer = 1550

    Public Const LTDefaultWL1 As Integer = 0
    Public Const LTDefaultWL2 As Integer = 1
    Public Const LTDefaultRows As Integer = 1

    Public Const AutotestWaitTime As Integer = 10
    Public Const MaxNewReport As Integer = 6

    ''' <summary>
    ''' Numbered from 1 to 10 with no gaps, so SpelllingCnt below equals both the highest value and
    ''' the member count; change the two together.
    ''' </summary>
    Public Enum SpellRow As Integer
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
    Public Const SpelllingCnt As Integer = 10

    'Name for OnDoubleClick() interface
    Public Const UPDATESHEETONCONNECT As String = "UpDateSheetOnConnect"

    Public Const SET_TRUE As String = "TRUE"
    Public Const SET_FALSE As String = "FALSE"

    Public m_LD_Data_Changed As Boolean
    Public m_HC_Data_Changed As Boolean
    Public m_WB_Data_Changed As Boolean

    ''' <summary>
    ''' Column layout of a standards sheet that has no XML map. CheckInStdHeadersNoXML fills it,
    ''' CheckColumn reads its HeadRow, and LoadLTStandardsNoXML uses the columns to read rows. Every
    ''' such load overwrites it.
    ''' </summary>
    Private StdLayout As LorraTra.StdLayoutData

    ''' <summary>
    ''' Zero-based, so the members run from 0 (PowerA) to 5 (ORLB) in declaration order.
    ''' </summary>
    Public Enum TestCol As Integer
        PowerA = 0
        PowerB
        RefA
        RefB
        ORLA
        ORLB
    End Enum

    Private ReportSeqNo As Long

    Private m_wbk As Microsoft.Office.Interop.Excel.Workbook
    ''' <summary>
    ''' Workbook used by OnGotoWeb and OnHtmlManual to follow hyperlinks; it must be assigned before
    ''' either is called.
    ''' </summary>
    Public Property KitsWorkbook() As Microsoft.Office.Interop.Excel.Workbook
        Get
            KitsWorkbook = m_wbk
        End Get
        Set(ByVal Value As Microsoft.Office.Interop.Excel.Workbook)
            m_wbk = Value
        End Set
    End Property

    Private m_app As Microsoft.Office.Interop.Excel.Application
    ''' <summary>
    ''' Excel instance that LoadLTStandards uses to open the standards workbooks; it must be
    ''' assigned before loading.
    ''' </summary>
    Public Property KitsApplication() As Microsoft.Office.Interop.Excel.Application
        Get
            KitsApplication = m_app
        End Get
        Set(ByVal Value As Microsoft.Office.Interop.Excel.Application)
            m_app = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads the location of the assembly that defines LiveData and stores its folder in
    ''' m_AppDirectory.
    ''' </summary>
    Public Sub SetAppDirInfo()
        Dim filePathName As String = Nothing
        ' Asserts path-discovery rights for all files only around the Location read. RevertAssert
        ' in the Finally removes the assertion even if the read throws, so it does not last beyond
        ' this lookup.
        Dim perm As New FileIOPermission(PermissionState.None)
        perm.AllFiles = FileIOPermissionAccess.PathDiscovery
        perm.Assert()

        Try
            filePathName = GetType(LiveData).Assembly.Location
        Finally
            CodeAccessPermission.RevertAssert()
        End Try

        ' Strip away the file name to get the directory
        If Not filePathName Is Nothing Then
            m_AppDirectory = System.IO.Path.GetDirectoryName(filePathName)
        End If
    End Sub

    ''' <summary>
    ''' Loads company name, menu name and web address from the localized string table and sets fixed
    ''' program-identity values. OnGotoWeb depends on m_WebUrl, and the manual openers depend on
    ''' m_HelpFile, both set here.
    ''' </summary>
    Public Sub SetProductInfo()
        m_CompanyName = KITSMsg.GetString("Company_Name.Text")
        m_MainMenuName = KITSMsg.GetString("Company_Menu.Text")
        m_WebUrl = KITSMsg.GetString("Company_URL.Text")
        TOOLBAR_NAME = m_CompanyName

        m_HelpFile = "UserGuide"
        m_ProgName = "KITS"   ' This versions program name
        ' Ends with a trailing space, so text joined after it needs no separator.
        m_PID = m_ProgName & " " ' This versions copyright name
        m_ReleaseVersion = "ReleaseType"
        m_LicenseNo = "1"

    End Sub

    ''' <summary>
    ''' Returns True when objRange is Nothing, when its Value turns into an empty string, or when
    ''' that conversion raises InvalidCastException. Any other exception reaches the caller.
    ''' objRange is late-bound, so Row, Column and Value are resolved at run time.
    ''' </summary>
    Public Function IsBlank(ByVal objRange As Object) As Boolean
        Dim sItem As String
        Dim sColumn As String
        sItem = ""
        sColumn = "" 'Column name
        IsBlank = True
        If objRange Is Nothing Then
        Else
            Try
                sItem = objRange.Row
                sColumn = objRange.Column
                If CStr(objRange.Value) = "" Then Exit Function
            Catch ex As InvalidCastException
                Exit Function
            End Try
            IsBlank = False
        End If

    End Function

    ''' <summary>
    ''' Writes dval as a date only into an empty cell, so an existing value is never replaced. If
    ''' dval cannot become a date, the InvalidCastException is reported through GerrorMessenger
    ''' under code 2 and the cell stays empty.
    ''' </summary>
    Public Sub FillIfBlank(ByVal objRange As Object, ByVal dval As Object)
        Dim blah As InvalidCastException
        Try
            If IsBlank(objRange) Then objRange.Value = CDate(dval)
        Catch blah
            GerrorMessenger(ModNum, 2, blah.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Divides natural logarithms to get base 10; for example, x = 100 gives 4.605 / 2.303 = 2.
    ''' Zero gives negative infinity and negative input gives NaN, following Math.Log.
    ''' </summary>
    Public Function Log10(ByVal x As Double) As Double
        Log10 = Math.Log(x) / Math.Log(10)
    End Function
    ''' <summary>
    ''' Decodes TestDirections as two decimal digits. The units digit governs directions 1 and 2,
    ''' and the tens digit governs directions 3 and 4. A digit of 3 enables both directions of its
    ''' pair, and a units digit of 0 also enables both. Example: 23 has units 3, read as 0, so
    ''' directions 1 and 2 are True; tens 2 makes direction 4 True and direction 3 False. Any other
    ''' Direction value returns False.
    ''' </summary>
    Public Function IsDirection(ByVal Direction As Integer, ByVal TestDirections As Integer) As Boolean
        Dim Dirn As Integer
        Dirn = TestDirections Mod 10
        IsDirection = False
        If Dirn = 3 Then Dirn = 0
        Select Case Direction
            Case 1
                If Dirn <= 1 Then IsDirection = True
            Case 2
                If Dirn = 0 Or Dirn = 2 Then IsDirection = True
            Case 3
                If (TestDirections \ 10) = 1 Or (TestDirections \ 10) = 3 Then IsDirection = True
            Case 4
                If (TestDirections \ 10) = 2 Or (TestDirections \ 10) = 3 Then IsDirection = True
        End Select
    End Function

    ''' <summary>
    ''' Builds an A1-style reference from a 1-based column and a row, allowing at most two letters.
    ''' Column 28: Test1 = 27 \ 26 = 1 and Test2 = 27 Mod 26 + 1 = 2, giving "AB" &amp; RowNo.
    ''' Column 26 gives "Z". Only columns 1 through 702 (A to ZZ) map to letters.
    ''' </summary>
    Public Function MakeCell(ByVal ColNo As Integer, ByVal RowNo As Integer) As String
        Dim Test1 As Integer
        Dim Test2 As Integer
        Test1 = (ColNo - 1) \ 26
        Test2 = (ColNo - 1) Mod 26 + 1
        If Test1 > 0 Then
            MakeCell = Chr(Asc("A") + Test1 - 1) & Chr(Asc("A") + Test2 - 1) & RowNo
        Else
            MakeCell = Chr(Asc("A") + Test2 - 1) & RowNo
        End If
    End Function

    ''' <summary>
    ''' Returns the part of a range address before its first colon; for example, "$A$1:$C$5" gives
    ''' "$A$1". With no colon the whole string comes back, and an empty string returns "". Position
    ''' 1 is tested separately, so the loop starts at 2.
    ''' </summary>
    Public Function FirstCellAddress(ByVal strAddress As String) As String
        If Left$(strAddress, 1) = ":" Then
            MsgBox("FirstCellAddress received an invalid address " & strAddress, MsgBoxStyle.Exclamation)
            FirstCellAddress = ""
        Else
            Dim i As Integer
            For i = 2 To Len(strAddress)
                If Right(Left(strAddress, i), 1) = ":" Then
                    FirstCellAddress = Left(strAddress, i - 1)
                    Exit Function
                End If
            Next
            FirstCellAddress = strAddress
        End If
    End Function

    ''' <summary>
    ''' Removes the first "$" at or after position 2, which turns an absolute cell address into a
    ''' column-absolute, row-relative one. For example, "$B$7" finds pos = 3 and gives "$B" &amp;
    ''' "7" = "$B7". The address must contain a "$" after its first character.
    ''' </summary>
    Public Function FilterRow(ByVal oAddr As Object) As String
        Dim sAddr As String
        Dim pos As Integer
        sAddr = oAddr
        pos = InStr(2, sAddr, "$")
        FilterRow = Left(sAddr, pos - 1) & Right(sAddr, Len(sAddr) - pos)
    End Function

    ''' <summary>
    ''' Returns 0 when the cell value is not a Double, and Nothing falls here through the caught
    ''' NullReferenceException. When it is a Double, the user is asked; Yes returns 1 and No returns
    ''' 2. The test uses the runtime type name, so a number stored as text returns 0 without a
    ''' prompt.
    ''' </summary>
    Public Function AskOverwrite(ByVal varValue As Object) As Integer
        Try
            If varValue.GetType().Name = "Double" Then
                If MsgBox(KITSMsg.GetString("LossTestOverwrite1.Text"), MsgBoxStyle.YesNo, _
                KITSMsg.GetString("LossTestOverwrite2.Text")) = MsgBoxResult.Yes Then
                    AskOverwrite = 1
                Else
                    AskOverwrite = 2
                End If
            Else
                AskOverwrite = 0
            End If
        Catch ex As System.NullReferenceException
            AskOverwrite = 0
        End Try
    End Function

    ''' <summary>
    ''' Uses the same test as AskOverwrite but without a prompt: True only for a Double value, and
    ''' False for any other type or for Nothing.
    ''' </summary>
    Public Function AskDataExists(ByVal varValue As Object) As Boolean
        Try
            If varValue.GetType().Name = "Double" Then
                AskDataExists = True
            Else
                AskDataExists = False
            End If
        Catch ex As System.NullReferenceException
            AskDataExists = False
        End Try
    End Function

    ''' <summary>
    ''' Expects text wrapped in double quotes, such as "Wavelength = 1310". It strips the quotes,
    ''' splits at the first "=", and returns the trimmed key when bToken is True or the trimmed
    ''' value otherwise. In the example that is "Wavelength" or "1310". Text that is not quoted, has
    ''' no "=", or has "=" as its first or last character returns "". A lone quote character makes
    ''' Mid fail; that error is swallowed and "" is returned.
    ''' </summary>
    Public Function LogDataToken(ByVal bToken As Boolean, ByVal sItem As String) As String
        Dim iTest As Integer
        Dim sStr As String
        Dim sToken As String
        sStr = ""
        sToken = ""
        Try
            If Left$(sItem, 1) = """" And Right$(sItem, 1) = """" Then sStr = Mid(sItem, 2, Len(sItem) - 2)
            iTest = InStr(sStr, "=")
            If iTest > 1 And iTest < Len(sStr) Then
                If bToken Then
                    sToken = Trim(Left(sStr, iTest - 1))
                Else
                    sToken = Trim(Right(sStr, Len(sStr) - iTest))
                End If
            End If
        Catch ex As Exception
        End Try
        LogDataToken = sToken
    End Function

    ''' <summary>
    ''' Reads and consumes one line from the open file number iFile, whether or not it matches. Only
    ''' when sTag appears in the line is its value part returned: as a string for iType 1, or as a
    ''' Double for iType 2 when the value is numeric. All other cases return "", so callers get
    ''' either a String or a Double. A read error, including reading past the end of the file, is
    ''' reported under code 3 with the line text.
    ''' </summary>
    Public Function CheckinLine(ByVal iFile As Integer, ByVal sTag As String, ByVal iType As Integer) As Object
        Dim sItem As String
        Dim oToken As String
        sItem = ""
        CheckinLine = ""
        Try
            sItem = LineInput(iFile)
            If InStr(sItem, sTag) > 0 Then
                oToken = LogDataToken(False, sItem)
                Select Case iType
                    Case 1 'string data
                        CheckinLine = oToken
                    Case 2 'numeric
                        If IsNumeric(oToken) Then
                            CheckinLine = CDbl(oToken)
                        End If
                End Select
            End If
        Catch ex As Exception
            GerrorMessenger(ModNum, 3, ex.Message & vbLf & vbLf & sItem)
        End Try
    End Function

    ''' <summary>
    ''' Counts runs of characters that are neither space nor tab. For example, "a  b" &amp; vbTab
    ''' &amp; "c" gives 3. An empty string or one of spaces only returns 0 early, and a tab-only
    ''' string also ends with 0 because no run starts.
    ''' </summary>
    Public Function NumOfFields(ByVal sStr As String) As Integer
        Dim size As Integer
        Dim i As Integer
        Dim prevI As Boolean
        Dim bNow As Boolean

        If Len(Trim(sStr)) = 0 Then
            NumOfFields = 0
        Else
            size = 0
            prevI = True
            ' Each step passes the string from character i onward, because isBlankChr tests only
            ' the first character of its argument.
            For i = 1 To Len(sStr)
                bNow = isBlankChr(Right(sStr, Len(sStr) - i + 1))
                If prevI And Not bNow Then
                    size = size + 1
                    prevI = False
                ElseIf bNow Then
                    prevI = True
                End If
            Next i
            NumOfFields = size
        End If
    End Function

    ''' <summary>
    ''' Looks only at the first character and treats a space or tab as blank; an empty string is not
    ''' blank.
    ''' </summary>
    Function isBlankChr(ByVal sStr As String) As Boolean
        If Left(sStr, 1) = vbTab Then
            isBlankChr = True
        ElseIf Left(sStr, 1) = " " Then
            isBlankChr = True
        Else
            isBlankChr = False
        End If
    End Function

    ''' <summary>
    ''' Returns the 1-based ith field, using the same blank rules as NumOfFields, or "" when ith is
    ''' below 1, beyond the field count, or the string is blank. At a field's start, prev holds the
    ''' rest of the string, and the inner loop cuts it at the next blank. For GetField("  ab cd",
    ''' 1), prev = "ab cd" is cut at position 3, giving "ab". For field 2, prev = "cd" has no blank,
    ''' so iCnt ends at Len + 1 = 3 and the whole remainder is returned.
    ''' </summary>
    Public Function GetField(ByVal sStr As String, ByVal ith As Integer) As String
        Dim final As Integer
        Dim i As Integer
        Dim iCnt As Integer
        Dim prev As String
        Dim bNow As Boolean
        Dim retStr As String
        retStr = ""
        If Len(Trim(sStr)) <> 0 Then
            final = 0
            ' Starting with a blank means a non-blank first character opens field 1. After that,
            ' prev only has to tell whether the previous character was blank.
            prev = " "
            For i = 1 To Len(sStr)
                bNow = isBlankChr(Right(sStr, Len(sStr) - i + 1))
                If isBlankChr(prev) And Not bNow Then
                    final = final + 1
                    prev = Right(sStr, Len(sStr) - i + 1)
                    If final = ith Then
                        For iCnt = 2 To Len(prev)
                            If isBlankChr(Right(prev, Len(prev) - iCnt + 1)) Then
                                retStr = Left(prev, iCnt - 1)
                                Exit For
                            End If
                        Next iCnt
                        ' Reaching Len(prev) + 1 means no blank followed, so the field runs to the
                        ' end of the string; this also covers a one-character remainder, where the
                        ' loop never runs.
                        If iCnt = Len(prev) + 1 Then retStr = prev
                        Exit For
                    End If
                ElseIf bNow Then
                    prev = " "
                End If
            Next i
        End If
        GetField = retStr
    End Function

    Public Sub OnSetupMeterPort()
        ThisWorkbook.m_uimanager.DoMeterPort()
    End Sub

    ''' <summary>
    ''' Shows the about form without waiting for it to close. The theming scope is created before
    ''' Show and disposed in the Finally, so it covers only the creation and first painting of the
    ''' form. Exceptions raised while showing are caught and ignored.
    ''' </summary>
    Public Sub OnAboutKITS()
        Dim enableThemes As EnableThemingInScope
        'make frmAbout a Form object so that we can initialize variables, unload
        Dim frmAbout As LorraTra.frmAbout
        frmAbout = New LorraTra.frmAbout
        'initialized with no value
        enableThemes = Nothing
        Try
            enableThemes = New EnableThemingInScope(True)
            frmAbout.Show()
            ' Lets pending window messages run so the form paints before the theming scope is
            ' disposed.
            System.Windows.Forms.Application.DoEvents()  'allow form to show
        Catch exp As Exception
        Finally
            'release ref...
            frmAbout = Nothing
            If enableThemes IsNot Nothing Then
                enableThemes.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Opens the localized web address from SetProductInfo through Excel's hyperlink handling on
    ''' KitsWorkbook.
    ''' </summary>
    Public Sub OnGotoWeb()
        KitsWorkbook.FollowHyperlink(m_WebUrl)
    End Sub

    Public Sub OnUserManual()
        OnWordManual()
    End Sub

    ''' <summary>
    ''' Starts Word through late-bound COM automation, opens the user guide document built from
    ''' KITSAppDocPath and m_HelpFile, turns off revision display, and then makes Word visible.
    ''' </summary>
    Public Sub OnWordManual()
        Dim myComObject As Object
        myComObject = CreateObject("word.application")
        myComObject.documents.Open(KITSAppDocPath & m_HelpFile & ".doc")
        myComObject.activedocument.showrevisions = False
        myComObject.Visible = True
    End Sub

    ''' <summary>
    ''' Opens the HTML form of the same guide through KitsWorkbook's hyperlink handling.
    ''' </summary>
    Public Sub OnHtmlManual()
        KitsWorkbook.FollowHyperlink(KITSAppDocPath & m_HelpFile & ".htm")
    End Sub

    ''' <summary>
    ''' Loads the internal standards workbook first, from index 0, and then appends the user
    ''' workbook. iStandardCnt1 receives the internal count and iStandardCnt2 the combined count.
    ''' Only the internal phase decides the result: if it cannot open or yields no standards, the
    ''' function returns False at once. A missing or empty user file leaves iStandardCnt2 equal to
    ''' iStandardCnt1 and still returns True. Both workbooks are opened read-only and closed without
    ''' saving in the Finally blocks, and bOpenKitsTemplate is raised only while a workbook is open.
    ''' </summary>
    Public Function LoadLTStandards(ByRef aStandardSet() As LTStandards, _
                                        ByRef iStandardCnt1 As Integer, ByRef iStandardCnt2 As Integer) As Boolean
        Dim i As Integer
        Dim iStdCnt As Integer
        Dim bLoadOK As Boolean
        Dim sNameSpace As String
        Dim rLsInt As Microsoft.Office.Interop.Excel.Range
        Dim StdCellName As String
        Dim wbInt As Microsoft.Office.Interop.Excel.Workbook = Nothing
        Dim wsXML As Microsoft.Office.Interop.Excel.Worksheet = Nothing

        StdCellName = ""
        sNameSpace = ""
        bLoadOK = False
        Try
            Dim ex As Exception
            ThisWorkbook.bOpenKitsTemplate = True
            Try
                ' The third argument opens the file read-only; an open failure leaves wbInt
                ' Nothing, which is handled just below.
                wbInt = KitsApplication.Workbooks.Open(ThisWorkbook.sIntStandardFile, , True)
            Catch ex
                StdCellName = ex.Message
            End Try
            If wbInt Is Nothing Then
                MsgBox(KITSMsg.GetString("UIManagerMsg11.Text") & ThisWorkbook.sIntStandardFile, MsgBoxStyle.Exclamation)
                Exit Function
            End If
            Try
                ' Searches each sheet for the XML map element Num under the standards root, where
                ' "_x0020_" is the XML escape for a space in an element name. The first sheet
                ' whose query returns a range is used. Any error in the search is ignored and
                ' leaves wsXML Nothing, which selects the heading-scan path.
                sNameSpace = "/KITS_x0020_Standards/"
                For i = 1 To wbInt.Worksheets.Count
                    rLsInt = wbInt.Worksheets(i).XmlMapQuery(sNameSpace & "Num")
                    If Not rLsInt Is Nothing Then
                        wsXML = wbInt.Worksheets(i)
                        Exit For
                    End If
                Next i
            Catch blx As Exception
            End Try
            If Not wsXML Is Nothing Then
                ' The internal file's entries start at index 0 of aStandardSet.
                iStdCnt = LoadLTStandardsXML(wsXML, 1, sNameSpace, aStandardSet, 0, ThisWorkbook.sIntStandardFile)
            Else
                iStdCnt = LoadLTStandardsNoXML(wbInt, 1, aStandardSet, 0, ThisWorkbook.sIntStandardFile)
            End If
            If iStdCnt > 0 Then
                ' Both counts are set here, so a missing or empty user file leaves iStandardCnt2
                ' matching the internal count.
                iStandardCnt1 = iStdCnt
                iStandardCnt2 = iStdCnt
                bLoadOK = True
            Else
                Exit Function
            End If
        Catch exN As Exception
            GerrorMessenger(ModNum, 4, exN.Message & vbLf & vbLf & KITSMsg.GetString("UIManagerMsg5.Text") & _
            ThisWorkbook.sIntStandardFile & vbLf)
            Exit Function
        Finally
            If wbInt IsNot Nothing Then
                wbInt.Close(False)
            End If
            ' Resetting wsXML here is required: otherwise the user-file phase would start with the
            ' internal workbook's sheet still selected.
            wsXML = Nothing
            wbInt = Nothing
            ThisWorkbook.bOpenKitsTemplate = False

        End Try
        Try
            ThisWorkbook.bOpenKitsTemplate = True
            Dim ex As Exception
            Try
                ' The user file is optional, so an open failure is ignored here and reported below
                ' only as an information message.
                wbInt = KitsApplication.Workbooks.Open(ThisWorkbook.sUserStandardFile, , True)
            Catch ex

            End Try
            If wbInt Is Nothing Then
                MsgBox(KITSMsg.GetString("UIManagerMsg11.Text") & ThisWorkbook.sUserStandardFile & vbLf, MsgBoxStyle.Information, m_ProgName & " " & KITSMsg.GetString("WarningText.Text"))
                ' Leaves through the Finally with bLoadOK unchanged from the internal phase.
                Exit Try
            End If
            Try
                sNameSpace = "/KITS_x0020_Standards/"
                For i = 1 To wbInt.Worksheets.Count
                    rLsInt = wbInt.Worksheets(i).XmlMapQuery(sNameSpace & "Num")
                    If Not rLsInt Is Nothing Then
                        wsXML = wbInt.Worksheets(i)
                        Exit For
                    End If
                Next i
            Catch blx As Exception
            End Try
            If Not wsXML Is Nothing Then
                ' iStandardCnt1 is the base index, so user entries follow the internal ones in the
                ' same array.
                iStdCnt = LoadLTStandardsXML(wsXML, 2, sNameSpace, aStandardSet, iStandardCnt1, ThisWorkbook.sUserStandardFile)
            Else
                iStdCnt = LoadLTStandardsNoXML(wbInt, 2, aStandardSet, iStandardCnt1, ThisWorkbook.sUserStandardFile)
            End If
            If iStdCnt > 0 Then
                iStandardCnt2 = iStandardCnt1 + iStdCnt
            Else
                Exit Try

            End If
        Catch exN As Exception
            GerrorMessenger(ModNum, 5, exN.Message & vbLf & vbLf & KITSMsg.GetString("UIManagerMsg5.Text") & _
            ThisWorkbook.sUserStandardFile & vbLf)
        Finally
            If wbInt IsNot Nothing Then
                wbInt.Close(False)
            End If
            wsXML = Nothing
            wbInt = Nothing
            ThisWorkbook.bOpenKitsTemplate = False
        End Try
        LoadLTStandards = bLoadOK
    End Function

    ''' <summary>
    ''' The Num query returns the heading cell plus one cell per record. Two cells or fewer count as
    ''' no data, and a message is shown that is more severe for the internal file (iStd 1) than for
    ''' the user file. Otherwise the array is extended to upper bound iBaseCount + rStdCnt - 2,
    ''' keeping earlier entries. For example, base 0 with 5 cells gives indexes 0 to 3.
    ''' CheckInStdRecordXML then fills the records and its count is returned. Errors are reported
    ''' under code 6 and give 0.
    ''' </summary>
    Private Function LoadLTStandardsXML(ByVal ws As Microsoft.Office.Interop.Excel.Worksheet, ByVal iStd As Integer, _
                ByVal ns As String, ByRef aStandardSet() As LTStandards, ByVal iBaseCount As Integer, _
                ByVal sStdFile As String) As Integer
        Dim rCells As Microsoft.Office.Interop.Excel.Range
        Dim rStdCnt As Integer
        Dim iStandardCnt As Integer
        iStandardCnt = 0
        Try
            rCells = ws.XmlMapQuery(ns & "Num")
            rStdCnt = rCells.Count
            If rStdCnt <= 2 Then        'no data or heading only
                If iStd = 1 Then
                    MsgBox(KITSMsg.GetString("UIManagerMsg10.Text") & KITSMsg.GetString("UIManagerMsg7.Text"), MsgBoxStyle.Exclamation)
                Else
                    MsgBox(KITSMsg.GetString("UIManagerMsg10.Text") & KITSMsg.GetString("UIManagerMsg8.Text"), MsgBoxStyle.Information, m_ProgName & " " & KITSMsg.GetString("WarningText.Text"))
                End If
                Exit Try
            End If
            ReDim Preserve aStandardSet(iBaseCount + rStdCnt - 2)
            iStandardCnt = CheckInStdRecordXML(ws, aStandardSet, rStdCnt, iBaseCount, ns, sStdFile)
        Catch ex As Exception
            GerrorMessenger(ModNum, 6, ex.Message & vbLf & vbLf & KITSMsg.GetString("UIManagerMsg5.Text") & _
            sStdFile & vbLf)
        End Try
        LoadLTStandardsXML = iStandardCnt
    End Function

    ''' <summary>
    ''' Searches the first 200 rows of column A on each sheet for a heading containing "No", then
    ''' validates the headings through CheckInStdHeadersNoXML. A sheet with missing headings is left
    ''' and the next sheet is tried. On the first sheet that passes, the numeric rows below the
    ''' heading are counted and their Num values are stored. The remaining fields are then read row
    ''' by row through the StdLayout columns. The return value is the number of records, or 0 when
    ''' no sheet passed or fewer than two records were found.
    ''' </summary>
    Private Function LoadLTStandardsNoXML(ByVal wb As Microsoft.Office.Interop.Excel.Workbook, ByVal iStd As Integer, _
                ByRef aStandardSet() As LTStandards, ByVal iBaseCount As Integer, ByVal sStdFile As String) As Integer

        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim ws As Microsoft.Office.Interop.Excel.Worksheet = Nothing
        Dim sItem As String
        Dim iStdCnt As Integer
        Dim sHdr As String
        sHdr = ""
        LoadLTStandardsNoXML = 0
        Try
            sHdr = "No, "
            For i = 1 To wb.Worksheets.Count
                For j = 1 To 200
                    sItem = wb.Worksheets(i).range("A" & j).value
                    ' Matches "No" anywhere in the cell text, within the first 200 rows of column
                    ' A. Once a sheet's headings have all been found, later matching rows are
                    ' ignored, so they cannot replace that count and layout.
                    If ws Is Nothing AndAlso InStr(sItem, "No") > 0 Then
                        ' HeadRow must be set before the header check, because CheckColumn reads
                        ' the heading cells from StdLayout.HeadRow.
                        StdLayout.HeadRow = j
                        StdLayout.Num = 1
                        sHdr = CheckInStdHeadersNoXML(wb.Worksheets(i), StdLayout.HeadRow)
                        If sHdr <> "" Then Exit For
                        'we have a per-sheet std info
                        ws = wb.Worksheets(i)
                        For k = j + 1 To ws.Rows.Count
                            If Not IsNumeric(ws.Range("A" & k).Value) Then
                                'this iStdCnt is a count
                                iStdCnt = k - j - 1
                                ReDim Preserve aStandardSet(iBaseCount + iStdCnt - 1)
                                Exit For
                            End If
                        Next k
                        'for each row which is count of rows 
                        For k = 0 To iStdCnt - 1
                            aStandardSet(iBaseCount + k).Num = ws.Range("A" & StdLayout.HeadRow + k + 1).Value
                            ' Allocates five wavelength slots (0 to 4); the reads below fill slots
                            ' 0 to 3.
                            ReDim aStandardSet(iBaseCount + k).WavelengLoss(4)
                        Next k
                    End If  'no then macro will terminate after for loop
                Next j
            Next i
            If ws Is Nothing Or iStdCnt < 2 Then
                If iStd = 1 Then
                    MsgBox(KITSMsg.GetString("UIManagerMsg10.Text") & " " & KITSMsg.GetString("UIManagerMsg7.Text") & vbLf & vbLf & sHdr, MsgBoxStyle.Exclamation)
                Else
                    MsgBox(KITSMsg.GetString("UIManagerMsg10.Text") & " " & KITSMsg.GetString("UIManagerMsg8.Text") & vbLf & vbLf & sHdr, MsgBoxStyle.Information, m_ProgName & " " & KITSMsg.GetString("WarningText.Text"))
                End If
                Exit Function
            End If
            For i = 0 To iStdCnt - 1
                ' Before each read, sHdr is set to the field and record index, so the error report
                ' names the cell that failed.
                sHdr = "Standard Name (" & i & "), "
                aStandardSet(iBaseCount + i).StandardName = ws.Range(MakeCell(StdLayout.StandardName, StdLayout.HeadRow + i + 1)).Value
                sHdr = "Issue_x0020_No (" & i & "), "
                aStandardSet(iBaseCount + i).IssueNo = ws.Range(MakeCell(StdLayout.IssueNo, StdLayout.HeadRow + i + 1)).Value
                sHdr = "Pass/Fail IL (" & i & "), "
                ' Only the first letter is checked, without regard to case: text starting with "A"
                ' sets AvePassFailIL, and anything else clears it.
                If UCase(Left(ws.Range(MakeCell(StdLayout.AvePassFailIL, StdLayout.HeadRow + i + 1)).Value, 1)) = "A" Then
                    aStandardSet(iBaseCount + i).AvePassFailIL = True
                Else
                    aStandardSet(iBaseCount + i).AvePassFailIL = False
                End If
                sHdr = "Allowed Ref Config (" & i & "), "

                aStandardSet(iBaseCount + i).AllowedRefConfig = ws.Range(MakeCell(StdLayout.AllowedRefConfig, StdLayout.HeadRow + i + 1)).Value
                sHdr = "Connector Loss (" & i & "), "
                aStandardSet(iBaseCount + i).ConnectorLoss1 = ws.Range(MakeCell(StdLayout.ConnectorLoss1, StdLayout.HeadRow + i + 1)).Value
                sHdr = "Connector Other Loss (" & i & "), "
                aStandardSet(iBaseCount + i).ConnectorLossOther = ws.Range(MakeCell(StdLayout.ConnectorLossOther, StdLayout.HeadRow + i + 1)).Value
                sHdr = "Splice Loss (" & i & "), "
                aStandardSet(iBaseCount + i).SpliceLoss = ws.Range(MakeCell(StdLayout.SpliceLoss, StdLayout.HeadRow + i + 1)).Value
                sHdr = "ORL Loss (" & i & "), "
                aStandardSet(iBaseCount + i).ORLLoss = ws.Range(MakeCell(StdLayout.ORLLoss, StdLayout.HeadRow + i + 1)).Value
                sHdr = "Uncertainty (" & i & "), "
                aStandardSet(iBaseCount + i).Uncertainty = ws.Range(MakeCell(StdLayout.Uncertainty, StdLayout.HeadRow + i + 1)).Value
                sHdr = "Max Length (" & i & "), "
                aStandardSet(iBaseCount + i).MaxLength = ws.Range(MakeCell(StdLayout.Maxlength, StdLayout.HeadRow + i + 1)).Value
                sHdr = "Propagation Delay (" & i & "), "
                aStandardSet(iBaseCount + i).PropagationDelay = ws.Range(MakeCell(StdLayout.PropagationDelay, StdLayout.HeadRow + i + 1)).Value
                sHdr = "Wavelength 1 (" & i & "), "
                aStandardSet(iBaseCount + i).WavelengLoss(0).Wavelength = ws.Range(MakeCell(StdLayout.Wavelength1, StdLayout.HeadRow + i + 1)).Value
                sHdr = "LossPerKm 1 (" & i & "), "
                aStandardSet(iBaseCount + i).WavelengLoss(0).LossPerKm = ws.Range(MakeCell(StdLayout.LossPerKm1, StdLayout.HeadRow + i + 1)).Value
                sHdr = "Max Loss 1 (" & i & "), "
                aStandardSet(iBaseCount + i).WavelengLoss(0).MaxLoss = ws.Range(MakeCell(StdLayout.MaxLoss1, StdLayout.HeadRow + i + 1)).Value

                sHdr = "Wavelength 2 (" & i & "), "
                aStandardSet(iBaseCount + i).WavelengLoss(1).Wavelength = ws.Range(MakeCell(StdLayout.Wavelength2, StdLayout.HeadRow + i + 1)).Value
                sHdr = "LossPerKm 2 (" & i & "), "
                aStandardSet(iBaseCount + i).WavelengLoss(1).LossPerKm = ws.Range(MakeCell(StdLayout.LossPerKm2, StdLayout.HeadRow + i + 1)).Value
                sHdr = "Max Loss 2 (" & i & "), "
                aStandardSet(iBaseCount + i).WavelengLoss(1).MaxLoss = ws.Range(MakeCell(StdLayout.MaxLoss2, StdLayout.HeadRow + i + 1)).Value

                sHdr = "Wavelength 3 (" & i & "), "
                aStandardSet(iBaseCount + i).WavelengLoss(2).Wavelength = ws.Range(MakeCell(StdLayout.Wavelength3, StdLayout.HeadRow + i + 1)).Value
                sHdr = "LossPerKm 3 (" & i & "), "
                aStandardSet(iBaseCount + i).WavelengLoss(2).LossPerKm = ws.Range(MakeCell(StdLayout.LossPerKm3, StdLayout.HeadRow + i + 1)).Value
                sHdr = "Max Loss 3 (" & i & "), "
                aStandardSet(iBaseCount + i).WavelengLoss(2).MaxLoss = ws.Range(MakeCell(StdLayout.MaxLoss3, StdLayout.HeadRow + i + 1)).Value

                sHdr = "Wavelength 4 (" & i & "), "
                aStandardSet(iBaseCount + i).WavelengLoss(3).Wavelength = ws.Range(MakeCell(StdLayout.Wavelength4, StdLayout.HeadRow + i + 1)).Value
                sHdr = "LossPerKm 4 (" & i & "), "
                aStandardSet(iBaseCount + i).WavelengLoss(3).LossPerKm = ws.Range(MakeCell(StdLayout.LossPerKm4, StdLayout.HeadRow + i + 1)).Value
                sHdr = "Max Loss 4 (" & i & "), "
                aStandardSet(iBaseCount + i).WavelengLoss(3).MaxLoss = ws.Range(MakeCell(StdLayout.MaxLoss4, StdLayout.HeadRow + i + 1)).Value

            Next i
        Catch ex As Exception
            ' Builds the report from the file name and the last field named in sHdr, and reports
            ' it under code 7; the count found so far is still returned below.
            sHdr = KITSMsg.GetString("UIManagerMsg1.Text") & sStdFile & vbLf & KITSMsg.GetString("UIManagerMsg18.Text") & " " & sHdr
            GerrorMessenger(ModNum, 7, ex.Message & vbLf & vbLf & sHdr)
        End Try
        LoadLTStandardsNoXML = iStdCnt
    End Function

    ''' <summary>
    ''' Returns the first column from iStart to iEnd whose heading cell in StdLayout.HeadRow
    ''' contains every non-empty key as a substring. For example, "Max Loss 2" matches the keys
    ''' "Max", "Loss" and "2". It returns 0 when no column matches, when iEnd is below iStart, or on
    ''' any error. An empty heading cell never matches.
    ''' </summary>
    Private Function CheckColumn(ByVal ws As Microsoft.Office.Interop.Excel.Worksheet, ByVal iStart As Integer, _
                                    ByVal iEnd As Integer, ByVal sKey1 As String, Optional ByVal sKey2 As String = "", _
                                    Optional ByVal sKey3 As String = "") As Integer
        Dim bCheck As Boolean
        Dim i As Integer
        CheckColumn = 0
        Try
            For i = iStart To iEnd
                bCheck = True
                If InStr(ws.Range(MakeCell(i, StdLayout.HeadRow)).Value, sKey1) <= 0 Then bCheck = False
                If sKey2 <> "" Then If InStr(ws.Range(MakeCell(i, StdLayout.HeadRow)).Value, sKey2) <= 0 Then bCheck = False
                If sKey3 <> "" Then If InStr(ws.Range(MakeCell(i, StdLayout.HeadRow)).Value, sKey3) <= 0 Then bCheck = False
                If bCheck Then
                    CheckColumn = i
                    Exit For
                End If
            Next i
        Catch ex As Exception
            CheckColumn = 0
        End Try
    End Function

    ''' <summary>
    ''' Records every heading column in StdLayout and returns a comma-separated list of the headings
    ''' not found, or "" when all were found. Standard Name must be in column 2 and Issue No in
    ''' column 3. The four wavelength groups must be adjacent triplets (wavelength, loss per km, max
    ''' loss) starting at the first group's column j. All other headings are searched only between
    ''' column 4 and j - 1.
    ''' </summary>
    Private Function CheckInStdHeadersNoXML(ByVal ws As Microsoft.Office.Interop.Excel.Worksheet, ByVal iHeadRow As Integer) As String
        Dim sHdr As String
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim m As Integer
        sHdr = ""
        Try
            CheckInStdHeadersNoXML = ""    'assume they are all there
            StdLayout.StandardName = CheckColumn(ws, 2, 2, "Standard")
            If StdLayout.StandardName = 0 Then sHdr = sHdr & "Standard Name, "
            StdLayout.IssueNo = CheckColumn(ws, 3, 3, "Issue")
            If StdLayout.IssueNo = 0 Then sHdr = sHdr & "Issue No, "
            'For this loop, i is AVt the starting point.
            '    then j is AVt the first wave length col
            '    and k is AVt the first loss col after the wavelength
            For i = 5 To 30
                k = 0
                m = 0
                j = CheckColumn(ws, i, i + 5, "1")
                If j > 0 Then k = CheckColumn(ws, j + 1, j + 1, "1", "Loss")
                If k > 0 Then m = CheckColumn(ws, j + 2, j + 2, "Max", "Loss")
                If j > 0 And k > 0 And m > 0 Then
                    StdLayout.Wavelength1 = j
                    StdLayout.LossPerKm1 = k
                    StdLayout.MaxLoss1 = m
                    Exit For
                End If
            Next i


            ' With no complete first triplet the later offsets have no base, so the check stops
            ' here. The Finally still returns sHdr.
            If m <= 0 Then
                sHdr = sHdr & "Wavelength data, "
                Exit Function
            End If
            If StdLayout.Wavelength1 = 0 Then sHdr = sHdr & "Lambda1, "
            If StdLayout.LossPerKm1 = 0 Then sHdr = sHdr & "Lambda1 Loss, "
            If StdLayout.MaxLoss1 = 0 Then sHdr = sHdr & "Max Loss 1, "
            ' Groups 2 to 4 sit at fixed offsets from j. For example, j = 10 puts Wavelength2 at
            ' 13 and MaxLoss4 at 21.
            StdLayout.Wavelength2 = CheckColumn(ws, j + 3, j + 3, "2")
            If StdLayout.Wavelength2 = 0 Then sHdr = sHdr & "Lambda2, "
            StdLayout.LossPerKm2 = CheckColumn(ws, j + 4, j + 4, "2", "Loss")
            If StdLayout.LossPerKm2 = 0 Then sHdr = sHdr & "Lambda2 Loss, "
            StdLayout.MaxLoss2 = CheckColumn(ws, j + 5, j + 5, "Max", "Loss", "2")
            If StdLayout.MaxLoss2 = 0 Then sHdr = sHdr & "Max Loss 2, "
            StdLayout.Wavelength3 = CheckColumn(ws, j + 6, j + 6, "3")
            If StdLayout.Wavelength3 = 0 Then sHdr = sHdr & "Lambda3, "
            StdLayout.LossPerKm3 = CheckColumn(ws, j + 7, j + 7, "3", "Loss")
            If StdLayout.LossPerKm3 = 0 Then sHdr = sHdr & "Lambda3 Loss, "
            StdLayout.MaxLoss3 = CheckColumn(ws, j + 8, j + 8, "Max", "Loss", "3")
            If StdLayout.MaxLoss3 = 0 Then sHdr = sHdr & "Max Loss 3, "
            StdLayout.Wavelength4 = CheckColumn(ws, j + 9, j + 9, "4")
            If StdLayout.Wavelength4 = 0 Then sHdr = sHdr & "Lambda4, "
            StdLayout.LossPerKm4 = CheckColumn(ws, j + 10, j + 10, "4", "Loss")
            If StdLayout.LossPerKm4 = 0 Then sHdr = sHdr & "Lambda4 Loss, "
            StdLayout.MaxLoss4 = CheckColumn(ws, j + 11, j + 11, "Max", "Loss", "4")
            If StdLayout.MaxLoss4 = 0 Then sHdr = sHdr & "Max Loss 4, "

            ' The search range ends just before the wavelength block. For example, j = 10 confines
            ' these headings to columns 4 to 9, and each missing one is added to sHdr.
            StdLayout.AvePassFailIL = CheckColumn(ws, 4, j - 1, "Pass", "Insertion", "Loss")
            If StdLayout.AvePassFailIL = 0 Then sHdr = sHdr & "Pass Fail Insertion Loss, "
            StdLayout.AllowedRefConfig = CheckColumn(ws, 4, j - 1, "Allowed", "Reference", "Config")
            If StdLayout.AllowedRefConfig = 0 Then sHdr = sHdr & "Allowed Reference Config, "
            StdLayout.ConnectorLoss1 = CheckColumn(ws, 4, j - 1, "Connector", "1", "Loss")
            If StdLayout.ConnectorLoss1 = 0 Then sHdr = sHdr & "Connector 1-2 Loss, "
            StdLayout.ConnectorLossOther = CheckColumn(ws, 4, j - 1, "Connector", "Other", "Loss")
            If StdLayout.ConnectorLossOther = 0 Then sHdr = sHdr & "Connector Other Loss, "
            StdLayout.SpliceLoss = CheckColumn(ws, 4, j - 1, "Splice", "Loss")
            If StdLayout.SpliceLoss = 0 Then sHdr = sHdr & "Splice Loss, "
            StdLayout.ORLLoss = CheckColumn(ws, 4, j - 1, "ORL")
            If StdLayout.ORLLoss = 0 Then sHdr = sHdr & "ORL, "
            StdLayout.Uncertainty = CheckColumn(ws, 4, j - 1, "Uncertainty", "Allowance")
            If StdLayout.Uncertainty = 0 Then sHdr = sHdr & "Uncertainty Allowance, "
            StdLayout.Maxlength = CheckColumn(ws, 4, j - 1, "Max", "Length")
            If StdLayout.Maxlength = 0 Then sHdr = sHdr & "Max Length, "
            StdLayout.PropagationDelay = CheckColumn(ws, 4, j - 1, "Prop", "Delay")
            If StdLayout.PropagationDelay = 0 Then sHdr = sHdr & "Prop Delay, "
        Catch e As Exception
            ' Keeps the headings already found to be missing after the prefix, so the report shows
            ' how far the check got.
            sHdr = "CheckStdColumns Exception:  " & sHdr
        Finally
            CheckInStdHeadersNoXML = sHdr
        End Try
    End Function

#Region "General Structures"
    ''' <summary>
    ''' Worksheet ranges that hold the details of one terminal; JobDetailCellData holds one for each
    ''' end of the link.
    ''' </summary>
    Public Structure TerminalDetailsCellData
        Public TerminalName As Microsoft.Office.Interop.Excel.Range
        Public SheathID As Microsoft.Office.Interop.Excel.Range
        Public SourceType As Microsoft.Office.Interop.Excel.Range
        Public SourceSN As Microsoft.Office.Interop.Excel.Range
        Public MeterType As Microsoft.Office.Interop.Excel.Range
        Public MeterSN As Microsoft.Office.Interop.Excel.Range
        Public CalYN As Microsoft.Office.Interop.Excel.Range
        Public OperatorName As Microsoft.Office.Interop.Excel.Range
    End Structure
    ''' <summary>
    ''' Text values of a job's details, including the details of both terminals.
    ''' </summary>
    Public Structure JobDetailInfoData
        Public JobNo As String
        Public Project As String
        Public TestDate As String
        Public Subject As String
        Public Stage As String
        Public ReportNo As String
        Public Section As String
        Public Duct As String
        Public ChannLink As String
        Public CircuitID As String
        Public Cable As String
        Public DrawingNo As String
        Public Route As String
        Public Sheath As String
        Public Other As String
        Public AddressA As String
        Public AddressB As String
        Public TerminalA As TerminalDetailsData
        Public TerminalB As TerminalDetailsData
    End Structure
    Public Structure LTWLDisplayData
        Public iWavelen1 As Integer
        Public iWavelen2 As Integer
    End Structure
    ''' <summary>
    ''' Field-for-field counterpart of JobDetailInfoData, holding the worksheet ranges where each
    ''' value lives instead of the values themselves.
    ''' </summary>
    Public Structure JobDetailCellData
        Public JobNo As Microsoft.Office.Interop.Excel.Range
        Public Project As Microsoft.Office.Interop.Excel.Range
        Public TestDate As Microsoft.Office.Interop.Excel.Range
        Public Subject As Microsoft.Office.Interop.Excel.Range
        Public Stage As Microsoft.Office.Interop.Excel.Range
        Public ReportNo As Microsoft.Office.Interop.Excel.Range
        Public Section As Microsoft.Office.Interop.Excel.Range
        Public Duct As Microsoft.Office.Interop.Excel.Range
        Public ChannLink As Microsoft.Office.Interop.Excel.Range
        Public CircuitID As Microsoft.Office.Interop.Excel.Range
        Public Cable As Microsoft.Office.Interop.Excel.Range
        Public DrawingNo As Microsoft.Office.Interop.Excel.Range
        Public Route As Microsoft.Office.Interop.Excel.Range
        Public Sheath As Microsoft.Office.Interop.Excel.Range
        Public Other As Microsoft.Office.Interop.Excel.Range
        Public AddressA As Microsoft.Office.Interop.Excel.Range
        Public AddressB As Microsoft.Office.Interop.Excel.Range
        Public TerminalA As TerminalDetailsCellData
        Public TerminalB As TerminalDetailsCellData
    End Structure
    Public Structure LiveDataSheetRegionsData
        Public JobDetailsCol1 As String
        Public JobDetailsCol2 As String
        Public JobDetailsCol3 As String
        Public AddressCol1 As String
        Public AddressCol2 As String
        Public TerminalCell As String
        Public CableDetailsCol1 As String
        Public CableDetailsCol2 As String
        Public PassFailFormulaCell As String
        Public LengthUnitCell As String
        Public StatAnalysisCol As String
        Public StatAnalysisRow As Integer
        Public TestDataCell As String
        Public m_MeasRow As Integer
    End Structure
    Public Structure TestDataRangeData
        Public ReferenceA As LiveDataDataColumn
        Public ReferenceB As LiveDataDataColumn
        Public PowerA As LiveDataDataColumn
        Public PowerB As LiveDataDataColumn
        Public LinkLossAtoB As LiveDataDataColumn
        Public LinkLossBtoA As LiveDataDataColumn
        Public LinkLossAverage As LiveDataDataColumn
        Public ReturnLossA As LiveDataDataColumn
        Public ReturnLossB As LiveDataDataColumn
    End Structure

    ''' <summary>
    ''' Groups the job, cable and pass/fail settings with the display options of a report log.
    ''' Wavelength is a dynamic array and stays Nothing until it is allocated.
    ''' </summary>
    Public Structure ReportLogParaData
        Public JobDetail As JobDetailInfoData
        Public CableDetail As CableDetailSettings
        Public PassFail As PassFailSettingData
        Public NumOfWavelength As Integer
        Public TestDirections As Integer
        Public NumCharDisplay As Integer
        Public Wavelength() As Integer
    End Structure
#End Region

End Module
End Namespace
