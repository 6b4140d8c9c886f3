' Parses a measurement CSV file, which the caller has already opened as a VB file number, into the
' shared General.CsvDataRow table and ReportLogParas. ReadCsvReportData reads the first long line
' and picks a format from the tag text in it. It then checks that format's column header and hands
' each later line to a per-format row reader, which fills one CsvDataRow entry.
' ReadInKI2X00DataRow is the reader for both KI2X00 layouts. The caller and the readers share the
' row index and the running wavelength count iWL, so lines must be read in file order.
Imports LanreLix

Namespace TaltaDor
Partial Public Class LiveData

    ''' <summary>
    ''' Returns the accumulated problem text, and an empty string means the file was accepted. The
    ''' table type and row count are left in General.t_CsvType and General.iCsvDataCnt. Row data
    ''' goes to General.CsvDataRow, and serial number, wavelengths and fibre count go to
    ''' ReportLogParas.
    ''' </summary>
    Public Function ReadCsvReportData(iLogFile As Integer) As String
        Dim msg As String
        ' iWL is the number of distinct wavelengths collected so far. Row readers update it by
        ' reference across all rows. iStartOfRepeats holds the index of the last row containing
        ' "xcheck".
        Dim j, iWL, iStartOfRepeats, iRptLine, iNumOfFields, k As Integer
        Dim IsWavValid As Boolean
        Dim strInput As String
        Dim sTemp As String = ""
        Dim sSerialNo As String

        iStartOfRepeats = 0
        iWL = 0
        msg = ""

        'using max number of lines in 25 km cable with 2 fibers
        ReDim General.CsvDataRow(10000)
        ' CsvDataRow now has indices 0 to 10000, which covers every j the read loops below can
        ' reach (0 to 9999). The type stays None unless a header check passes.
        General.iCsvDataCnt = 0
        General.t_CsvType = WelsaNix.CsvType.None

        Try
            'read csv data files
            'the length of data in one line should be longer than 40 characters
            strInput = LineInput(iLogFile)
            ' Only one short leading line is skipped, so a file that starts with two short lines
            ' is judged by its second one.
            If Len(strInput) < 40 Then strInput = LineInput(iLogFile)
            ' The format is chosen by the first tag found, in this order. A line that matches none
            ' of them falls to the final Else.
            If InStr(strInput, "Memory Image from KI2X00") > 0 Then
                'Read in KI2X00 live data to screen
                j = InStr(strInput, "SN:") + 3
                iRptLine = InStr(strInput, "Time")
                If j > 3 And iRptLine > j Then
                    ' Takes the text between "SN:" and "Time". For "ABC SN:12 Time" j is 8 and
                    ' iRptLine is 11, so Left gives "ABC SN:12 " and Right of 3 gives "12 ",
                    ' trimmed to "12". If "SN:" is missing, j is 3 and the serial is left
                    ' unchanged.
                    sSerialNo = Trim(Microsoft.VisualBasic.Right(Microsoft.VisualBasic.Left(strInput, iRptLine - 1), iRptLine - j))
                    ReportLogParas.MeterSN = sSerialNo
                End If
                'read wavelength paras here
                ReDim ReportLogParas.Wavelength(100)
                ' Reads at most three lines and stops at the first one with 40 or more characters.
                ' If all three are short, the third is still tested as the header below and fails.
                For j = 1 To 3
                    strInput = LineInput(iLogFile)
                    If Len(strInput) < 40 Then
                        Continue For
                    Else
                        Exit For
                    End If
                Next
                'read column header here
                If (InStr(strInput, "Mem") <= 0 Or InStr(strInput, "ID_Tag") <= 0 Or InStr(strInput, "RemSN") <= 0) Then
                    ' The header is rejected if any one of Mem, ID_Tag or RemSN is missing. No
                    ' rows are read and the type stays None.
                    msg = "Incorrect data column header: " & vbNewLine _
                             & "        " & strInput & vbNewLine
                    Exit Try
                End If
                'all tests pass. 
                'read live data from csv file
                General.t_CsvType = WelsaNix.CsvType.KI2X00
                For j = 0 To 9999
                    ' Because the count follows j, at EOF it equals the number of data lines read.
                    ' If 10000 lines are read without reaching EOF, the loop ends with the count
                    ' at 9999 and without setting FibreCount.
                    General.iCsvDataCnt = j
                    If EOF(iLogFile) Then
                        'check cross check here
                        If iStartOfRepeats >= 2 Then General.iCsvDataCnt = iStartOfRepeats - 1
                        IsWavValid = False
                        ' Only the first wavelength slot of each counted row is tested. One
                        ' positive value anywhere is enough.
                        For k = 0 To General.iCsvDataCnt - 1
                            If General.CsvDataRow(k).Wl(0).Wav > 0 Then
                                IsWavValid = True
                                Exit For
                            End If
                        Next
                        ReportLogParas.CableDetail.FibreCount = General.iCsvDataCnt
                        If Not IsWavValid Then
                            msg = msg & "No valid wavelength in the csv data file." & vbNewLine
                        End If
                        Exit Try
                    Else
                        strInput = LineInput(iLogFile)
                        'read a data row into General.CsvDataRow
                        sTemp = ReadInKI2X00DataRow(j, strInput, iWL)
                        ' A row reader error stops reading. Rows already parsed stay in the table,
                        ' and the count equals the failing row's index.
                        If sTemp <> "" Then
                            msg = msg & "KI2X00 format. Data error in row (" & j & "): " & sTemp & vbNewLine & strInput & vbNewLine
                            Exit Try
                        End If
                        ' A later "xcheck" line overwrites an earlier one, so the cut above uses
                        ' the last occurrence.
                        If InStr(strInput, "xcheck") > 0 Then iStartOfRepeats = j
                    End If
                Next
            ElseIf InStr(strInput, "Live Data from KITS4.15") > 0 Then
                'Read live data to screen
                'read wavelength paras here
                ReDim ReportLogParas.Wavelength(4)
                ' This format holds five wavelength slots (0 to 4), unlike the 101 used by the
                ' KI2X00 layouts.
                ReDim ReportLogParas.PassFail.WL(4)
                'read test paras from format file lines 2 - lines 86
                sTemp = CheckInTestParas(iLogFile)
                ' A parameter error is shown in a message box and not added to msg. The returned
                ' text then carries only the no-data note added in Finally.
                If sTemp <> "" Then
                    MsgBox(strInput & ": " & ctlToolbar.GetString("LiveDataMsg9.Text") & vbLf & vbLf & sTemp)
                    Exit Try
                End If
                ' Skips the line between the test parameters and the column header.
                strInput = LineInput(iLogFile)
                'read column header here
                strInput = LineInput(iLogFile)
                ' The whole header sequence must appear exactly as written, spaces included.
                If InStr(strInput, "FibreA, FibreB, Length, NS, NC, MemA, MemB, ID_TagA, ID_TagB") <= 0 Then
                    msg = "Incorrect data column header: " & vbNewLine _
                             & "        " & strInput & vbNewLine
                    Exit Try
                End If
                'all tests pass. 
                General.t_CsvType = WelsaNix.CsvType.KITS415
                'read live data from csv file
                For j = 0 To 9999
                    General.iCsvDataCnt = j

                    If EOF(iLogFile) Then
                        If iStartOfRepeats >= 2 Then General.iCsvDataCnt = iStartOfRepeats - 1
                        ' FibreCount is set before the wavelength check here and after it in the
                        ' other branches; the result is the same.
                        ReportLogParas.CableDetail.FibreCount = General.iCsvDataCnt
                        'check cross check here
                        IsWavValid = False
                        For k = 0 To General.iCsvDataCnt - 1
                            If General.CsvDataRow(k).Wl(0).Wav > 0 Then
                                IsWavValid = True
                                Exit For
                            End If
                        Next
                        If Not IsWavValid Then
                            msg = msg & "No valid wavelength in the csv data file." & vbNewLine
                        End If
                        Exit Try
                    Else
                        strInput = LineInput(iLogFile)
                        'read a data row into General.CsvDataRow
                        sTemp = ReadInKITS415DataRow(j, strInput, iWL)
                        If sTemp <> "" Then
                            msg = msg & "KITS4.15 format. Data error in row (" & j & "): " & sTemp & vbNewLine & strInput & vbNewLine
                            Exit Try
                        End If
                        If InStr(strInput, "xcheck") > 0 Then iStartOfRepeats = j
                    End If
                Next
            ElseIf InStr(strInput, "Save csv output") > 0 Then
                'read csv data from a file with multiple memories
                If InStr(strInput, "from KI2X00") > 0 Then
                    'Save csv output from KI2X00
                    j = InStr(strInput, "SN:") + 3
                    iRptLine = InStr(strInput, "Time")
                    If j > 3 And iRptLine > j Then
                        ' Same serial extraction as in the memory image branch, between "SN:" and
                        ' "Time".
                        sSerialNo = Trim(Microsoft.VisualBasic.Right(Microsoft.VisualBasic.Left(strInput, iRptLine - 1), iRptLine - j))
                        ReportLogParas.MeterSN = sSerialNo
                    End If
                    'read wavelength paras here
                    ReDim ReportLogParas.Wavelength(100)
                    For j = 1 To 3
                        strInput = LineInput(iLogFile)
                        If Len(strInput) < 40 Then
                            Continue For
                        Else
                            Exit For
                        End If
                    Next
                    'read column header here
                    If (InStr(strInput, "Mem, Date, Time, Type, ID_Tag, RemSN, Wl1, Pwr1, Ref1") <= 0) Then
                        ' This layout needs the full Type-column header, which is stricter than
                        ' the three-name check used for memory images.
                        msg = "Incorrect data column header: " & vbNewLine _
                                 & "        " & strInput & vbNewLine
                        Exit Try
                    End If
                    'all tests pass. 
                    General.t_CsvType = WelsaNix.CsvType.SaveCsvKI2X00
                    'read live data from csv file
                    For j = 0 To 9999
                        General.iCsvDataCnt = j
                        If EOF(iLogFile) Then
                            If iStartOfRepeats >= 2 Then General.iCsvDataCnt = iStartOfRepeats - 1
                            'check cross check here
                            IsWavValid = False
                            For k = 0 To General.iCsvDataCnt - 1
                                If General.CsvDataRow(k).Wl(0).Wav > 0 Then
                                    IsWavValid = True
                                    Exit For
                                End If
                            Next
                            ReportLogParas.CableDetail.FibreCount = General.iCsvDataCnt
                            If Not IsWavValid Then
                                msg = msg & "No valid wavelength in the csv data file." & vbNewLine
                            End If
                            Exit Try
                        Else
                            strInput = LineInput(iLogFile)
                            'read a data row into General.CsvDataRow
                            sTemp = ReadInKI2X00DataRow(j, strInput, iWL)
                            If sTemp <> "" Then
                                msg = msg & "Save csv KI2X00 format. Data error in row (" & j & "): " & sTemp & vbNewLine & strInput & vbNewLine
                                Exit Try
                            End If
                            If InStr(strInput, "xcheck") > 0 Then iStartOfRepeats = j
                        End If
                    Next
                ElseIf InStr(strInput, "from KI Meter") > 0 Then
                    'Read in data save in csv file from the KI Meter
                    j = InStr(strInput, "SN:") + 3
                    iRptLine = InStr(strInput, "Time")
                    If j > 3 And iRptLine > j Then
                        sSerialNo = Trim(Microsoft.VisualBasic.Right(Microsoft.VisualBasic.Left(strInput, iRptLine - 1), iRptLine - j))
                        ReportLogParas.MeterSN = sSerialNo
                    End If
                    'read wavelength paras here
                    ReDim ReportLogParas.Wavelength(100)
                    For j = 1 To 3
                        strInput = LineInput(iLogFile)
                        If Len(strInput) < 40 Then
                            Continue For
                        Else
                            Exit For
                        End If
                    Next
                    'read column header here
                    If (InStr(strInput, "Mem, Date, Time, ID_Tag, RemSN, Length, Wl1, Pwr1, Ref1") <= 0) Then
                        ' The KI Meter header has Length before the wavelength groups, so its rows
                        ' go to a different reader.
                        msg = "Incorrect data column header: " & vbNewLine _
                                 & "        " & strInput & vbNewLine
                        Exit Try
                    End If
                    'all tests pass. 
                    General.t_CsvType = WelsaNix.CsvType.SaveCsvKIMeter
                    'read live data from csv file
                    For j = 0 To 9999
                        General.iCsvDataCnt = j
                        If EOF(iLogFile) Then
                            If iStartOfRepeats >= 2 Then General.iCsvDataCnt = iStartOfRepeats - 1
                            ReportLogParas.CableDetail.FibreCount = General.iCsvDataCnt
                            'check cross check here
                            IsWavValid = False
                            For k = 0 To General.iCsvDataCnt - 1
                                If General.CsvDataRow(k).Wl(0).Wav > 0 Then
                                    IsWavValid = True
                                    Exit For
                                End If
                            Next
                            If Not IsWavValid Then
                                msg = msg & "No valid wavelength in the csv data file." & vbNewLine
                            End If
                            Exit Try
                        Else
                            strInput = LineInput(iLogFile)
                            'read a data row into General.CsvDataRow
                            sTemp = ReadInKITSCSV7000DataRow(j, strInput)

                            ' The KI Meter reader takes no iWL, so this branch does not extend the
                            ' count of wavelengths collected through iWL.
                            If sTemp <> "" Then
                                msg = msg & "Save csv KI Meter format. Data error in row (" & j & "): " & sTemp & vbNewLine & strInput & vbNewLine
                                Exit Try
                            End If
                            If InStr(strInput, "xcheck") > 0 Then iStartOfRepeats = j
                        End If
                    Next
                Else
                    ' An unknown Save csv variant is only reported in a message box. The returned
                    ' text gets just the no-data note from Finally.
                    MsgBox("Unknown csv input file data format: " & vbNewLine & strInput, vbCritical)
                End If
            ElseIf InStr(strInput, "Fiber, Lambda, Reading, Ref") > 0 Then
                ' Older Save csv layouts are refused with a message box, and no rows are read.
                MsgBox("This data format is from an old version of Save csv which is not supported in KITS V4.15" & vbNewLine &
                       "Please update to a newer version of Save csv.", vbCritical)
            ElseIf InStr(strInput, "Mem, Date, Time, Type, ID_Tag") > 0 Then
                MsgBox("This data format is from an old version of Save csv which is not supported in KITS V4.15" & vbNewLine &
                       "Please update to a newer version of Save csv.", vbCritical)
            ElseIf InStr(strInput, "Live Data from KITS.NBN") > 0 Then
                ' The NBN format has no serial number line, and ReportLogParas.Wavelength is not
                ' resized in this branch.
                For j = 1 To 3
                    strInput = LineInput(iLogFile)
                    If Len(strInput) < 40 Then
                        Continue For
                    Else
                        Exit For
                    End If
                Next

                'read column header here
                If (InStr(strInput, "CableID, Wavelen, FibreID1, LossA1, LossB1,") <= 0) Then
                    msg = "Incorrect data column header: " & vbNewLine _
                             & "        " & strInput & vbNewLine
                    Exit Try
                End If
                'all tests pass. 
                General.t_CsvType = WelsaNix.CsvType.KITSNBN
                ' Integer division by 3. With two leading columns followed by three columns per
                ' fibre, 2 + 3n fields give n. For example, 14 fields give 14 \ 3 = 4.
                iNumOfFields = WelsaNix.General.NumOfFields(strInput, ",") \ 3
                'read live data from csv file
                For j = 0 To 9999
                    ' Unlike the other branches, NBN applies no "xcheck" cut and does not set
                    ' FibreCount.
                    General.iCsvDataCnt = j
                    If EOF(iLogFile) Then
                        'check cross check here
                        IsWavValid = False
                        For k = 0 To General.iCsvDataCnt - 1
                            ' Without Exit For the loop visits every row, but the outcome is the
                            ' same as stopping at the first positive wavelength.
                            If General.CsvDataRow(k).Wl(0).Wav > 0 Then IsWavValid = True
                        Next
                        If Not IsWavValid Then
                            msg = msg & "No valid wavelength in the csv data file." & vbNewLine
                        End If
                        Exit Try
                    Else
                        strInput = LineInput(iLogFile)
                        'read a data row into General.CsvDataRow
                        sTemp = ReadInKITSNBNDataRow(General.iCsvDataCnt, iNumOfFields, strInput)
                        If sTemp <> "" Then
                            msg = msg & "KITS.NBN format. Data error in row (" & j & "): " & sTemp & vbNewLine & strInput & vbNewLine
                            Exit Try
                        End If
                    End If

                Next
            Else
                ' Reached when the first long line carries none of the known tags. No rows are
                ' read.
                msg = msg & "Incorrect file tag:" & vbNewLine & strInput & vbNewLine
            End If

        Catch ex As Exception
            ' The exception text is put before any messages gathered so far, so the earlier row or
            ' header messages still follow it.
            msg = "Exception: " & ex.ToString & vbNewLine & msg
            Exit Try
        Finally
            ' Finally runs after every Exit Try and after Catch. The count is zero when EOF comes
            ' before the first data row, or when the file was rejected before a read loop started.
            If General.iCsvDataCnt = 0 Then msg = msg & "No valid data row in the .csv input file." & vbNewLine
        End Try

        ' Callers can treat an empty result as success; any text is meant to be shown to the user.
        ReadCsvReportData = msg

    End Function

    'The following function is just for report.
    'sCsvInput is a string with comma separated values
    'iCsv is the n_th "row" of data
    Private Function ReadInKI2X00DataRow(iCsv As Integer, sCsvInput As String, ByRef iWL As Integer) As String
        Dim iNumOfFields As Integer
        Dim i, j As Integer
        Dim sTemp As String
        Dim msg As String
        msg = ""
        ' Fields are counted and fetched with the comma separator only, so quoted commas are not
        ' treated specially.
        iNumOfFields = WelsaNix.General.NumOfFields(sCsvInput, ",")
        ' Lines with fewer than 7 fields are skipped without an error. The caller still counts
        ' them as rows, and their entry stays as the caller's ReDim left it.
        If iNumOfFields < 7 Then
            Return ""
        End If
        ' Each accepted row gets a fresh five-slot wavelength array, which replaces any earlier
        ' contents at this index.
        ReDim General.CsvDataRow(iCsv).Wl(4)
        ' Every slot starts with wavelength 0 and -99 readings, so fields that are missing or not
        ' numeric keep these markers.
        For i = 0 To 4
            General.CsvDataRow(iCsv).Wl(i).Wav = 0
            General.CsvDataRow(iCsv).Wl(i).PwrA = -99
            General.CsvDataRow(iCsv).Wl(i).PwrB = -99
            General.CsvDataRow(iCsv).Wl(i).RefA = -99
            General.CsvDataRow(iCsv).Wl(i).RefB = -99
            General.CsvDataRow(iCsv).Wl(i).OrlA = -99
            General.CsvDataRow(iCsv).Wl(i).OrlB = -99
            General.CsvDataRow(iCsv).Wl(i).Nom = -99
        Next
        ' Fields 1 to 6 are row identity. From field 7 on, each group of four (wavelength, power,
        ' reference, nominal) fills Wl(0) to Wl(3) in turn.
        For i = 1 To iNumOfFields
            sTemp = WelsaNix.General.GetField(i, sCsvInput, ",")
            ' An empty field leaves the default for that position, and later fields keep their
            ' positions.
            If sTemp = "" Then Continue For
            With General.CsvDataRow(iCsv)
                Select Case i
                    Case 1
                        .MemA = sTemp
                    Case 2
                        ' Date and time are stored only in the first wavelength slot.
                        .Wl(0).Dat = sTemp
                    Case 3
                        .Wl(0).Tim = sTemp
                    Case 4
                        .Type = sTemp
                    Case 5
                        .ID_TagA = sTemp
                    Case 6
                        .RemSN = sTemp
                    Case 7
                        ' A numeric wavelength is added to ReportLogParas.Wavelength only if it is
                        ' not already among the first iWL entries. Rows with 1310, 1550 and then
                        ' 1310, 1625 leave the list as 1310, 1550, 1625 with iWL = 3.
                        If IsNumeric(sTemp) Then
                            .Wl(0).Wav = sTemp
                            j = -1
                            For k = 0 To iWL - 1
                                If (.Wl(0).Wav = ReportLogParas.Wavelength(k)) Then j = k
                            Next
                            If j = -1 Then
                                ' The caller sized this list to indices 0 to 100, so it can hold
                                ' at most 101 distinct wavelengths.
                                ReportLogParas.Wavelength(iWL) = .Wl(0).Wav
                                iWL = iWL + 1
                            End If
                        End If
                    Case 8
                        ' Power is stored in the A-side field only; the B-side and ORL fields keep
                        ' -99 for this format.
                        If IsNumeric(sTemp) Then .Wl(0).PwrA = sTemp
                    Case 9
                        If IsNumeric(sTemp) Then .Wl(0).RefA = sTemp
                    Case 10
                        If IsNumeric(sTemp) Then .Wl(0).Nom = sTemp
                    Case 11
                        If IsNumeric(sTemp) Then
                            .Wl(1).Wav = sTemp
                            j = -1
                            For k = 0 To iWL - 1
                                If (.Wl(1).Wav = ReportLogParas.Wavelength(k)) Then j = k
                            Next
                            If j = -1 Then
                                ReportLogParas.Wavelength(iWL) = .Wl(1).Wav
                                iWL = iWL + 1
                            End If
                        End If
                    Case 12
                        If IsNumeric(sTemp) Then .Wl(1).PwrA = sTemp
                    Case 13
                        If IsNumeric(sTemp) Then .Wl(1).RefA = sTemp
                    Case 14
                        If IsNumeric(sTemp) Then .Wl(1).Nom = sTemp
                    Case 15
                        If IsNumeric(sTemp) Then
                            .Wl(2).Wav = sTemp
                            j = -1
                            For k = 0 To iWL - 1
                                If (.Wl(2).Wav = ReportLogParas.Wavelength(k)) Then
                                    j = k
                                End If
                            Next
                            If j = -1 Then
                                ReportLogParas.Wavelength(iWL) = .Wl(2).Wav
                                iWL = iWL + 1
                            End If
                        End If
                    Case 16
                        If IsNumeric(sTemp) Then .Wl(2).PwrA = sTemp
                    Case 17
                        If IsNumeric(sTemp) Then .Wl(2).RefA = sTemp
                    Case 18
                        If IsNumeric(sTemp) Then .Wl(2).Nom = sTemp
                    Case 19
                        If IsNumeric(sTemp) Then
                            .Wl(3).Wav = sTemp
                            j = -1
                            For k = 0 To iWL - 1
                                If (.Wl(3).Wav = ReportLogParas.Wavelength(k)) Then j = k
                            Next
                            If j = -1 Then
                                ReportLogParas.Wavelength(iWL) = .Wl(3).Wav
                                iWL = iWL + 1
                            End If
                        End If
                    Case 20
                        If IsNumeric(sTemp) Then .Wl(3).PwrA = sTemp
                    Case 21
                        If IsNumeric(sTemp) Then .Wl(3).RefA = sTemp
                    Case 22
                        If IsNumeric(sTemp) Then .Wl(3).Nom = sTemp
                    ' Fields after the 22nd are ignored, so Wl(4) always keeps its defaults.
                    Case Else
                End Select
            End With
        Next
        ' msg is never set to anything but empty in this reader.
        Return msg
    End Function


End Class
End Namespace
