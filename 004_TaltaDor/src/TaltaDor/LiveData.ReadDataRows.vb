' Parses comma-separated rows from test-instrument exports into the CsvDataRow array, and merges a
' saved report log back into the live workbook. There is one reader per export layout. Each reader
' walks the fields by 1-based position, copying text fields as they are and numeric fields only
' when IsNumeric accepts them. Errors come back as the exception text rather than being thrown,
' and an empty string means success. The first reader also builds the shared
' ReportLogParas.Wavelength list through its ByRef counter, and MergeReportData reads the open log
' file in sequence, expecting "[Test Data]" and then "[End]" markers.
Imports LanreLix

Imports Excel = Microsoft.Office.Interop.Excel

Namespace TaltaDor
Partial Public Class LiveData
    ''' <summary>
    ''' Parses one row of the longer layout: nine cable and fibre fields, then up to four nine-field
    ''' wavelength blocks (wavelength, PwrA, PwrB, RefA, RefB, OrlA, OrlB, date, time). iWL is the
    ''' number of distinct wavelengths already stored in ReportLogParas.Wavelength, and it is
    ''' updated in place so the caller can pass it to the next row.
    ''' </summary>
    Private Function ReadInKITS415DataRow(ByVal iCsv As Integer, ByVal sCsvInput As String, ByRef iWL As Integer) As String
        Dim i As Integer
        Dim sSplit As String
        Dim iNumI As Integer
        Dim j As Integer
        Dim iFound As Integer
        Dim sRet As String = ""
        iNumI = WelsaNix.General.NumOfFields(sCsvInput, ",")
        ' Rows with fewer than ten fields, such as blank lines or rows without a first wavelength,
        ' are left untouched and return "", so the return value alone does not separate them from
        ' parsed rows.
        If iNumI < 10 Then Return sRet
        ' ReDim without Preserve discards the row's previous slots and creates indices 0 to 4.
        ' Only 0 to 3 are filled below, so slot 4 always keeps the defaults set in the next loop.
        ReDim CsvDataRow(iCsv).Wl(4)
        ' Defaults mark readings that are absent: a missing or non-numeric field leaves -99 for
        ' power, reflectance and ORL, and -1000 for the wavelength.
        For i = 0 To 4
            CsvDataRow(iCsv).Wl(i).PwrA = -99
            CsvDataRow(iCsv).Wl(i).PwrB = -99
            CsvDataRow(iCsv).Wl(i).RefA = -99
            CsvDataRow(iCsv).Wl(i).RefB = -99
            CsvDataRow(iCsv).Wl(i).OrlA = -99
            CsvDataRow(iCsv).Wl(i).OrlB = -99
            CsvDataRow(iCsv).Wl(i).Wav = -1000
        Next
        Try
            ' Fields past 45 match no Case, so extra trailing columns are ignored.
            For i = 1 To iNumI
                sSplit = WelsaNix.General.GetField(i, sCsvInput, ",")
                Select Case i
                    Case 1 : CsvDataRow(iCsv).FibreA = sSplit
                    Case 2 : CsvDataRow(iCsv).FibreB = sSplit
                    Case 3
                        ' Length, splice and connector counts are not reset beforehand, so a
                        ' non-numeric value leaves whatever the row already held.
                        If IsNumeric(sSplit) Then CsvDataRow(iCsv).Length = sSplit
                    Case 4
                        If IsNumeric(sSplit) Then CsvDataRow(iCsv).NumSplices = sSplit
                    Case 5
                        If IsNumeric(sSplit) Then CsvDataRow(iCsv).NumConnectors = sSplit
                    Case 6 : CsvDataRow(iCsv).MemA = sSplit
                    Case 7 : CsvDataRow(iCsv).MemB = sSplit
                    Case 8 : CsvDataRow(iCsv).ID_TagA = sSplit
                    Case 9 : CsvDataRow(iCsv).ID_TagB = sSplit
                    Case 10 ' First Wave length
                        If IsNumeric(sSplit) Then
                            CsvDataRow(iCsv).Wl(0).Wav = sSplit
                            ' The scan covers the first iWL stored wavelengths without stopping
                            ' early; only whether iFound is still -1 matters. Example: stored
                            ' {1310, 1550} with iWL = 2 and a row value of 1625 finds no match, so
                            ' 1625 goes to index 2 and iWL becomes 3. A value of 1550 matches
                            ' index 1 and leaves iWL at 2.
                            iFound = -1
                            For j = 0 To iWL - 1
                                If CsvDataRow(iCsv).Wl(0).Wav = ReportLogParas.Wavelength(j) Then
                                    iFound = j
                                End If
                            Next j
                            If iFound = -1 Then
                                ' New wavelengths are appended at index iWL, so
                                ' ReportLogParas.Wavelength must be sized for every distinct
                                ' wavelength the rows can contain.
                                ReportLogParas.Wavelength(iWL) = CsvDataRow(iCsv).Wl(0).Wav
                                iWL = iWL + 1
                            End If
                        End If
                    ' The blocks repeat every nine fields: block k (0-based) starts at field 10 +
                    ' 9k. For example, the fourth wavelength is field 37 and its time is field 45.
                    Case 11
                        If IsNumeric(sSplit) Then CsvDataRow(iCsv).Wl(0).PwrA = sSplit
                    Case 12
                        If IsNumeric(sSplit) Then CsvDataRow(iCsv).Wl(0).PwrB = sSplit
                    Case 13
                        If IsNumeric(sSplit) Then CsvDataRow(iCsv).Wl(0).RefA = sSplit
                    Case 14
                        If IsNumeric(sSplit) Then CsvDataRow(iCsv).Wl(0).RefB = sSplit
                    Case 15
                        If IsNumeric(sSplit) Then CsvDataRow(iCsv).Wl(0).OrlA = sSplit
                    Case 16
                        If IsNumeric(sSplit) Then CsvDataRow(iCsv).Wl(0).OrlB = sSplit
                    ' Date and time are stored as raw text without any check.
                    Case 17 : CsvDataRow(iCsv).Wl(0).Dat = sSplit
                    Case 18 : CsvDataRow(iCsv).Wl(0).Tim = sSplit

                    ' Same register-if-unseen logic as the first block, applied to slot 1.
                    Case 19 ' Second Wave length
                        If IsNumeric(sSplit) Then
                            CsvDataRow(iCsv).Wl(1).Wav = sSplit
                            iFound = -1
                            For j = 0 To iWL - 1
                                If CsvDataRow(iCsv).Wl(1).Wav = ReportLogParas.Wavelength(j) Then
                                    iFound = j
                                End If
                            Next j
                            If iFound = -1 Then
                                ReportLogParas.Wavelength(iWL) = CsvDataRow(iCsv).Wl(1).Wav
                                iWL = iWL + 1
                            End If
                        End If
                    Case 20
                        If IsNumeric(sSplit) Then CsvDataRow(iCsv).Wl(1).PwrA = sSplit
                    Case 21
                        If IsNumeric(sSplit) Then CsvDataRow(iCsv).Wl(1).PwrB = sSplit
                    Case 22
                        If IsNumeric(sSplit) Then CsvDataRow(iCsv).Wl(1).RefA = sSplit
                    Case 23
                        If IsNumeric(sSplit) Then CsvDataRow(iCsv).Wl(1).RefB = sSplit
                    Case 24
                        If IsNumeric(sSplit) Then CsvDataRow(iCsv).Wl(1).OrlA = sSplit
                    Case 25
                        If IsNumeric(sSplit) Then CsvDataRow(iCsv).Wl(1).OrlB = sSplit
                    Case 26 : CsvDataRow(iCsv).Wl(1).Dat = sSplit
                    Case 27 : CsvDataRow(iCsv).Wl(1).Tim = sSplit

                    ' Same logic for slot 2.
                    Case 28 ' Third Wave length
                        If IsNumeric(sSplit) Then
                            CsvDataRow(iCsv).Wl(2).Wav = sSplit
                            iFound = -1
                            For j = 0 To iWL - 1
                                If CsvDataRow(iCsv).Wl(2).Wav = ReportLogParas.Wavelength(j) Then
                                    iFound = j
                                End If
                            Next j
                            If iFound = -1 Then
                                ReportLogParas.Wavelength(iWL) = CsvDataRow(iCsv).Wl(2).Wav
                                iWL = iWL + 1
                            End If
                        End If
                    Case 29
                        If IsNumeric(sSplit) Then CsvDataRow(iCsv).Wl(2).PwrA = sSplit
                    Case 30
                        If IsNumeric(sSplit) Then CsvDataRow(iCsv).Wl(2).PwrB = sSplit
                    Case 31
                        If IsNumeric(sSplit) Then CsvDataRow(iCsv).Wl(2).RefA = sSplit
                    Case 32
                        If IsNumeric(sSplit) Then CsvDataRow(iCsv).Wl(2).RefB = sSplit
                    Case 33
                        If IsNumeric(sSplit) Then CsvDataRow(iCsv).Wl(2).OrlA = sSplit
                    Case 34
                        If IsNumeric(sSplit) Then CsvDataRow(iCsv).Wl(2).OrlB = sSplit
                    Case 35 : CsvDataRow(iCsv).Wl(2).Dat = sSplit
                    Case 36 : CsvDataRow(iCsv).Wl(2).Tim = sSplit

                    ' Same logic for slot 3, the last wavelength this layout carries.
                    Case 37 ' Fourth Wave length
                        If IsNumeric(sSplit) Then
                            CsvDataRow(iCsv).Wl(3).Wav = sSplit
                            iFound = -1
                            For j = 0 To iWL - 1
                                If CsvDataRow(iCsv).Wl(3).Wav = ReportLogParas.Wavelength(j) Then
                                    iFound = j
                                End If
                            Next j
                            If iFound = -1 Then
                                ReportLogParas.Wavelength(iWL) = CsvDataRow(iCsv).Wl(3).Wav
                                iWL = iWL + 1
                            End If
                        End If
                    Case 38
                        If IsNumeric(sSplit) Then CsvDataRow(iCsv).Wl(3).PwrA = sSplit
                    Case 39
                        If IsNumeric(sSplit) Then CsvDataRow(iCsv).Wl(3).PwrB = sSplit
                    Case 40
                        If IsNumeric(sSplit) Then CsvDataRow(iCsv).Wl(3).RefA = sSplit
                    Case 41
                        If IsNumeric(sSplit) Then CsvDataRow(iCsv).Wl(3).RefB = sSplit
                    Case 42
                        If IsNumeric(sSplit) Then CsvDataRow(iCsv).Wl(3).OrlA = sSplit
                    Case 43
                        If IsNumeric(sSplit) Then CsvDataRow(iCsv).Wl(3).OrlB = sSplit
                    Case 44 : CsvDataRow(iCsv).Wl(3).Dat = sSplit
                    Case 45 : CsvDataRow(iCsv).Wl(3).Tim = sSplit

                End Select
            Next
        Catch ex As Exception
            ' A conversion failure stops the parse at that field. Earlier fields stay set and
            ' later ones keep their defaults or old values, and iWL keeps any wavelengths already
            ' added.
            sRet = ex.ToString()
        End Try
        Return sRet
    End Function
    ''' <summary>
    ''' Parses one row of the shorter layout: five header fields, a length, then four seven-field
    ''' blocks (wavelength, PwrA, RefA, OrlA, PwrB, RefB, OrlB). Unlike the longer reader, it does
    ''' not add wavelengths to ReportLogParas, and it stores date and time only once, in slot 0.
    ''' </summary>
    Private Function ReadInKITSCSV7000DataRow(ByVal iCsv As Integer, ByVal sCsvInput As String) As String
        Dim i As Integer
        Dim sSplit As String
        Dim iNumI As Integer
        Dim sRet As String = ""
        iNumI = WelsaNix.General.NumOfFields(sCsvInput, ",")
        ' Seven fields is the least that reaches the first wavelength; shorter rows are skipped
        ' and return "".
        If iNumI < 7 Then Return sRet
        ReDim CsvDataRow(iCsv).Wl(4)
        For i = 0 To 4
            CsvDataRow(iCsv).Wl(i).PwrA = -99
            CsvDataRow(iCsv).Wl(i).PwrB = -99
            CsvDataRow(iCsv).Wl(i).RefA = -99
            CsvDataRow(iCsv).Wl(i).RefB = -99
            CsvDataRow(iCsv).Wl(i).OrlA = -99
            CsvDataRow(iCsv).Wl(i).OrlB = -99
            CsvDataRow(iCsv).Wl(i).Wav = -1000
        Next
        Try
            For i = 1 To iNumI
                sSplit = WelsaNix.General.GetField(i, sCsvInput, ",")
                Select Case i
                    Case 1 : CsvDataRow(iCsv).MemA = sSplit
                    Case 2 : CsvDataRow(iCsv).Wl(0).Dat = sSplit
                    Case 3 : CsvDataRow(iCsv).Wl(0).Tim = sSplit
                    Case 4 : CsvDataRow(iCsv).ID_TagA = sSplit
                    ' RemSN is set only by this layout.
                    Case 5 : CsvDataRow(iCsv).RemSN = sSplit
                    Case 6
                        If IsNumeric(sSplit) Then CsvDataRow(iCsv).Length = sSplit
                    Case 7
                        If IsNumeric(sSplit) Then CsvDataRow(iCsv).Wl(0).Wav = sSplit
                    ' Within each block, all A readings come before the B readings, whereas the
                    ' longer layout interleaves A and B for each quantity.
                    Case 8
                        If IsNumeric(sSplit) Then CsvDataRow(iCsv).Wl(0).PwrA = sSplit
                    Case 9
                        If IsNumeric(sSplit) Then CsvDataRow(iCsv).Wl(0).RefA = sSplit
                    Case 10
                        If IsNumeric(sSplit) Then CsvDataRow(iCsv).Wl(0).OrlA = sSplit
                    Case 11
                        If IsNumeric(sSplit) Then CsvDataRow(iCsv).Wl(0).PwrB = sSplit
                    Case 12
                        If IsNumeric(sSplit) Then CsvDataRow(iCsv).Wl(0).RefB = sSplit
                    Case 13
                        If IsNumeric(sSplit) Then CsvDataRow(iCsv).Wl(0).OrlB = sSplit
                    ' Block k starts at field 7 + 7k. For example, the third wavelength (k = 2) is
                    ' field 21 and its OrlB is field 27.
                    Case 14
                        If IsNumeric(sSplit) Then CsvDataRow(iCsv).Wl(1).Wav = sSplit
                    Case 15
                        If IsNumeric(sSplit) Then CsvDataRow(iCsv).Wl(1).PwrA = sSplit
                    Case 16
                        If IsNumeric(sSplit) Then CsvDataRow(iCsv).Wl(1).RefA = sSplit
                    Case 17
                        If IsNumeric(sSplit) Then CsvDataRow(iCsv).Wl(1).OrlA = sSplit
                    Case 18
                        If IsNumeric(sSplit) Then CsvDataRow(iCsv).Wl(1).PwrB = sSplit
                    Case 19
                        If IsNumeric(sSplit) Then CsvDataRow(iCsv).Wl(1).RefB = sSplit
                    Case 20
                        If IsNumeric(sSplit) Then CsvDataRow(iCsv).Wl(1).OrlB = sSplit
                    Case 21
                        If IsNumeric(sSplit) Then CsvDataRow(iCsv).Wl(2).Wav = sSplit
                    Case 22
                        If IsNumeric(sSplit) Then CsvDataRow(iCsv).Wl(2).PwrA = sSplit
                    Case 23
                        If IsNumeric(sSplit) Then CsvDataRow(iCsv).Wl(2).RefA = sSplit
                    Case 24
                        If IsNumeric(sSplit) Then CsvDataRow(iCsv).Wl(2).OrlA = sSplit
                    Case 25
                        If IsNumeric(sSplit) Then CsvDataRow(iCsv).Wl(2).PwrB = sSplit
                    Case 26
                        If IsNumeric(sSplit) Then CsvDataRow(iCsv).Wl(2).RefB = sSplit
                    Case 27
                        If IsNumeric(sSplit) Then CsvDataRow(iCsv).Wl(2).OrlB = sSplit
                    Case 28
                        If IsNumeric(sSplit) Then CsvDataRow(iCsv).Wl(3).Wav = sSplit
                    Case 29
                        If IsNumeric(sSplit) Then CsvDataRow(iCsv).Wl(3).PwrA = sSplit
                    Case 30
                        If IsNumeric(sSplit) Then CsvDataRow(iCsv).Wl(3).RefA = sSplit
                    Case 31
                        If IsNumeric(sSplit) Then CsvDataRow(iCsv).Wl(3).OrlA = sSplit
                    Case 32
                        If IsNumeric(sSplit) Then CsvDataRow(iCsv).Wl(3).PwrB = sSplit
                    Case 33
                        If IsNumeric(sSplit) Then CsvDataRow(iCsv).Wl(3).RefB = sSplit
                    Case 34
                        If IsNumeric(sSplit) Then CsvDataRow(iCsv).Wl(3).OrlB = sSplit
                End Select
            Next
        Catch ex As Exception
            ' As in the other readers, the exception text is returned and fields read before the
            ' failure stay set.
            sRet = ex.ToString()
        End Try
        Return sRet
    End Function
    ''' <summary>
    ''' Reads a row whose first field is a cable ID and second a wavelength label. The remaining
    ''' fields are grouped in threes by position.
    ''' </summary>
    Private Function ReadInKITSNBNDataRow(ByVal iCsv As Integer, ByVal iFibre As Integer, ByVal sCsvInput As String) As String
        Dim i As Integer
        Dim sSplit As String
        Dim iNumI As Integer
        Dim iRowOffset As Integer
        Dim iColumn As Integer
        Dim sRet As String = ""
        ' Resizes the slots to iFibre + 1 entries before the empty-row check, so even an empty row
        ' clears them, and no defaults are written.
        ReDim CsvDataRow(iCsv).Wl(iFibre)
        Try
            iNumI = WelsaNix.General.NumOfFields(sCsvInput, ",")
            If iNumI = 0 Then Return sRet
            For i = 1 To iNumI
                sSplit = WelsaNix.General.GetField(i, sCsvInput, ",")
                Select Case i
                    Case 1
                        If IsNumeric(sSplit) Then
                            ' A non-numeric first field, such as a header cell, gives an empty
                            ' CableID instead of the text.
                            CsvDataRow(iCsv).CableID = sSplit
                        Else
                            CsvDataRow(iCsv).CableID = ""
                        End If
                    Case 2 : CsvDataRow(iCsv).Wavelen = sSplit
                    Case Else
                        ' For fields from 3 onward, iRowOffset = (i - 3) \ 3 and iColumn = i -
                        ' (iRowOffset + 1) * 3 give columns 0, 1 and 2 for i = 3, 4 and 5. For
                        ' example, i = 7 gives iRowOffset 1 and iColumn 1.
                        iRowOffset = (i - 3) \ 3
                        iColumn = i - (iRowOffset + 1) * 3
                        Select Case iColumn
                            Case 2
                            Case 0
                            Case 1
                        End Select
                End Select
            Next
        Catch ex As Exception
            sRet = ex.ToString()
        End Try
        Return sRet
    End Function
    ''' <summary>
    ''' Merges a report log, open on file number iLogFile, into the live sheet after the user
    ''' confirms in a dialog. Returns "" on cancel, on a dialog result other than OK, or on full
    ''' success. Otherwise it returns the bracketed names of the failed sections, joined by ", ".
    ''' </summary>
    Private Function MergeReportData(ByVal iLogFile As Integer) As String
        Dim rc As Windows.Forms.DialogResult
        Dim sStr As String
        Dim i As Integer
        Dim j As Integer
        Dim bOnly1310 As Boolean
        Dim bAOnly1550 As Integer
        Dim bBOnly1550 As Integer
        Dim bMergeA As Boolean
        Dim bMergeB As Boolean
        Dim bCloseA As Boolean
        Dim iColOrder(4) As Integer
        Dim sError As String = ""
        MergeReportData = ""
        ' The dialog shows the workbook's job details alongside those read from the log, and sets
        ' the ByRef merge flags used by every later step.
        rc = ThisWorkbook.m_uimanager.DoMergeReport(mysheet.Range(JobDetailsCol1).Value, _
                                                        ThisWorkbook.JobDetailInfo.TestDate, _
                                        ReportLogParas.JobDetail.JobNo, _
                                        ReportLogParas.JobDetail.TestDate, _
                                        ReportLogParas.JobDetail.TerminalA.TerminalName, _
                                        ReportLogParas.JobDetail.TerminalB.TerminalName, _
                                        bMergeA, bMergeB, bOnly1310, bAOnly1550, bBOnly1550, bCloseA)

        If (rc = Windows.Forms.DialogResult.Cancel) Then MergeReportData = ""
        If (rc = Windows.Forms.DialogResult.OK) Then

            Try
                ' Each stage has its own Try, so a failure adds its tag to sError and later stages
                ' still run.
                UpdateReportParameters(bMergeA, bMergeB, bOnly1310)
            Catch ex As Exception
                sError = sError & "[Report Parameters], "
            End Try

            Try

                ' Only merge 3 or 2 Wavelengths depending on the mobile terminal.
                For i = 0 To 3
                    ' iColOrder maps report wavelength index i to the matching settings column j,
                    ' or stays -1 if no setting matches. For example, settings {1310, 1550} and a
                    ' log with {1550, 1310} give {1, 0, -1, -1}.
                    iColOrder(i) = -1
                Next
                For i = 0 To ReportLogParas.NumOfWavelength - 1
                    For j = 0 To ThisWorkbook.m_Settings.NumOfWavelength - 1
                        If ThisWorkbook.m_Settings.Wavelength(j) = ReportLogParas.Wavelength(i) Then
                            iColOrder(i) = j
                        End If
                    Next
                Next
                ' The first line read is discarded and only the second is tested, so the file must
                ' sit exactly one line before the "[Test Data]" marker.
                sStr = LineInput(iLogFile)
                sStr = LineInput(iLogFile)
                If InStr(sStr, "[Test Data]") Then
                    ' Merge the test data Power and Loss columns
                    For j = 0 To ThisWorkbook.m_CableDetails.FibreCount - 1
                        ' The fibre loop stops at the smaller of the workbook's and the log's
                        ' fibre counts.
                        If j >= ReportLogParas.CableDetail.FibreCount Then Exit For
                        For i = 0 To ReportLogParas.NumOfWavelength - 1
                            ' Calls go fibre by fibre, and within each fibre through the report
                            ' wavelengths in log order. Each call receives the open file number,
                            ' the mapped column and the dialog flags.
                            m_LiveDataCells.MergeTestData(iLogFile, j, iColOrder(i), bOnly1310, bMergeB, bAOnly1550, bBOnly1550, bCloseA)
                        Next

                    Next
                    ' Minimum and maximum loss are recalculated once, after every cell has been
                    ' merged.
                    m_LiveDataCells.RecalcMinMaxLoss()
                Else
                    ' A missing marker returns at once with the errors so far, which skips the
                    ' "[End]" check and the cell colouring.
                    MergeReportData = sError & "[Test Data], "
                    Exit Function
                End If
            Catch ex As Exception
                sError = sError & "[Test Data], "
            End Try
            Try
                ' Same two-line read as above: the marker must be on the second line after the
                ' test data.
                sStr = LineInput(iLogFile)
                sStr = LineInput(iLogFile)

                If InStr(sStr, "[End]") Then
                    ' Tested cells are coloured only when the end marker is found where expected.
                    m_LiveDataCells.UpdateTestedCellColor()
                Else
                    sError = sError & "[End], "
                End If
            Catch ex As Exception
                sError = sError & "[End], "
            End Try
            ' A full success leaves sError empty, so the caller gets "".
            MergeReportData = sError

        End If
    End Function

End Class
End Namespace
