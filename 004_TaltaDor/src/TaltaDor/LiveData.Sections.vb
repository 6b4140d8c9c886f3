' Keeps the live-data worksheet's layout in step with the workbook settings and loads downloaded
' meter results into it. The data block starts at m_MeasRow and holds FibreCount × NumOfWavelength
' rows; when either count changes, rows are deleted or inserted at its end and m_LiveDataCells
' rebuilds the affected fibre rows. CheckDataExist and FillMemoryData both choose the A or B meter
' from the test directions and the connected meter, step through the requested fibres behind a
' progress form, and pass each fibre to m_LiveDataCells. Both record timing entries in the shared
' sTimeTag/sTimeComment arrays, and only CheckDataExist resets their counter. CheckInTestParas
' reads a saved test-parameter log, section by section, into ReportLogParas and returns the names
' of the sections it could not read.
Imports WelsaNix
Imports LanreLix
Imports Microsoft.Office.Interop

Namespace TaltaDor
Partial Public Class LiveData

    ''' <summary>
    ''' Fixed sheet row ranges for the three optional header sections; ShowLiveDataSections hides or
    ''' shows each range as a whole.
    ''' </summary>
    Private Const JobDetailsRows As String = "A3:A8"
    Private Const FormulaSectionRows As String = "A9:A20"
    Private Const StatAnalysisRows As String = "A21:A27"

    ''' <summary>
    ''' Resizes the data block when the wavelength count differs from the one the sheet was last
    ''' laid out for, then always rebuilds every fibre row and clears the pending flag.
    ''' </summary>
    Private Sub LDNumWavelenChanged()
        If TestWavelengthCount <> ThisWorkbook.m_Settings.NumOfWavelength Then
            ' A TestWavelengthCount of -1 means no data rows have been laid out yet, so there is
            ' nothing to delete before inserting.
            If TestWavelengthCount <> -1 Then
                ' Keeps row m_MeasRow and deletes the rest of the old block, which is FibreCount ×
                ' old wavelengths − 1 rows.
                LDDeleteDataRows(m_MeasRow + 1, ThisWorkbook.m_CableDetails.FibreCount * TestWavelengthCount - 1)
            End If
            ' Inserts FibreCount × NumOfWavelength − 1 rows below m_MeasRow; e.g. 12 fibres going
            ' from 2 to 4 wavelengths deletes 23 rows here and inserts 47, so the block grows from
            ' 24 to 48 rows.
            mysheet.Rows(m_MeasRow + 1 & ":" & m_MeasRow + ThisWorkbook.m_CableDetails.FibreCount * ThisWorkbook.m_Settings.NumOfWavelength - 1).EntireRow.Insert()
            TestWavelengthCount = ThisWorkbook.m_Settings.NumOfWavelength
        End If

        ' Rebuilds all fibres starting at fibre 1, because each fibre's rows move when the
        ' rows-per-fibre count changes.
        m_LiveDataCells.LDRebuildDataRows(1, ThisWorkbook.m_CableDetails.FibreCount)

        ThisWorkbook.m_Settings.PassFail.WavelengthsChanged = False
    End Sub



    Private Sub ShowLiveDataSections()
        Try
            If ThisWorkbook.m_Prefs.ShowProjectSection = True Then
                General.KitsApplication.Range(JobDetailsRows).EntireRow.Hidden = False
            Else
                General.KitsApplication.Range(JobDetailsRows).EntireRow.Hidden = True
            End If
            If ThisWorkbook.m_Prefs.ShowFormulaSection = True Then
                General.KitsApplication.Range(FormulaSectionRows).EntireRow.Hidden = False
            Else
                General.KitsApplication.Range(FormulaSectionRows).EntireRow.Hidden = True
            End If
            If ThisWorkbook.m_Prefs.ShowSummarySection = True Then
                General.KitsApplication.Range(StatAnalysisRows).EntireRow.Hidden = False
            Else
                General.KitsApplication.Range(StatAnalysisRows).EntireRow.Hidden = True
            End If
        Catch ex As Exception
            ' Failures are reported with section code 33 and do not stop the caller; any section
            ' already toggled stays as it is.
            GerrorMessenger(ModNum, 33, ex.Message)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Writes FibreCount memory records, starting at MemoryStartIndex, into consecutive fibre rows
    ''' starting at FibreStartIndex. The workbook fibre count is extended first when the range runs
    ''' past the last fibre.
    ''' </summary>
    Private Sub FillMemoryData(ByVal MemoryStartIndex As Integer, ByVal MemOrgType As Integer, ByVal FibreCount As Integer, _
            ByVal FibreStartIndex As Integer, ByVal dlSelection As WelsaNix.DownloadSettings, ByVal FieldOverwrite As Boolean)
        Dim i, reply As Integer
        Dim MeasYN As Boolean
        Dim progressRS As WelsaNix.frmProgress = Nothing
        Dim MeterIdx As Integer
        Dim Lastrow As Integer
        Dim LastCol As Integer

        ' MeasYN starts True and is switched off once the user chooses to continue after a failed
        ' fibre, so later fibres are filled with it False.
        MeasYN = True
        ' Appends to the timing trace without resetting the counter, so these entries continue any
        ' trace started by CheckDataExist.
        sTimeTag(iTimeTagCnt) = Now()
        sTimeComment(iTimeTagCnt) = "Upon calling FillMemoryData()"
        iTimeTagCnt = iTimeTagCnt + 1

        Try
            ' Grows the sheet only when the last requested fibre lies beyond the current fibre
            ' count.
            If FibreStartIndex + FibreCount - 1 > ThisWorkbook.m_CableDetails.FibreCount Then
                ' First row after the current data block, where the new fibre rows are inserted.
                Lastrow = m_MeasRow + ThisWorkbook.m_CableDetails.FibreCount * ThisWorkbook.m_Settings.NumOfWavelength
                ' Despite its name, this is the number of rows to insert: extra fibres ×
                ' wavelengths. E.g. 12 fibres, 2 wavelengths, start 10, count 6 gives 3 extra
                ' fibres and 6 rows.
                LastCol = (FibreStartIndex + FibreCount - 1 - ThisWorkbook.m_CableDetails.FibreCount) * ThisWorkbook.m_Settings.NumOfWavelength
                mysheet.Rows(Lastrow & ":" & Lastrow + LastCol - 1).EntireRow.Insert()
                ' Rebuilds from the earlier of the download start and the first new fibre; in the
                ' example above this is min(10, 13) = 10, so fibres 10 to 15 are rebuilt.
                Dim RebuildStart As Integer = Math.Min(FibreStartIndex, ThisWorkbook.m_CableDetails.FibreCount + 1)
                ' The fibre count is raised before the rebuild, so the rebuild covers the new
                ' fibres. If this step fails, the error is reported with code 34 and the fill
                ' continues.
                ThisWorkbook.m_CableDetails.FibreCount = FibreStartIndex + FibreCount - 1
                m_LiveDataCells.LDRebuildDataRows(RebuildStart, ThisWorkbook.m_CableDetails.FibreCount - RebuildStart + 1)
            End If
        Catch ex As Exception
            GerrorMessenger(ModNum, 34, ex.Message)
        End Try

        'determine A or B meter based on source and direction
        If IsDirection(1, ThisWorkbook.m_Settings.TestDirections) And ThisWorkbook.m_Settings.ConnectedMeter = 2 Then
            MeterIdx = 1  'A meter
        ElseIf IsDirection(2, ThisWorkbook.m_Settings.TestDirections) And ThisWorkbook.m_Settings.ConnectedMeter = 1 Then
            MeterIdx = 2  'B meter
        Else
            ' If neither direction/meter pairing matches, the method returns without filling
            ' anything and without telling the user. Direction 1 is tested first, so it wins when
            ' both directions are set and meter 2 is connected.
            Exit Sub
        End If
        Try
            progressRS = New WelsaNix.frmProgress
            progressRS.Maximum = FibreCount
            progressRS.Show()
            System.Windows.Forms.Application.DoEvents()
            For i = 0 To FibreCount - 1
                sTimeTag(iTimeTagCnt) = Now()
                sTimeComment(iTimeTagCnt) = "In the For loop(" & i & ")"
                iTimeTagCnt = iTimeTagCnt + 1

                ' The memory index and the fibre index advance together, so memory record
                ' MemoryStartIndex + i always lands on fibre FibreStartIndex + i.
                If Not m_LiveDataCells.FillMemDataCells(MemoryStartIndex + i, FibreStartIndex + i, MeterIdx, dlSelection, MeasYN, _
                                      FieldOverwrite, i) Then
                    reply = MsgBox(ctlToolbar.GetString("LiveDataMsg5.Text") & vbCrLf & ctlToolbar.GetString("LiveDataMsg6.Text"), MsgBoxStyle.YesNo)
                    If reply = vbYes Then
                        ' After a Yes, every remaining fibre is filled with MeasYN False, and the
                        ' user is not asked again while the fill keeps working.
                        MeasYN = False 'and continue
                    Else
                        ' A No stops the fill at once. The Finally block still closes the progress
                        ' form, but the min/max loss recalculation and the tested-cell colouring
                        ' are skipped.
                        Exit Sub
                    End If
                End If
                progressRS.Value += 1
                System.Windows.Forms.Application.DoEvents()
            Next i
            sTimeTag(iTimeTagCnt) = Now()
            sTimeComment(iTimeTagCnt) = "After the For loop"
            iTimeTagCnt = iTimeTagCnt + 1
            ' Summary values and cell colours are refreshed once, after all fibres are written,
            ' not once per fibre.
            m_LiveDataCells.RecalcMinMaxLoss()
            m_LiveDataCells.UpdateTestedCellColor()

        Catch ex As Exception
            GerrorMessenger(ModNum, 35, ex.Message)
        Finally
            ' Runs on normal completion, on an early exit and after an error, so the progress form
            ' is always disposed and the closing time tag is always written.
            progressRS.Dispose()
            sTimeTag(iTimeTagCnt) = Now()
            sTimeComment(iTimeTagCnt) = "Finishing FillMemoryData()"
            iTimeTagCnt = iTimeTagCnt + 1
        End Try
    End Sub

    ''' <summary>
    ''' Returns a coded count: ten for each requested fibre beyond the current fibre count, plus one
    ''' if any in-range fibre already holds data for the chosen meter. E.g. 3 fibres past the end
    ''' with existing data gives 31.
    ''' </summary>
    Public Function CheckDataExist(ByVal MemoryStartIndex As Integer, ByVal FibreCount As Integer, ByVal FibreStartIndex As Integer, _
        ByVal dlSelection As WelsaNix.DownloadSettings) As Integer
        Dim i As Integer
        Dim ReDoFibres As Integer = 0
        Dim UsedFibresSum As Integer
        Dim MeterIdx As Integer
        Dim progressRS As WelsaNix.frmProgress = Nothing
        ' Resets the shared timing trace; entries added later by FillMemoryData continue from
        ' here.
        iTimeTagCnt = 0
        sTimeTag(iTimeTagCnt) = Now()
        sTimeComment(iTimeTagCnt) = "Before calling CheckDataExist()"
        iTimeTagCnt = iTimeTagCnt + 1
        UsedFibresSum = 0
        ' Turns a fibre ID into a 1-based sheet position relative to the first fibre ID; e.g. with
        ' IDs starting at 101, ID 105 becomes position 5.
        FibreStartIndex = FibreStartIndex - CInt(NumFilter(ThisWorkbook.m_CableDetails.FibreIDStart1)) + 1
        ' Counts requested fibres past the current fibre count, capped at the request size. A
        ' result of zero or less means the whole range fits; e.g. 12 fibres, start 10, count 6
        ' gives 3.
        ReDoFibres = Math.Min(FibreCount, FibreStartIndex + FibreCount - ThisWorkbook.m_CableDetails.FibreCount - 1)
        If ReDoFibres > 0 Then
            ' Fibres past the end are counted in the tens and dropped from the scan, since the
            ' sheet has no rows for them yet.
            UsedFibresSum = ReDoFibres * 10
            FibreCount = FibreCount - ReDoFibres
        End If
        If IsDirection(1, ThisWorkbook.m_Settings.TestDirections) And ThisWorkbook.m_Settings.ConnectedMeter = 2 Then
            MeterIdx = 1  'A meter
        ElseIf IsDirection(2, ThisWorkbook.m_Settings.TestDirections) And ThisWorkbook.m_Settings.ConnectedMeter = 1 Then
            MeterIdx = 2  'B meter
        Else
            ' Without a matching meter, only the out-of-range part is reported and no fibre is
            ' scanned.
            Return UsedFibresSum
        End If

        progressRS = New WelsaNix.frmProgress
        progressRS.Maximum = FibreCount
        progressRS.Show()
        System.Windows.Forms.Application.DoEvents()
        Try
            For i = 0 To FibreCount - 1
                If m_LiveDataCells.CheckDataExist(MemoryStartIndex + i, FibreStartIndex + i, MeterIdx, dlSelection) Then
                    UsedFibresSum = UsedFibresSum + 1
                    ' The scan stops at the first fibre that has data, so the units digit is only
                    ' ever 0 or 1. This return skips the closing time tag, but the Finally block
                    ' still disposes the progress form.
                    Return UsedFibresSum
                End If
                progressRS.Value = progressRS.Value + 1
                System.Windows.Forms.Application.DoEvents()
            Next i
        Catch Ex As Exception

        Finally
            progressRS.Dispose()
        End Try
        sTimeTag(iTimeTagCnt) = Now()
        sTimeComment(iTimeTagCnt) = "Finished CheckDataExist()"
        iTimeTagCnt = iTimeTagCnt + 1
        CheckDataExist = UsedFibresSum
    End Function

    ''' <summary>
    ''' N is the previous fibre count, and m_CableDetails.FibreCount must already hold the new
    ''' count. Rows are removed or added at the end of the block in steps of NumOfWavelength rows
    ''' per fibre.
    ''' </summary>
    Private Sub LDFibreCntChanged(ByVal N As Integer)
        Dim i, toprow2insert As Integer
        i = ThisWorkbook.m_CableDetails.FibreCount
        Try

            If i < N Then
                ' Shrinking: e.g. from 12 to 8 fibres with 2 wavelengths deletes 8 rows starting
                ' 16 rows below m_MeasRow.
                LDDeleteDataRows(m_MeasRow + i * ThisWorkbook.m_Settings.NumOfWavelength, (N - i) * ThisWorkbook.m_Settings.NumOfWavelength)
            ElseIf i > N Then
                'fibre count is increasing
                toprow2insert = m_MeasRow + N * ThisWorkbook.m_Settings.NumOfWavelength
                mysheet.Rows(toprow2insert & ":" & toprow2insert + (i - N) * ThisWorkbook.m_Settings.NumOfWavelength - 1).EntireRow.Insert()
                ' Only the added fibres N+1 to i are rebuilt; the existing rows above them are
                ' left unchanged.
                m_LiveDataCells.LDRebuildDataRows(N + 1, i - N)
            End If
        Catch Ex As Exception
            GerrorMessenger(ModNum, 36, Ex.Message)
        End Try

    End Sub


    ''' <summary>
    ''' These layout getters pass through to m_LiveDataCells and return the cell positions through
    ''' their ByRef arguments.
    ''' </summary>
    Public Sub GetLiveDataJobLayout(ByRef JobCells As WelsaNix.JobCellsData)
        m_LiveDataCells.GetLiveDataJobLayout(JobCells)
    End Sub

    Public Sub GetLiveDataStatLayout(ByRef DataRow As Integer, ByRef StatColumns As WelsaNix.StatColumnsData)
        m_LiveDataCells.GetLiveDataStatLayout(DataRow, StatColumns)
    End Sub

    Public Sub GetLiveDataDataLayout(ByRef DataRow As Integer, ByRef DataColumns As WelsaNix.DataColumnsData)
        m_LiveDataCells.GetLiveDataDataLayout(DataRow, DataColumns)
    End Sub

    Public Sub GetLiveDataPassFailLayout(ByVal Wavelen As Integer, ByRef PassFailRow As Integer, ByRef PassFailCol As Integer)
        m_LiveDataCells.GetLiveDataPassFailLayout(Wavelen, PassFailRow, PassFailCol)
    End Sub

    ''' <summary>
    ''' Reads the sections of an open log file in a fixed order into ReportLogParas. It returns a
    ''' comma-separated list of the sections it could not read, or an empty string if every section
    ''' was read.
    ''' </summary>
    Private Function CheckInTestParas(ByVal iLogFile As Integer) As String
        Dim sLine As String
        Dim iWaveLenCount As Integer
        Dim sListOfMissingIDs As String = ""
        Dim WavePrefix As String = ""

        CheckInTestParas = ""

        'Job Details
        Try
            sLine = LineInput(iLogFile)
            sLine = LineInput(iLogFile)
            ' Each section reads two lines, and only the second is checked for the header. When
            ' the header is missing, its name is added to the missing list and GoTo Incomplete
            ' skips all later sections.
            If InStr(sLine, "[Project Data]") > 0 Then
                ReportLogParas.JobDetail.JobNo = CheckinLine(iLogFile, "Job No", 1)
                ReportLogParas.JobDetail.Project = CheckinLine(iLogFile, "Project", 1)
                ReportLogParas.JobDetail.Operator1 = CheckinLine(iLogFile, "Operator 1", 1)
                ReportLogParas.JobDetail.Operator2 = CheckinLine(iLogFile, "Operator 2", 1)

                ReportLogParas.JobDetail.TestDate = CheckinLine(iLogFile, "Report Date", 1)
                ReportLogParas.JobDetail.ReportNo = CheckinLine(iLogFile, "Report No", 1)
                ReportLogParas.JobDetail.ChannLink = CheckinLine(iLogFile, "Channel/Perm Link", 1)
                ' The channel/link text read just above is converted here into the pass/fail test
                ' setting.
                ReportLogParas.PassFail.ChanLinkTest = m_LiveDataCells.ChanLinkEnum(ReportLogParas.JobDetail.ChannLink)

            Else : sListOfMissingIDs = sListOfMissingIDs & "[Project Data], " : GoTo Incomplete
            End If

        Catch ex As Exception
            ' An exception inside a section records that section as missing but, unlike a missing
            ' header, moves on to the next section.
            sListOfMissingIDs = sListOfMissingIDs & "[Project Data], "
        End Try


        ' Terminal A
        Try
            sLine = LineInput(iLogFile)
            sLine = LineInput(iLogFile)
            If InStr(sLine, "[A Terminal]") > 0 Then
                ReportLogParas.JobDetail.TerminalA.TerminalName = CheckinLine(iLogFile, "Terminal ID", 1)
                ReportLogParas.JobDetail.TerminalA.SourceType = CheckinLine(iLogFile, "Source Type", 1)
                ReportLogParas.JobDetail.TerminalA.SourceSN = CheckinLine(iLogFile, "Source SN", 1)
                ReportLogParas.JobDetail.TerminalA.MeterType = CheckinLine(iLogFile, "Meter Type", 1)
                ReportLogParas.JobDetail.TerminalA.MeterSN = CheckinLine(iLogFile, "Meter SN", 1)
                ReportLogParas.JobDetail.TerminalA.CalYN = CheckinLine(iLogFile, "CAL Y/N", 1)
            Else : sListOfMissingIDs = sListOfMissingIDs & "[A Terminal], " : GoTo Incomplete
            End If
        Catch ex As Exception
            sListOfMissingIDs = sListOfMissingIDs & "[A Terminal], "
        End Try


        ' Terminal B
        Try
            sLine = LineInput(iLogFile)
            sLine = LineInput(iLogFile)
            If InStr(sLine, "[B Terminal]") > 0 Then
                ReportLogParas.JobDetail.TerminalB.TerminalName = CheckinLine(iLogFile, "Terminal ID", 1)
                ReportLogParas.JobDetail.TerminalB.SourceType = CheckinLine(iLogFile, "Source Type", 1)
                ReportLogParas.JobDetail.TerminalB.SourceSN = CheckinLine(iLogFile, "Source SN", 1)
                ReportLogParas.JobDetail.TerminalB.MeterType = CheckinLine(iLogFile, "Meter Type", 1)
                ReportLogParas.JobDetail.TerminalB.MeterSN = CheckinLine(iLogFile, "Meter SN", 1)
                ReportLogParas.JobDetail.TerminalB.CalYN = CheckinLine(iLogFile, "CAL Y/N", 1)

            Else : sListOfMissingIDs = sListOfMissingIDs & "[B Terminal], " : GoTo Incomplete
            End If
        Catch ex As Exception
            sListOfMissingIDs = sListOfMissingIDs & "[B Terminal], "
        End Try

        'Formula Data
        Try
            sLine = LineInput(iLogFile)
            sLine = LineInput(iLogFile)
            If InStr(sLine, "[Formula Data]") > 0 Then
                'Fiber Count and number type
                ReportLogParas.CableDetail.FibreCount = CheckinLine(iLogFile, "Fiber Count", 2)
                ReportLogParas.CableDetail.FibreIDStart1 = CheckinLine(iLogFile, "Fiber ID Start A", 1)
                ReportLogParas.CableDetail.FibreIDStart2 = CheckinLine(iLogFile, "Fiber ID Start B", 1)
                ' The consecutive flag is stored as a number, and only the value 1 counts as True.
                If CInt(CheckinLine(iLogFile, "Fiber ID Consecutive", 2)) = 1 Then
                    ReportLogParas.CableDetail.FibreIDConsecutive = True
                Else
                    ReportLogParas.CableDetail.FibreIDConsecutive = False
                End If
            Else : sListOfMissingIDs = sListOfMissingIDs & "[Formula Data], " : GoTo Incomplete
            End If
            'fiber type and name
            ReportLogParas.CableDetail.FibreType = CheckinLine(iLogFile, "Fiber Type", 1)
            ReportLogParas.CableDetail.ConnectorTypeA = CheckinLine(iLogFile, "A Connector Type", 1)
            ReportLogParas.CableDetail.ConnectorTypeB = CheckinLine(iLogFile, "B Connector Type", 1)
            ReportLogParas.CableDetail.ReferenceCords = CheckinLine(iLogFile, "Reference Cords", 1)

            ReportLogParas.CableDetail.FibreCableLength = CheckinLine(iLogFile, "Fiber Length Parameter", 2)
            ' The unit text is compared with two localised unit strings; a match sets KLengthUnit,
            ' and the raw length is then converted using the same unit.
            Dim sUnit As String = CheckinLine(iLogFile, "Fiber Length Unit", 1)

            ' Check FIber Length Unit
            If sUnit = KITSMsg.GetString("LengthUnit3.Text") Or
                        sUnit = KITSMsg.GetString("LengthUnit4.Text") Then
                ReportLogParas.CableDetail.KLengthUnit = True
            Else
                ReportLogParas.CableDetail.KLengthUnit = False
            End If

            ' Converting fibre length to KIlLOmetre in case this need to be sent to smart meter
            ReportLogParas.CableDetail.FibreCableLength = FibreLengthValue(ReportLogParas.CableDetail.FibreCableLength, sUnit)

            ReportLogParas.CableDetail.TotalSplices = CheckinLine(iLogFile, "Total Splices", 2)
            ReportLogParas.CableDetail.NumberOfConnectors = CheckinLine(iLogFile, "Number of Connectors", 2)
            ReportLogParas.CableDetail.NumberOfDevices = CheckinLine(iLogFile, "Number of Devices", 2)
        Catch ex As Exception
            sListOfMissingIDs = sListOfMissingIDs & "[Formula Data], "
        End Try


        Try
            ' The wavelength block has no header line of its own and is read directly after the
            ' formula section; a failure here is listed as "Wavelength Data" without brackets.
            ReportLogParas.NumOfWavelength = CheckinLine(iLogFile, "Number of Wavelength", 2)
            ReportLogParas.PassFail.PassFailFormula = CheckinLine(iLogFile, "Pass Fail Formula", 2)
            ReportLogParas.PassFail.iStandardIndex = CheckinLine(iLogFile, "Standard Selected", 2)
            ReportLogParas.PassFail.SL = CheckinLine(iLogFile, "Splice Loss", 2)
            ReportLogParas.PassFail.CT = CheckinLine(iLogFile, "Connector Loss", 2)
            ReportLogParas.PassFail.CL = CheckinLine(iLogFile, "Connector Loss Other", 2)
            ReportLogParas.PassFail.DL = CheckinLine(iLogFile, "Device Loss", 2)
            ReportLogParas.PassFail.UA = CheckinLine(iLogFile, "Uncertainty", 2)

            ' Reads one set of limits per wavelength. At most four sets are read even if the log
            ' states a larger count, because only four prefixes exist.
            For iWaveLenCount = 0 To ReportLogParas.NumOfWavelength - 1

                Select Case iWaveLenCount
                    Case 0 : WavePrefix = "1st "
                    Case 1 : WavePrefix = "2nd "
                    Case 2 : WavePrefix = "3rd "
                    Case 3 : WavePrefix = "4th "
                    Case Else : Exit For
                End Select

                ReportLogParas.Wavelength(iWaveLenCount) = CheckinLine(iLogFile, WavePrefix & "Wavelength", 2)

                ReportLogParas.PassFail.WL(iWaveLenCount).FA = CheckinLine(iLogFile, WavePrefix & "Fiber Attenuation", 2)
                ReportLogParas.PassFail.WL(iWaveLenCount).ML = CheckinLine(iLogFile, WavePrefix & "Max Loss", 2)
                ReportLogParas.PassFail.WL(iWaveLenCount).OL = CheckinLine(iLogFile, WavePrefix & "ORL Loss", 2)
                ReportLogParas.PassFail.WL(iWaveLenCount).SimpleLimit = CheckinLine(iLogFile, WavePrefix & "Simple Limit", 2)
                ReportLogParas.PassFail.WL(iWaveLenCount).SimpleLimitR = CheckinLine(iLogFile, WavePrefix & "ORL Limit", 2)
            Next
        Catch ex As Exception
            sListOfMissingIDs = sListOfMissingIDs & "Wavelength Data, "
        End Try


        Try
            sLine = LineInput(iLogFile)
            sLine = LineInput(iLogFile)
            ' The last section; if it reads correctly, the list built so far is returned
            ' unchanged.
            If InStr(sLine, "[Implicit Params]") > 0 Then
                ReportLogParas.TestDirections = CheckinLine(iLogFile, "Test Directions", 2)
                ReportLogParas.MeterConnections = CheckinLine(iLogFile, "Meter Connections", 2)
                ReportLogParas.NumCharDisplay = CheckinLine(iLogFile, "Num Char Display", 2)
            Else : sListOfMissingIDs = sListOfMissingIDs & "[Implicit Params], " : GoTo Incomplete
            End If
        Catch ex As Exception
            sListOfMissingIDs = sListOfMissingIDs & "[Implicit Params], "
        End Try

' Reached either by falling through after the last section or by the jump taken when a section
' header is missing.
Incomplete:
        CheckInTestParas = sListOfMissingIDs
    End Function

End Class
End Namespace
