' Stores the workbook's settings as name/value pairs in a worksheet named "Hidden", with names in
' column A from row 2 down and values in column B, and maps them to and from the workbook's shared
' settings objects. FindVar finds a name or the first empty row, and GetVariable, SetVariable and
' DeleteVariable build on it, so a new name is appended where the list ends. InitHiddenParas
' writes the header and starting values, LoadHiddenSettings reads the sheet into the preference,
' settings, cable, display and security objects, and SaveParametersInHidden writes them back under
' the same keys. Columns D and E hold sample formulas from which GetSpellings derives the argument
' separator, decimal symbol and function names. The constructor must bind the sheet before any
' other member is used.
Imports WelsaNix.General
Imports Microsoft.Office.Interop.Excel
Imports WelsaNix

Namespace TaltaDor
Public Class Hidden
    ''' <summary>
    ''' Module number passed to GerrorMessenger; each call site adds its own code (1 to 4) so a
    ''' reported error can be traced to its place in this class.
    ''' </summary>
    Private Const ModNum As Integer = 54
    ''' <summary>
    ''' Bound once in New; stays Nothing if the "Hidden" sheet could not be fetched, and then every
    ''' member that touches the sheet throws.
    ''' </summary>
    Dim mysheet As Microsoft.Office.Interop.Excel.Worksheet

    ''' <summary>
    ''' A name that is not found lands on the first blank row, so the blank-cell check below returns
    ''' "" for both a missing name and a full table.
    ''' </summary>
    Public Function GetVariable(ByVal strName As String) As String
        ' try to find variable name in column A in range first_row to Last_Row
        ' + return the value of the adjacent cell in column B
        Dim retValue As String = ""
        Dim Loc As Integer = FindVar(strName)
        If Loc >= 1 Then
            If General.IsBlank(mysheet.Range("A" & Loc)) = True Then Return retValue
            ' CStr of an empty cell gives "", so an empty value cell also yields "".
            retValue = Trim(CStr(mysheet.Range("B" & Loc).Value))
            ' Only TRUE and FALSE are normalised to upper case, so "true" becomes "TRUE" and
            ' IsTrue's exact comparison still works; other text keeps its case.
            If UCase(retValue) = "TRUE" Then
                retValue = "TRUE"
            ElseIf UCase(retValue) = "FALSE" Then
                retValue = "FALSE"
            End If
        End If
        Return retValue
    End Function

    ''' <summary>
    ''' Numeric read with a fallback: a missing key, an empty cell or text such as "abc" returns
    ''' dDefault, while "2.5" is converted with DVal.
    ''' </summary>
    Function GetVariable0(ByVal strName As String, ByVal dDefault As Double) As Double
        Dim s As String
        s = GetVariable(strName)
        If IsNumeric(s) Then
            Return DVal(s)
        Else
            Return dDefault
        End If
    End Function

    Sub DeleteVariable(ByVal strName As String, Optional ByVal bIgnoreStatus As Boolean = False)
        ' try to find variable name in column A in range first_row to Last_Row
        ' + delete --if it exists
        Dim Loc As Integer = FindVar(strName)
        ' When the name is absent, Loc points at the first blank row, so that row's A:B cells are
        ' what gets deleted.
        If Loc >= 1 Then
            mysheet.Range("A" & Loc & ":B" & Loc).Delete()
            If Not bIgnoreStatus Then General.m_HC_Data_Changed = True
        End If
    End Sub

    Sub SetVariable(ByVal strName As String, ByVal strValue As String, Optional ByVal bIgnoreStatus As Boolean = False)
        ' try to find variable name in column A in range first_row to Last_Row
        ' + set the value of the adjacent cell in column B=strvalue
        Dim Loc As Integer = FindVar(strName)
        ' Loc is 0 only when rows 2 to 4000 hold neither the name nor a blank cell; the value is
        ' then dropped silently.
        If Loc < 1 Then Exit Sub
        ' Read before writing so the change flag below compares against the old value; for a newly
        ' appended name this is "".
        Dim strCurrentValue As String = GetVariable(strName)
        ' A blank name cell means FindVar returned the end of the list, so the name is written
        ' here to append a new pair.
        If General.IsBlank(mysheet.Range("A" & Loc)) = True Then
            mysheet.Range("A" & Loc).Value = strName
        End If

        mysheet.Range("B" & Loc).Value2 = CStr(strValue)

        ' The flag is raised only for a real change: writing "true" over "TRUE" compares equal
        ' after UCase and leaves it untouched.
        If Not bIgnoreStatus And UCase(strValue) <> UCase(strCurrentValue) Then General.m_HC_Data_Changed = True
    End Sub

    ''' <summary>
    ''' Scans column A from row 2 (row 1 is the header) down to row 4000 and returns the first row
    ''' that either matches strName exactly (case-sensitive) or is blank; 0 means neither was found.
    ''' </summary>
    Private Function FindVar(ByVal strName As String) As Integer
        Dim col_loc As Integer = 0
        Dim row_loc As Integer
        ' The scan stops at the first blank cell, so any name stored below a gap in column A can
        ' never be found.
        For row_loc = 2 To 4000
            If (General.IsBlank(mysheet.Range("A" & row_loc)) = True) Or _
              (CStr(mysheet.Range("A" & CStr(row_loc)).Value) = strName) Then
                col_loc = row_loc
                Exit For
            End If
        Next row_loc
        Return col_loc
    End Function

    ''' <summary>
    ''' True only when the stored value is "TRUE" in any case, since GetVariable upper-cases it; a
    ''' missing name, any other text or a sheet error gives False, and errors are reported with code
    ''' 1.
    ''' </summary>
    Function IsTrue(ByVal varName As String) As Boolean
        ' returns true for a variable with a string value of "TRUE"
        Dim strValue As String
        Try
            strValue = GetVariable(varName)
            If strValue = "TRUE" Then ' if value is TRUE
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            WelsaNix.General.GerrorMessenger(ModNum, 1, ex.Message)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Writes one name/value pair at row iCnt and returns the next row, so calls can be chained
    ''' without tracking row numbers.
    ''' </summary>
    Private Function SetHiddenPair(ByVal iCnt As Integer, ByVal sVar As String, ByVal oValue As Object) As Integer
        With mysheet
            .Range("A" & iCnt).Value = sVar
            .Range("B" & iCnt).Value = oValue
        End With
        Return iCnt + 1
    End Function

    ' create the hidden sheet - initialize for those constants that are different than the hard coded defaults
    Sub InitHiddenParas()
        With mysheet
            'row 1 is the header
            Dim iCount As Integer
            iCount = SetHiddenPair(1, "Variable", "Value")
            ' CheckWorkbookVersion accepts only this exact string, so the two must change
            ' together.
            iCount = SetHiddenPair(iCount, "Version", "V4.15")
            iCount = SetHiddenPair(iCount, "View Project Area", "TRUE")
            iCount = SetHiddenPair(iCount, "View Cable Area", "FALSE")
            iCount = SetHiddenPair(iCount, "View Formula Area", "TRUE")
            iCount = SetHiddenPair(iCount, "View Summary Area", "TRUE")
            iCount = SetHiddenPair(iCount, "Auto Test Receive Wait", 10)
            '1171 Protect Manual Entry feature
            iCount = SetHiddenPair(iCount, "Protect Manual Entry", "FALSE")
            iCount = SetHiddenPair(iCount, "Show Latest Logging", "FALSE") 'from Log Test data. Lock the sheet.
            iCount = SetHiddenPair(iCount, "Fiber Test Directions", 0)
            iCount = SetHiddenPair(iCount, "Meter Has Ref From", 1) 'column (1-based)
            iCount = SetHiddenPair(iCount, "Connected Meter From", 1) 'column (1-based)
            iCount = SetHiddenPair(iCount, "Auto Use Meter Reading", "TRUE")
            iCount = SetHiddenPair(iCount, "Auto Use Meter Ref", "TRUE")
            iCount = SetHiddenPair(iCount, "Meter Use", "TRUE")
            iCount = SetHiddenPair(iCount, "Enable Hold Form", "FALSE")
            iCount = SetHiddenPair(iCount, "Terminal A Name", "A")
            iCount = SetHiddenPair(iCount, "Terminal B Name", "B")
            iCount = SetHiddenPair(iCount, "Num Char Display", 6)
            ' Stored as 0, so after a fresh initialisation LoadHiddenSettings reads zero
            ' wavelengths and skips its per-wavelength loops, even though its own fallback is 2.
            iCount = SetHiddenPair(iCount, "Number of Wavelengths", 0)
            iCount = SetHiddenPair(iCount, "Pass Fail Formula", -1)
            iCount = SetHiddenPair(iCount, "Standard Selected", -1)
            iCount = SetHiddenPair(iCount, "Fiber Count", 15)
            iCount = SetHiddenPair(iCount, "Fiber ID Start A", 1)
            iCount = SetHiddenPair(iCount, "Fiber ID Start B", 1)
            iCount = SetHiddenPair(iCount, "Fiber ID Consecutive", 1)
            ' The sheet-name values come from the message resources, so the stored text follows
            ' the resource language in use when the sheet is built.
            iCount = SetHiddenPair(iCount, "Loss Testing", WelsaNix.General.KITSMsg.GetString("SheetName1.Text"))
            iCount = SetHiddenPair(iCount, "Live Data", WelsaNix.General.KITSMsg.GetString("SheetName2.Text"))
            iCount = SetHiddenPair(iCount, "Meter Reading", WelsaNix.General.KITSMsg.GetString("SheetName3.Text"))
            iCount = SetHiddenPair(iCount, "Data Logging", WelsaNix.General.KITSMsg.GetString("SheetName4.Text"))
            iCount = SetHiddenPair(iCount, "Label Printing", WelsaNix.General.KITSMsg.GetString("SheetName5.Text"))
            iCount = SetHiddenPair(iCount, "Meter Dump", WelsaNix.General.KITSMsg.GetString("SheetName6.Text"))
            iCount = SetHiddenPair(iCount, "Loss Testing Wavelength 1", 0)
            iCount = SetHiddenPair(iCount, "Loss Testing Wavelength 2", 1)
            iCount = SetHiddenPair(iCount, "Loss Testing Data Rows", 1)
            iCount = SetHiddenPair(iCount, "RS232 Port", 1)
            iCount = SetHiddenPair(iCount, "Secure Data", "FALSE")
            iCount = SetHiddenPair(iCount, "Data Is Secure", "FALSE")
            iCount = SetHiddenPair(iCount, "Secure Checksum", "")
            iCount = SetHiddenPair(iCount, "Test Data Head", "")
            iCount = SetHiddenPair(iCount, "Print Formula Area", "FALSE")
            iCount = SetHiddenPair(iCount, "Print Cable Area", "FALSE")
            iCount = SetHiddenPair(iCount, "Print Project Area", "FALSE")
        End With
    End Sub

#Region "KITS Formula Name Spellings"
    ''' <summary>
    ''' With a source sheet, copies the formulas in D1:E13 verbatim; without one, warns the user and
    ''' writes a built-in table in D1:E12, where row 2 feeds GetSpellings' separator detection and
    ''' rows 3 onward pair an English name with a sample formula.
    ''' </summary>
    Sub InitSpellings(ByVal shSpelling As Microsoft.Office.Interop.Excel.Worksheet)
        ' This will be run if the Spelling sheet is missing from the install
        Try
            If Not shSpelling Is Nothing Then
                For i As Integer = 1 To 13
                    ' Copying .Formula rather than .Value keeps the sample formulas live, so Excel
                    ' reports them in its own spelling and separators.
                    mysheet.Range("D" & i).Formula = shSpelling.Range("D" & i).Formula
                    mysheet.Range("E" & i).Formula = shSpelling.Range("E" & i).Formula
                Next i
            Else
                MsgBox(WelsaNix.General.KITSMsg.GetString("SpellingError1.Text"), MsgBoxStyle.Exclamation)
                mysheet.Range("D1").Value = "KITS Formula Function Name Spellings sheet"
                mysheet.Range("D2").Value = "=1.5"
                mysheet.Range("E2").Value = "=SUM(1,2.5)"
                mysheet.Range("D3").Value = "IF"
                mysheet.Range("E3").Value = "=IF($A$2=1,1,2)"
                mysheet.Range("D4").Value = "AND"
                mysheet.Range("E4").Value = "=AND($A$2=1,$B$2=2)"
                mysheet.Range("D5").Value = "LOG10"
                mysheet.Range("E5").Value = "=LOG10($A$2)"
                mysheet.Range("D6").Value = "POWER"
                mysheet.Range("E6").Value = "=POWER($A$2,$B$2)"
                mysheet.Range("D7").Value = "MIN"
                mysheet.Range("E7").Value = "=MIN($A$2,$B$2)"
                mysheet.Range("D8").Value = "MAX"
                mysheet.Range("E8").Value = "=MAX($A$2,$B$2)"
                mysheet.Range("D9").Value = "AVERAGE"
                mysheet.Range("E9").Value = "=AVERAGE($A$2:$B$2)"
                mysheet.Range("D10").Value = "STDEV"
                mysheet.Range("E10").Value = "=STDEV($A$2:$B$2)"
                mysheet.Range("D11").Value = "EXP"
                mysheet.Range("E11").Value = "=EXP($A$2)"
                mysheet.Range("D12").Value = "LN"
                mysheet.Range("E12").Value = "=LN($A$2)"
            End If
        Catch ex As Exception
            WelsaNix.General.GerrorMessenger(ModNum, 3, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Fills slots 0 to 10 with the English function names; ReDim without Preserve discards
    ''' whatever the array held before.
    ''' </summary>
    Private Sub GetDefaultSpelling()
        ' in case there are problems with detecting spellings
        ReDim TaltaDor.ThisWorkbook.KITSSpellings(10)
        TaltaDor.ThisWorkbook.KITSSpellings(0) = "IF"
        TaltaDor.ThisWorkbook.KITSSpellings(1) = "AND"
        TaltaDor.ThisWorkbook.KITSSpellings(2) = "OR"
        TaltaDor.ThisWorkbook.KITSSpellings(3) = "LOG10"
        TaltaDor.ThisWorkbook.KITSSpellings(4) = "POWER"
        TaltaDor.ThisWorkbook.KITSSpellings(5) = "MIN"
        TaltaDor.ThisWorkbook.KITSSpellings(6) = "MAX"
        TaltaDor.ThisWorkbook.KITSSpellings(7) = "AVERAGE"
        TaltaDor.ThisWorkbook.KITSSpellings(8) = "STDEV"
        TaltaDor.ThisWorkbook.KITSSpellings(9) = "EXP"
        TaltaDor.ThisWorkbook.KITSSpellings(10) = "LN"
    End Sub

    ''' <summary>
    ''' Looks up sKey in D3:D13 and extracts the function name from the formula beside it: for
    ''' "=LOG10($A$2)" the "(" is at 7, so Mid(…, 2, 5) gives "LOG10". Returns True only when a name
    ''' was extracted; otherwise sSpell is set to sKey.
    ''' </summary>
    Private Function GetSpelling(ByRef sSpell As String, ByVal sKey As String) As Boolean
        ' gets the speling from the sheet for the key from the English spelling
        ' you need to have the correct decimal symbol and argument separator when 
        ' you call this.
        Dim sLine As String = ""
        GetSpelling = False
        Try
            For iSpell As Integer = 3 To 13
                If mysheet.Range("D" & iSpell).Value = sKey Then
                    sLine = mysheet.Range("E" & iSpell).Formula
                    If Len(sLine) > 0 Then

                        Dim intstrLoc As Integer = InStr(sLine, "(")
                        ' Rejects text that is not a formula or has no name before "(": for "=(1)"
                        ' intstrLoc is 2, so the line is cleared.
                        If Left(sLine, 1) <> "=" Or intstrLoc <= 2 Then
                            sLine = ""
                        Else
                            sLine = Mid(sLine, 2, intstrLoc - 2)
                        End If
                    End If
                    Exit For
                End If
            Next iSpell
        Catch ex As Exception
        Finally
            If sLine <> "" Then
                sSpell = sLine
                GetSpelling = True
            Else
                sSpell = sKey
            End If
        End Try
    End Function

    ''' <summary>
    ''' Derives the argument delimiter and decimal symbol from the formula in E2, then fills slots 1
    ''' to 10 of the spellings array from D3:E13; every part that cannot be derived is collected
    ''' into one comma-separated list and reported once with code 4.
    ''' </summary>
    Sub GetSpellings()
        ' get the workbook specific decimal point, list separtor and spellings
        ' set the values of the decimal separator and list separator
        Dim sLine As String = ""
        Dim i1 As Integer
        Dim i As Integer
        Dim sFnString As String = ""
        Try
            sLine = mysheet.Range("E2").Formula
            i1 = InStr(sLine, "(")
            ' Without an opening bracket after the first character nothing can be parsed, so both
            ' separators are reported and left unchanged.
            If i1 <= 1 Then
                sFnString &= "Decimal symbol, List Separator, "
                ' If thi happens - we have a problem
                Exit Try
            End If
            ' Walks past the digits after "(": for "=SUM(1,2.5)" the "(" is at 5, position 6 is
            ' "1", and position 7 gives "," as the delimiter; i1 becomes 8.
            For i = i1 + 1 To Len(sLine)
                If Not IsNumeric(Right(Left(sLine, i), 1)) Then
                    TaltaDor.ThisWorkbook.f.xlArgDelim = Right(Left(sLine, i), 1)
                    i1 = i + 1
                    ' Resetting i to 0 marks success, because a loop that runs out leaves i at Len
                    ' + 1 and the check below reports the failure.
                    i = 0
                    Exit For
                End If
            Next i
            If i <> 0 Then sFnString &= "List Separator, "
            ' Continues from the character after the first number: in the same example position 9
            ' gives "." as the decimal symbol.
            For i = i1 + 1 To Len(sLine)
                If Not IsNumeric(Right(Left(sLine, i), 1)) Then
                    TaltaDor.ThisWorkbook.f.xlDecimal = Right(Left(sLine, i), 1)
                    i = 0
                    Exit For
                End If
            Next i
            If i <> 0 Then sFnString &= "Decimal symbol, "
        Catch ex As Exception
            sFnString &= "Decimal Symbol & List Separator, "
        Finally
        End Try
        ' ReDim clears all 11 slots; slot 0 is not filled by the calls below.
        ReDim TaltaDor.ThisWorkbook.KITSSpellings(10)
        If Not GetSpelling(TaltaDor.ThisWorkbook.KITSSpellings(1), "IF") Then sFnString &= "IF, "
        If Not GetSpelling(TaltaDor.ThisWorkbook.KITSSpellings(2), "AND") Then sFnString &= "AND, "
        If Not GetSpelling(TaltaDor.ThisWorkbook.KITSSpellings(3), "LOG10") Then sFnString &= "LOG10, "
        If Not GetSpelling(TaltaDor.ThisWorkbook.KITSSpellings(4), "POWER") Then sFnString &= "POWER, "
        If Not GetSpelling(TaltaDor.ThisWorkbook.KITSSpellings(5), "MIN") Then sFnString &= "MIN, "
        If Not GetSpelling(TaltaDor.ThisWorkbook.KITSSpellings(6), "MAX") Then sFnString &= "MAX, "
        If Not GetSpelling(TaltaDor.ThisWorkbook.KITSSpellings(7), "AVERAGE") Then sFnString &= "AVERAGE, "
        If Not GetSpelling(TaltaDor.ThisWorkbook.KITSSpellings(8), "STDEV") Then sFnString &= "STDEV, "
        If Not GetSpelling(TaltaDor.ThisWorkbook.KITSSpellings(9), "EXP") Then sFnString &= "EXP, "
        If Not GetSpelling(TaltaDor.ThisWorkbook.KITSSpellings(10), "LN") Then sFnString &= "LN, "
        If sFnString <> "" Then
            Call WelsaNix.General.GerrorMessenger(ModNum, 4, _
                                    WelsaNix.General.KITSMsg.GetString("SpellingError2.Text") & vbLf & sFnString)
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Reads every stored setting into the shared objects, using a default wherever a numeric key
    ''' is missing or not numeric; text keys read as "" when missing. Boolean keys use IsTrue or an
    ''' exact "TRUE" comparison, so anything else counts as False.
    ''' </summary>
    Sub LoadHiddenSettings()
        TaltaDor.ThisWorkbook.m_Prefs.ShowProjectSection = IsTrue("View Project Area")
        TaltaDor.ThisWorkbook.m_Prefs.ShowCableDetails = IsTrue("View Cable Area")
        TaltaDor.ThisWorkbook.m_Prefs.ShowFormulaSection = IsTrue("View Formula Area")
        TaltaDor.ThisWorkbook.m_Prefs.ShowSummarySection = IsTrue("View Summary Area")
        TaltaDor.ThisWorkbook.m_Prefs.AutotestWait = GetVariable0("Auto Test Receive Wait", 10)
        '1171 Protect Manual entry feature
        TaltaDor.ThisWorkbook.m_Prefs.ProtectManualEntry = IsTrue("Protect Manual Entry")
        TaltaDor.ThisWorkbook.m_Prefs.ShowBottomLogArea = IIf(GetVariable("Show Latest Logging") = "TRUE", True, False)

        With TaltaDor.ThisWorkbook.m_Settings
            .EnableRemoteHold = IsTrue("Enable Hold Form")
            'v5 - removed Jumper settings from Loss Testing Settings
            .TestDirections = GetVariable0("Fiber Test Directions", 0)
            .RefLocation = GetVariable0("Meter Has Ref From", 1) 'column (1-based)
            .ConnectedMeter = GetVariable0("Connected Meter From", 1) 'column (1-based)
            .UseLossReading = IsTrue("Auto Use Meter Reading")
            .UseReference = IsTrue("Auto Use Meter Ref")
            .UseORLReading = IsTrue("Meter Use")

            .TerminalA.TerminalName = GetVariable("Terminal A Name")
            .TerminalB.TerminalName = GetVariable("Terminal B Name")
            .NumCharDisplay = GetVariable0("Num Char Display", 6)
            ' Must be set before the loops below, which run from 0 to this count minus 1; 0 skips
            ' them entirely.
            .NumOfWavelength = GetVariable0("Number of Wavelengths", 2)

            For iWave As Integer = 0 To ThisWorkbook.m_Settings.NumOfWavelength - 1
                ' A missing "Wavelength n" key defaults to 1310 for the first slot and 1550 for
                ' every later one.
                .Wavelength(iWave) = GetVariable0("Wavelength " & (iWave + 1), IIf(iWave = 0, 1310, 1550))
            Next
            ' PassFail is passed ByRef, so its general fields are filled in place before the
            ' per-wavelength entries are added.
            GetHiddenSettingFormula(.PassFail)

            For iWave As Integer = 0 To ThisWorkbook.m_Settings.NumOfWavelength - 1
                ' Depends on the Wavelength array filled by the loop above.
                .PassFail.WL(iWave) = Me.FillPassFailSettingWL(ThisWorkbook.m_Settings.Wavelength(iWave))
            Next
        End With
        With TaltaDor.ThisWorkbook.m_CableDetails
            'v5 - removed Jumper settings from Loss Testing Settings
            .FibreCount = GetVariable0("Fiber Count", 15)
            .FibreIDStart1 = GetVariable("Fiber ID Start A")
            .FibreIDStart2 = GetVariable("Fiber ID Start B")
            ' Consecutive only when the stored number is exactly 1; a missing key falls back to 1
            ' and so gives True.
            .FibreIDConsecutive = IIf(GetVariable0("Fiber ID Consecutive", 1) = 1, True, False)
            .FibreType = GetVariable("Fiber Type")
            .ConnectorTypeA = GetVariable("A Connector Type")
            .ConnectorTypeB = GetVariable("B Connector Type")
            .ReferenceCords = GetVariable("Reference Cords")
            .FibreCableLength = GetVariable0("Fiber Length Parameter", 300)
            ' The unit code written by SaveParametersInHidden packs two facts: tens digit 1 or 2
            ' for whether Excel reported metric units at save time, ones digit 1 when KLengthUnit
            ' was set; 0 means no code was stored.
            Dim tmpCableLengthUnit As Integer = GetVariable0("Fiber Length Unit", 0)

            If tmpCableLengthUnit = 0 Then
                .KLengthUnit = False
            Else
                ' The ones digit decides KLengthUnit: 11 or 21 give True, 10 or 20 give False.
                Dim r As Integer = tmpCableLengthUnit Mod 10
                .KLengthUnit = IIf(r = 1, True, False)

                ' The length is converted only when the locale's metric setting differs from the
                ' one at save time: code 11 with 300 stored, read under a non-metric locale,
                ' becomes 300 × 0.62137 = 186.411.
                If tmpCableLengthUnit < 20 Then 'previous setting is metric unit
                    If Not CBool(KITSApplication.International(XlApplicationInternational.xlMetric)) Then 'English unit
                        If .KLengthUnit Then 'km -> mile translation
                            .FibreCableLength = .FibreCableLength * 0.62137
                        Else 'm -> ft translation
                            .FibreCableLength = .FibreCableLength * 3.28083
                        End If
                    End If
                Else 'metric unit and previous setting is English unit
                    If CBool(KITSApplication.International(XlApplicationInternational.xlMetric)) Then 'metric unit
                        If .KLengthUnit Then 'mile -> km translation 
                            .FibreCableLength = .FibreCableLength * 1.60934
                        Else 'ft -> m translation
                            ' For example, code 20 with 300 stored, read under a metric locale,
                            ' becomes 300 × 0.30479 = 91.437.
                            .FibreCableLength = .FibreCableLength * 0.30479
                        End If
                    End If
                End If
            End If
            .TotalSplices = GetVariable0("Number of Splices", 0)
            .NumberOfConnectors = GetVariable0("Number of Connectors", 2)
            .NumberOfDevices = GetVariable0("Number of Devices", 0)
        End With
        TaltaDor.ThisWorkbook.LTWLDisplay.iWavelen1 = GetVariable0("Loss Testing Wavelength 1", 0)
        TaltaDor.ThisWorkbook.LTWLDisplay.iWavelen2 = GetVariable0("Loss Testing Wavelength 2", 1)
        With TaltaDor.ThisWorkbook.m_SecureData
            .bSecureData = IIf(GetVariable("Secure Data") = "TRUE", True, False)
            .bDataIsSecure = IIf(GetVariable("Data Is Secure") = "TRUE", True, False)
        End With
    End Sub
    ''' <summary>
    ''' Fills the general pass/fail fields in place; -1 marks no standard and no formula selected
    ''' when those keys are absent.
    ''' </summary>
    Sub GetHiddenSettingFormula(ByRef PassFailData As PassFailSettingData)
        PassFailData.iStandardIndex = GetVariable0("Standard Selected", -1)
        PassFailData.PassFailFormula = GetVariable0("Pass Fail Formula", -1)
        'standard setting index
        PassFailData.SL = GetVariable0("Splice Loss", 0.1)
        PassFailData.CT = GetVariable0("Connector Loss", 0.4)
        PassFailData.CL = GetVariable0("Connector Loss Other", 0.4)
        PassFailData.DL = GetVariable0("Device Loss", 4)
        PassFailData.UA = GetVariable0("Uncertainty Allowance", 0)
        ' True only when the stored value is exactly 1.
        PassFailData.AvePassFailIL = IIf(GetVariable0("2 Way Average", 0) = 1, True, False)
    End Sub

    ''' <summary>
    ''' Finds the 1-based slot whose stored wavelength equals dWave and returns its stored limits,
    ''' or built-in defaults for dWave when no slot matches.
    ''' </summary>
    Function FillPassFailSettingWL(ByVal dWave As Integer) As PassFailSettingWLData
        Dim bFoundWave As Boolean = False
        FillPassFailSettingWL = Nothing
        For i As Integer = 1 To GetVariable0("Number of Wavelengths", 2)
            ' The lookup falls back to 1310 or 1550, so a slot can match even though no wavelength
            ' is stored for it.
            If GetVariable0("Wavelength " & i, IIf(i = 1, 1310, 1550)) = dWave Then
                ' Re-reads with a fallback of 0 to tell a stored match from one that only matched
                ' the default: with no "Wavelength 1" key and dWave 1310, slot 1 matches, this
                ' reads 0, and the defaults are used.
                If Not GetVariable0("Wavelength " & i, 0) > 0 Then Exit For
                FillPassFailSettingWL = GetHiddenSettingWL(i)
                bFoundWave = True
                Exit For
            End If
        Next i
        If Not bFoundWave Then
            FillPassFailSettingWL = GetDefaultSettingWL(dWave)
        End If
    End Function

    ''' <summary>
    ''' Builds limits from constants alone: FA from GetDefaultFA, ML 3.5, OL 20 for 850 and 1300 and
    ''' 35 otherwise, SimpleLimit 20, and SimpleLimitR equal to OL.
    ''' </summary>
    Private Function GetDefaultSettingWL(ByVal iWave As Integer) As PassFailSettingWLData
        GetDefaultSettingWL = Nothing
        GetDefaultSettingWL.FA = GetDefaultFA(iWave)
        GetDefaultSettingWL.ML = 3.5
        Select Case iWave
            Case 850, 1300
                GetDefaultSettingWL.OL = 20
            Case Else
                GetDefaultSettingWL.OL = 35 'changed due to customer feedback 09/23/09
        End Select
        GetDefaultSettingWL.SimpleLimit = 20
        GetDefaultSettingWL.SimpleLimitR = GetDefaultSettingWL.OL
    End Function

    ''' <summary>
    ''' Reads the per-slot keys with suffix iWave; each missing key falls back to a default worked
    ''' out from the wavelength stored in that slot, not from the one the caller was looking for.
    ''' </summary>
    Private Function GetHiddenSettingWL(ByVal iWave As Integer) As PassFailSettingWLData
        'index is 1-based
        Dim tmpWave As Integer
        GetHiddenSettingWL = Nothing
        tmpWave = GetVariable0("Wavelength " & iWave, 0)
        With GetHiddenSettingWL
            .FA = GetVariable0("Fiber Attenuation " & iWave, GetDefaultFA(tmpWave))
            .ML = GetVariable0("Max Loss " & iWave, 3.5)
            .OL = GetVariable0("ORL Loss " & iWave, GetDefaultOL(tmpWave))
            .SimpleLimit = GetVariable0("Simple Limit " & iWave, 20)
            .SimpleLimitR = GetVariable0("ORL Limit " & iWave, GetDefaultOL(tmpWave))
        End With
    End Function

    ''' <summary>
    ''' Returns fixed values for 850 and 1300; any other wavelength is computed, by a sum of two
    ''' exponentials up to 1383 and by a fourth-order polynomial above, rounded to two decimals.
    ''' </summary>
    Private Function GetDefaultFA(ByVal dWave As Double) As Double
        'Wavelength data from AFOCS-0006 rev 1
        Dim bMetric As Boolean = KITSApplication.International(XlApplicationInternational.xlMetric)
        ' 2014-10-02 added model and replaced the FA table
        Select Case dWave
            Case 850
                Return 3
            Case 1300
                Return 0.7
            Case Else
                'calculate using the model
                Const A1 As Double = 0.003687
                Const B1 As Double = -0.00444
                Const C1 As Double = -1200.002152
                Const D1 As Double = -0.70468

                'use another formula
                Const A2 As Double = 20.21895077
                Const B2 As Double = -0.02766
                Const C2 As Double = 0.0000132553
                Const D2 As Double = -0.0000000039095
                Const E2 As Double = 0.00000000000096188

                Dim Y As Double

                If dWave <= 1383 Then
                    ' For 1310: 0.5·e^0.40556 + 0.5·e^-0.48839 - 0.70468 ≈ 0.75007 + 0.30681 -
                    ' 0.70468 = 0.3522, rounded to 0.35.
                    Y = 0.5 * Math.Exp(A1 * (dWave + C1)) + 0.5 * Math.Exp(B1 * (dWave + C1)) + D1
                Else
                    ' For 1550: 20.21895 - 42.873 + 31.84586 - 14.55849 + 5.55198 ≈ 0.1853,
                    ' rounded to 0.19.
                    Y = A2 + B2 * dWave + _
                        C2 * dWave ^ 2 + _
                        D2 * dWave ^ 3 + _
                        E2 * dWave ^ 4
                End If
                Return Math.Round(Y, 2)
        End Select
    End Function

    ''' <summary>
    ''' Same 20/35 split as GetDefaultSettingWL uses for its limits.
    ''' </summary>
    Private Function GetDefaultOL(ByVal iWave As Integer) As Double
        Select Case iWave
            Case 850, 1300
                Return 20
            Case Else
                Return 35
        End Select
    End Function

    ''' <summary>
    ''' Writes every setting back under the names LoadHiddenSettings reads; values are passed to
    ''' SetVariable's String parameter, so numbers and Booleans are stored as text, and the change
    ''' flag is raised only for values that differ.
    ''' </summary>
    Sub SaveParametersInHidden()
        'write the variables back to the hidden sheet
        SetVariable("View Project Area", IIf(TaltaDor.ThisWorkbook.m_Prefs.ShowProjectSection, "TRUE", "FALSE"))
        SetVariable("View Cable Area", IIf(TaltaDor.ThisWorkbook.m_Prefs.ShowCableDetails, "TRUE", "FALSE"))
        SetVariable("View Formula Area", IIf(TaltaDor.ThisWorkbook.m_Prefs.ShowFormulaSection, "TRUE", "FALSE"))
        SetVariable("View Summary Area", IIf(TaltaDor.ThisWorkbook.m_Prefs.ShowSummarySection, "TRUE", "FALSE"))
        '1171 Protect Manual Entry Feature
        SetVariable("Protect Manual Entry", IIf(TaltaDor.ThisWorkbook.m_Prefs.ProtectManualEntry, "TRUE", "FALSE"))
        SetVariable("Show Latest Logging", IIf(TaltaDor.ThisWorkbook.m_Prefs.ShowBottomLogArea, "TRUE", "FALSE")) ' from Log Test Data

        With TaltaDor.ThisWorkbook.m_Settings
            SetVariable("Fiber Test Directions", .TestDirections)
            SetVariable("Meter Has Ref From", .RefLocation) 'column (1-based)
            SetVariable("Connected Meter From", .ConnectedMeter)
            SetVariable("Terminal A Name", .TerminalA.TerminalName)
            SetVariable("Terminal B Name", .TerminalB.TerminalName)
            SetVariable("Num Char Display", CStr(.NumCharDisplay))
            SetVariable("Auto Use Meter Reading", IIf(.UseLossReading, "TRUE", "FALSE"))
            SetVariable("Auto Use Meter Ref", IIf(.UseReference, "TRUE", "FALSE"))
            SetVariable("Meter Use", IIf(.UseORLReading, "TRUE", "FALSE"))
            SetVariable("Enable Hold Form", IIf(.EnableRemoteHold, "TRUE", "FALSE"))
            SetVariable("Number of Wavelengths", .NumOfWavelength)
        End With

        With TaltaDor.ThisWorkbook.m_CableDetails
            SetVariable("Fiber Count", .FibreCount)
            SetVariable("Fiber ID Start A", .FibreIDStart1)
            SetVariable("Fiber ID Start B", .FibreIDStart2)
            SetVariable("Fiber ID Consecutive", IIf(.FibreIDConsecutive, 1, 0))
            SetVariable("Fiber Type", .FibreType)
            SetVariable("A Connector Type", .ConnectorTypeA)
            SetVariable("B Connector Type", .ConnectorTypeB)
            SetVariable("Reference Cords", .ReferenceCords)
            SetVariable("Fiber Length Parameter", .FibreCableLength)
            ' Encodes the unit as described in LoadHiddenSettings: a metric locale with
            ' KLengthUnit set stores 11, a non-metric one without it stores 20.
            Dim cableLengthUnit As Integer = IIf(KITSApplication.International(XlApplicationInternational.xlMetric), 10, 20)
            cableLengthUnit += IIf(.KLengthUnit, 1, 0)
            SetVariable("Fiber Length Unit", cableLengthUnit)
            SetVariable("Number of Splices", .TotalSplices)
            SetVariable("Number of Connectors", .NumberOfConnectors)
            SetVariable("Number of Devices", .NumberOfDevices)
        End With
        ' Writes the pass/fail fields and the per-wavelength keys before the display wavelength
        ' selection is saved.
        SaveWavelengthSettings()
        SetVariable("Loss Testing Wavelength 1", TaltaDor.ThisWorkbook.LTWLDisplay.iWavelen1)
        SetVariable("Loss Testing Wavelength 2", TaltaDor.ThisWorkbook.LTWLDisplay.iWavelen2)

        With TaltaDor.ThisWorkbook.m_SecureData
            SetVariable("Secure Data", IIf(.bSecureData, "TRUE", "FALSE"))
            SetVariable("Data Is Secure", IIf(.bDataIsSecure, "TRUE", "FALSE"))
        End With
    End Sub

    ''' <summary>
    ''' Per-slot keys use a 1-based suffix ("Wavelength 1", "Max Loss 1", ...) to match
    ''' GetHiddenSettingWL. An ArgumentException ends the writes at that point without any report,
    ''' leaving the keys already written in place.
    ''' </summary>
    Friend Sub SaveWavelengthSettings()
        Try
            With TaltaDor.ThisWorkbook.m_Settings
                SetVariable("Pass Fail Formula", .PassFail.PassFailFormula)
                SetVariable("Standard Selected", .PassFail.iStandardIndex)
                SetVariable("Splice Loss", .PassFail.SL)
                SetVariable("Connector Loss", .PassFail.CT)
                SetVariable("Connector Loss Other", .PassFail.CL)
                SetVariable("Device Loss", .PassFail.DL)
                SetVariable("Uncertainty Allowance", .PassFail.UA)
                SetVariable("2 Way Average", IIf(.PassFail.AvePassFailIL = True, 1, 0))
                For Wave As Integer = 0 To ThisWorkbook.m_Settings.NumOfWavelength - 1
                    SetVariable("Wavelength " & Wave + 1, ThisWorkbook.m_Settings.Wavelength(Wave))
                    SetVariable("Fiber Attenuation " & Wave + 1, .PassFail.WL(Wave).FA)
                    SetVariable("Max Loss " & Wave + 1, .PassFail.WL(Wave).ML)
                    SetVariable("ORL Loss " & Wave + 1, .PassFail.WL(Wave).OL)
                    SetVariable("Simple Limit " & Wave + 1, .PassFail.WL(Wave).SimpleLimit)
                    SetVariable("ORL Limit " & Wave + 1, .PassFail.WL(Wave).SimpleLimitR)
                Next
            End With
        Catch ae As ArgumentException

        End Try
    End Sub

    ''' <summary>
    ''' Reads through the shared m_hidden instance rather than this one; any exception or any value
    ''' other than exactly "V4.15" gives False.
    ''' </summary>
    Function CheckWorkbookVersion() As Boolean
        'verify that the workbook is the correct version (based on the hidden "Version" parameter)
        ' This prevents loading an old workbook in the new system

        Dim strVers As String = ""
        CheckWorkbookVersion = False
        Try
            strVers = TaltaDor.ThisWorkbook.m_hidden.GetVariable("Version")
            If strVers = "V4.15" Then
                Return True
            End If
        Catch ex As Exception
        End Try
    End Function
    ''' <summary>
    ''' Binds the "Hidden" sheet of KITSWorkbook; on failure the error is reported with code 2 and
    ''' the field stays Nothing.
    ''' </summary>
    Sub New()
        Try
            mysheet = KITSWorkbook.Sheets("Hidden")
        Catch ex As Exception
            WelsaNix.General.GerrorMessenger(ModNum, 2, ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Releases the sheet's COM reference and forces a collection so Excel can drop it; the field
    ''' must not be used afterwards.
    ''' </summary>
    Overridable Sub Dispose()
        If System.Runtime.InteropServices.Marshal.IsComObject(mysheet) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(mysheet)
        GC.Collect()
    End Sub

End Class
End Namespace
