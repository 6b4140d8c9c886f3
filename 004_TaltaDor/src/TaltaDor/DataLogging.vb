' Runs a worksheet that records power readings from a connected meter and keeps a chart, summary
' statistics and a tab-delimited log file in step with them. Readings come one at a time from a
' button press, or automatically on each data-ready event from the device. Every new point passes
' through AddNewPoint, which writes the next row from row 21 down, bumps the count in C13 and then
' calls UpdateStatistics and UpdateChart. C13 is therefore the shared state that every routine
' reads to find the end of the log. The flags m_AutoLogOn and m_LogContinue form the running,
' paused and idle states of automatic logging, and VerifyLogon blocks editing while either is set.
' Controls are created once, bound to the WithEvents fields by name, and the sheet is set up again
' on each activation.
Imports System.Windows.Forms.Application
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel
Imports MSForms = Microsoft.Vbe.Interop.Forms
Imports Microsoft.Office.Core
Imports System.IO
Imports System.Security.Permissions
Imports System.Resources
Imports WelsaNix.General

Namespace TaltaDor
Partial Public Class DataLogging      ' Attached to WorkSheet called "DataLogging"
    ' ModuleNumber for error reporting
    Private Const ModNum As Integer = 52

    ''' <summary>
    ''' UpdateStatistics writes $C$13, G14, G15 and F16 into its formula strings as literals, so
    ''' moving LogIndexCell, LinStatAvgCell, LinStatSigmaCell or LogRefCell means editing those
    ''' strings as well.
    ''' </summary>
    Private Const LogDateCell As String = "C11"
    Private Const LambdaCell As String = "C12"
    ''' <summary>
    ''' C13 holds the number of points in the log, which is also the offset of the next free row
    ''' from LogFirstRow; every routine that adds, removes or reads points relies on it.
    ''' </summary>
    Private Const LogIndexCell As String = "C13"
    ''' <summary>
    ''' Absolute form of LogIndexCell, read by UpdateChart; keep it equal to LogIndexCell.
    ''' </summary>
    Private Const LogIndexCellAbs As String = "$C$13"
    ''' <summary>
    ''' C14 is the buffer size: automatic logging stops when the count reaches it, a manual reading
    ''' overwrites it with the current count, and PrintDataAndSummary uses it to size the print
    ''' area.
    ''' </summary>
    Private Const LogSizeCell As String = "C14"
    ''' <summary>
    ''' C15 holds the logging interval in seconds; cmdStartAutoLog multiplies it by 1000 before
    ''' handing it to the meter.
    ''' </summary>
    Private Const LogIntervalCell As String = "C15"
    Private Const RelativeCell As String = "C16"
    Private Const LogFileCell As String = "C17"
    ''' <summary>
    ''' F16 holds the reference subtracted from readings in relative mode, or an empty string in
    ''' absolute mode; the column G formulas and the F14 average read it.
    ''' </summary>
    Private Const LogRefCell As String = "F16"
    Private Const LogDescCell As String = "C18"
    Private Const StatCurrentCell As String = "F11"
    Private Const StatMaxCell As String = "F12"
    Private Const StatMinCell As String = "F13"
    Private Const StatAvgCell As String = "F14"
    Private Const StatSigmaCell As String = "F15"
    Private Const LinStatAvgCell As String = "G14"
    Private Const LinStatSigmaCell As String = "G15"

    ''' <summary>
    ''' Rows from 21 down hold one point each, so point n lives in row 20 + n.
    ''' </summary>
    Private Const LogFirstRow As Integer = 21

    Private Const LogPointNoCol As String = "B"
    Private Const LogTimeCol As String = "C"
    Private Const LogPointDataCol As String = "D"
    ''' <summary>
    ''' Column G holds one formula per data row, built from that row's D value and F16; its results
    ''' feed the G14 and G15 statistics.
    ''' </summary>
    Private Const LinPointDataCol As String = "G"

    ''' <summary>
    ''' Print areas used by the three print routines; A1:H9 is also the box the chart is fitted
    ''' into.
    ''' </summary>
    Private Const GraphSummaryArea As String = "A1:H19"
    Private Const GraphOnlyArea As String = "A1:H9"
    Private Const SummaryAreaStart As String = "A10"

    Private Const PrintAreaRightMostCol As String = "H"

    ''' <summary>
    ''' Used to find the chart again in UpdateChart and to stop AddLoggingChart from creating a
    ''' second one.
    ''' </summary>
    Private Const DataLogChartName As String = "DataLoggingChart1"

    Private m_Initialised As Boolean
    ''' <summary>
    ''' Set while UpdateWavelengthList refills the combo box, so that cboWavelength_Change ignores
    ''' the change events this causes.
    ''' </summary>
    Private bUpdataWaveLenList As Boolean = False
    ''' <summary>
    ''' Set once AddOnSheetButtons has run and cleared by RemoveControls, so DoActivate adds the
    ''' controls only when they are missing.
    ''' </summary>
    Private bButtonsOn As Boolean = False
    ''' <summary>
    ''' True while automatic logging is running; GetUpdate_DataReadyEvent drops every event while it
    ''' is False.
    ''' </summary>
    Private m_AutoLogOn As Boolean = False
    ''' <summary>
    ''' True while automatic logging is paused; the start button then shows its Continue caption and
    ''' resumes the log instead of starting a new one.
    ''' </summary>
    Private m_LogContinue As Boolean
    ''' <summary>
    ''' No routine here sets it back to empty, so the first-reading block in cmdNewReading runs only
    ''' until some text has been stored.
    ''' </summary>
    Private m_CurrentLogFile As String = ""  ' blank if no logged data, otherwise full path and file name
    ''' <summary>
    ''' A C15 value of 2.5 seconds gives 2500; a new log is refused when the result is under 1000.
    ''' </summary>
    Private m_LogInterval As Double    ' in milliseconds
    ''' <summary>
    ''' Set by a manual reading; when automatic logging ends, Undo is left enabled only if this is
    ''' set.
    ''' </summary>
    Private m_MenualReading As Boolean

    ''' <summary>
    ''' Five slots, indexes 0 to 4, so UpdateWavelengthList lists at most five wavelengths; slot k
    ''' holds the meter's wavelength id for combo entry k.
    ''' </summary>
    Private DLWavelenMap(4) As Integer      ' maps list boxes onto wavelength array indexes for auto test mode

    ''' <summary>
    ''' Resource strings for captions, messages and log-file tags; Dispatch and DoRestoreFromFile
    ''' match text against these same strings, so a file restores its header only while the tag text
    ''' is unchanged.
    ''' </summary>
    Private ctlToolbar As New ResourceManager(GetType(WelsaNix.ctlDataLoggingToolbar))

    ' Datalogging sheet
    Private WithEvents mysheet As Excel.Worksheet

    ' Sheet CommandButtons
    Private WithEvents cmdNewReading As MSForms.CommandButton
    Private WithEvents cmdUndo As MSForms.CommandButton
    Private WithEvents cmdSaveReadings As MSForms.CommandButton
    Private WithEvents cmdClearLog As MSForms.CommandButton
    ''' <summary>
    ''' Its caption serves as both Start and Continue, and cmdStopAutoLog_Click compares that
    ''' caption to decide whether logging has fully stopped.
    ''' </summary>
    Private WithEvents cmdStartAutoLog As MSForms.CommandButton
    Private WithEvents cmdStopAutoLog As MSForms.CommandButton
    ' Sheet Controls
    Private WithEvents chkRelativeMode As MSForms.CheckBox
    ''' <summary>
    ''' Its ListIndex picks the DLWavelenMap slot, and its text is the wavelength compared against
    ''' auto-test data.
    ''' </summary>
    Private WithEvents cboWavelength As MSForms.ComboBox

    ''' <summary>
    ''' One parsed log-file line; an iNum below zero marks a line that LogDataFields could not read.
    ''' </summary>
    Public Structure DataLogItem
        Public iNum As Integer
        Public tTime As DateTime
        Public dPower As Double
    End Structure

    ''' <summary>
    ''' Source of the device's data-ready and disconnect events; it is set on activation and cleared
    ''' on deactivation and disposal, so no readings arrive while the sheet is not active.
    ''' </summary>
    Private WithEvents GetUpdate As LanreLix.kits.CEvents

#Region " Initialisation functions:"

    ' Initialises the screen:
    Private Sub InitialiseMe()
        ' Runs once per instance from DoActivate: it stamps today's date, disables Undo because
        ' nothing has been read yet and makes sure the chart object exists. The cursor is restored
        ' in Finally even when a step fails.
        Try
            SetWaitCursor()

            SetDefaultPosition()

            mysheet.Range(LogDateCell).Value = Today()
            cmdUndo.Enabled = False
            AddLoggingChart()

        Catch ex As Exception
            GerrorMessenger(ModNum, 1, ex.Message)
        Finally
            RestoreCursor()
        End Try
    End Sub

#End Region

#Region " Control change events:"

    ''' <summary>
    ''' Switches the meter between relative and absolute mode to match the check box, and records
    ''' the reference in F16 for column G and the F14 average. It is ignored when the meter is
    ''' unlinked or logging is running or paused.
    ''' </summary>
    Private Sub chkRelativeMode_Click() Handles chkRelativeMode.Click
        ' Control class: MSForms.CheckBox
        ' Contains: The relative mode switch state
        ' Writes to: The meter's relative mode state

        If Not ThisWorkbook.m_tester.netMeter.LinkState() Then
            Exit Sub
        End If

        If VerifyLogon() Then
            Exit Sub
        End If

        Try
            If chkRelativeMode.Value = True Then
                ThisWorkbook.m_tester.netMeter.RelativeMode(True)
                ' The reference shown here is the same value that cmdNewReading and the data-ready
                ' handler subtract from each reading in relative mode.
                mysheet.Range(LogRefCell).Value = ThisWorkbook.m_tester.netMeter.Reference()
            Else
                ThisWorkbook.m_tester.netMeter.RelativeMode(False)
                mysheet.Range(LogRefCell).Value = ""
            End If
            mysheet.Range(LambdaCell).Value() = ThisWorkbook.m_tester.netMeter.Wavelength()
        Catch ex As Exception
            GerrorMessenger(ModNum, 3, ex.Message)
        End Try
    End Sub

#End Region

#Region " Command Button functions:"

    ''' <summary>
    ''' Blanks columns B to D and zeroes the count, then lets UpdateStatistics and UpdateChart
    ''' rebuild from an empty log. Row 16020 is the last row of a full 16000-point log (21 + 16000 -
    ''' 1), the largest size cmdStartAutoLog allows. Refused while logging is running or paused.
    ''' </summary>
    Private Sub cmdClearLog_Click() Handles cmdClearLog.Click
        ' Clear the log except the re-display the wavelength

        Try
            If VerifyLogon() Then
                Exit Sub
            End If

            Dim lastrow As Integer = 16020
            mysheet.Range(LogPointNoCol & LogFirstRow & ":" & LogPointDataCol & lastrow).Value = ""
            mysheet.Range(LogIndexCell).Value = 0
            UpdateStatistics()
            UpdateChart()

            ' Set default position after updating
            mysheet.Range(LogPointDataCol & LogFirstRow).Select()

            ' Selecting D21 and then C13 leaves C13 active, which cmdUndo_Click treats as a
            ' request to remove the last point.
            mysheet.Range(LogIndexCell).Select()

            cmdUndo.Enabled = False

        Catch Ex As Exception
            GerrorMessenger(ModNum, 4, Ex.Message)
        End Try

    End Sub

    Private Sub cmdNewReading_Click() Handles cmdNewReading.Click
        ' Read a new data item from the meter unit, putting NO into
        ' the MeasNoCol and adding data to next empty row with new 
        ' data in RawDataCol.
        If VerifyLogon() Then
            Exit Sub
        End If

        If Not ThisWorkbook.m_tester.netMeter.LinkState() Then
            Exit Sub
        End If

        SetWaitCursor()
        Dim dBref As Double         ' the current scale reference - 0 if absolute
        Dim nCurrentIndex As Integer
        Dim dNewPower As Double     ' power to write out

        Try

            ' Temporarily get the reference with no local scale factor:
            If ThisWorkbook.m_tester.netMeter.RelativeMode Then
                dBref = ThisWorkbook.m_tester.netMeter.Reference
            Else
                dBref = 0.0#
            End If

            ' In auto test mode the value comes from GetPowerinAutoTestMode, which returns False
            ' when no matching reading exists; Exit Sub inside the Try still runs Finally and
            ' restores the cursor.
            If ThisWorkbook.m_tester.netMeter.AutoTestMode() Then
                If Not GetPowerinAutoTestMode(dNewPower) Then
                    Exit Sub
                End If

                dNewPower = dNewPower - dBref
            Else
                ' The logged value is relative to the reference: a reading of -12.0 with a
                ' reference of -2.5 is logged as -9.5, and absolute mode subtracts 0.
                dNewPower = ThisWorkbook.m_tester.netMeter.Power - dBref
            End If

            nCurrentIndex = mysheet.Range(LogIndexCell).Value()

            ' This branch fills the header cells only while m_CurrentLogFile is still empty.
            If m_CurrentLogFile = "" Then
                ' No readings logged so far, start a new log file, filename to be determined:
                m_CurrentLogFile = ctlToolbar.GetString("DataLogMsg1.Text")
                ' The general date format stamps the date and time of the first reading in C11,
                ' replacing the date-only value set by InitialiseMe.
                mysheet.Range(LogDateCell).Value() = Format(Now(), "G")
                mysheet.Range(LogFileCell).Value() = m_CurrentLogFile
                mysheet.Range(LogDescCell).Value() = ctlToolbar.GetString("DataLogMsg2.Text")
            End If

            ' Add a point with the specified power or ratio:
            AddNewPoint(dNewPower)
            ' After each manual reading C14 equals the new count, for example 7 after the seventh
            ' point.
            mysheet.Range(LogSizeCell).Value = mysheet.Range(LogIndexCell).Value

            ' Remembered so that the stop and end-of-log paths keep Undo enabled.
            m_MenualReading = True
            cmdUndo.Enabled = True

        Catch Ex As Exception
            GerrorMessenger(ModNum, 5, Ex.Message)
        Finally
            RestoreCursor()
        End Try

    End Sub

    ''' <summary>
    ''' Finds a power value for the selected combo wavelength while the meter is in auto test mode,
    ''' writing it to dPower and returning True only when one is found. Any failure, mismatch or
    ''' missing data leaves dPower unchanged and returns False, and both callers then skip the
    ''' point.
    ''' </summary>
    Private Function GetPowerinAutoTestMode(ByRef dPower As Double) As Boolean
        Dim data As LanreLix.kits.netATData = Nothing
        Dim netInfo As LanreLix.kits.netATData = Nothing
        Dim bFound As Boolean = False
        Dim i As Integer, nIndex As Integer

        Try

            ' Non-numeric combo text is treated like no selection and produces a warning instead
            ' of a reading.
            If IsNumeric(cboWavelength.Text) Then
                nIndex = cboWavelength.ListIndex
            Else
                nIndex = -1
            End If

            If nIndex = -1 Then
                MsgBox(ctlToolbar.GetString("DataLogMsg13.text"), MsgBoxStyle.Information, General.m_ProgName & " " & WelsaNix.General.KITSMsg.GetString("WarningText.Text"))
                Exit Try
            End If

            ' Two-way mode reads the info and the data for the wavelength id that DLWavelenMap
            ' stores for the selected entry, then requires the reported wavelength to equal the
            ' combo text exactly.
            If ThisWorkbook.m_tester.netMeter.AutoTestTwoWayMode() Then
                netInfo = ThisWorkbook.m_tester.netMeter.AutoTest2WayInfo(DLWavelenMap(nIndex))
                If netInfo Is Nothing Then
                    Exit Try
                End If

                data = ThisWorkbook.m_tester.netMeter.AutoTest2WayData(DLWavelenMap(nIndex))

                If data Is Nothing Then
                    Exit Try
                End If

                If netInfo.Wavelength() <> CDbl(cboWavelength.Text) Then
                    Exit Try
                End If

                ' Readings at or below -99.0 are treated as no signal and rejected in both modes.
                If data.PowerReading() <= -99.0 Then
                    Exit Try
                End If

                dPower = data.PowerReading()
                bFound = True

            Else
                ' In one-way mode, find a reading within 5 nm of the wavelength selected
                For i = 1 To cboWavelength.ListCount
                    ' Polls AutoTestData at most once per list entry and skips empty results; with
                    ' 1550 selected, a reading reported at 1553 is accepted and one at 1556 is
                    ' not.
                    data = ThisWorkbook.m_tester.netMeter.AutoTestData()
                    If data Is Nothing Then
                        Continue For
                    End If
                    If Math.Abs(data.Wavelength - CDbl(cboWavelength.Text)) < 5.0 Then    ' Change 5 to 10 if selmeter ver > 1.01
                        If data.PowerReading() > -99.0 Then
                            dPower = data.PowerReading()
                            bFound = True
                            Exit For
                        End If
                    End If
                Next i
            End If
        Catch ex As Exception
            GerrorMessenger(ModNum, 6, ex.Message)
        End Try

        Return bFound
    End Function

    ''' <summary>
    ''' Appends one point in the row after the current count: with C13 at 5 the value goes to row 26
    ''' as point 6, and C13 becomes 6. It also writes the time of day and the column G formula, then
    ''' calls UpdateStatistics and UpdateChart, so callers need not. Any exception ends the method
    ''' quietly.
    ''' </summary>
    Private Sub AddNewPoint(ByVal DataPoint As Double)
        Dim nCurrentIndex As Integer, nCurrentRow As Integer
        Try
            nCurrentIndex = mysheet.Range(LogIndexCell).Value()
            ' Calculate index of next data row:
            nCurrentRow = LogFirstRow + nCurrentIndex
            nCurrentIndex += 1

            ' The value is formatted to at most two decimals, so -3.456 becomes -3.46.
            mysheet.Range(LogPointDataCol & nCurrentRow).Value = Format(DataPoint, "0.##")
            ' The formula text is assembled from the function names returned by ThisWorkbook.f,
            ' with the row's D cell plus F16, divided by 10, inside it; DoRestoreFromFile builds
            ' the identical formula, and the two must stay in step.
            mysheet.Range(LinPointDataCol & nCurrentRow).Formula = "=" & ThisWorkbook.f(ThisWorkbook.FX.m_10pow) & "(" & _
                ThisWorkbook.f(ThisWorkbook.FX.m_Ln) & "(10)*(" & LogPointDataCol & nCurrentRow & "+" & LogRefCell & ")/10)"

            ' TimeString gives the current time of day as text, which DoSaveToFile later reads
            ' back through the cell's Text.
            mysheet.Range(LogTimeCol & nCurrentRow).Value = TimeString
            mysheet.Range(LogPointNoCol & nCurrentRow).Value = nCurrentIndex
            mysheet.Range(LogIndexCell).Value = nCurrentIndex
            UpdateStatistics()
            UpdateChart()
            ' Return to default position:
            If ThisWorkbook.m_Prefs.ShowBottomLogArea Then
                mysheet.Range(LogPointDataCol & nCurrentRow).Select()
            Else
                mysheet.Range(LogIndexCell).Select()
            End If

        Catch e As Exception
        End Try
    End Sub

    Private Function LogDataFields(ByVal sItem As String) As DataLogItem
        ' Takes a string (sItem) denoting a tab delimited line in the
        ' LogFile, and returns a DataLogItem structure containing the
        ' line's components.
        ' Requirement:  On entry, sItem may or may not be enclosed in a pair
        '               of double quotes.  On exit though, the double quotes
        '               are removed.
        '               If the file was corrupted, the iNum value of the returning
        '               DataLogItem will be less than 0.  On trouble detected, makes
        '               an entry in the error log file.
        Dim sDataItem As String
        Dim intPtrA As Integer      ' pointer to  first delimiter in data string
        Dim intPtrB As Integer      ' second delimiter in data string
        Dim Seperator As String = Chr(9) ' tab character as delimeter

        Try
            sDataItem = sItem

            ' Quotes are stripped only when they are at both ends; a line quoted at one end only
            ' is parsed as it is.
            If (Left$(sItem, 1) = """") And (Right$(sItem, 1) = """") Then
                sDataItem = Right(sItem, Len(sItem) - 1)
                sDataItem = Left(sDataItem, Len(sDataItem) - 1)
            End If

            intPtrA = InStr(sDataItem, Seperator)
            With LogDataFields
                .iNum = Trim(Left(sDataItem, intPtrA - 1)) 'The item number
                intPtrB = InStr(intPtrA + 1, sDataItem, Seperator)
                .tTime = Trim(Right(Left(sDataItem, intPtrB - 1), intPtrB - intPtrA))  ' the time
                .dPower = Trim(Right(sDataItem, Len(sDataItem) - intPtrB))  'the dBm value
            End With

        Catch ex As Exception
            ' A line without a tab makes intPtrA 0, so Left gets a negative length and throws,
            ' which lands here.
            LogDataFields.iNum = -1  ' bomb the calling procedure.
            GerrorMessenger(ModNum, 9, ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Rewrites the whole file at m_CurrentLogFile in UTF-16, replacing any earlier content. It
    ''' writes a header of "tag = value" lines using the resource tags, then one numbered,
    ''' tab-separated line per point holding the time text and the value, which is the layout
    ''' DoRestoreFromFile reads back. If the file cannot be opened, a message is shown and nothing
    ''' is written.
    ''' </summary>
    Private Sub DoSaveToFile()
        Dim dData As Double ' to buffer the data before outputing to file
        Dim i As Integer, tLogLength As Integer
        Dim streamOut As StreamWriter = Nothing
        Dim sydTime As String

        Try
            streamOut = New StreamWriter(m_CurrentLogFile, False, System.Text.Encoding.Unicode)
        Catch ex As Exception
            MsgBox(m_CurrentLogFile & ": " & ctlToolbar.GetString("DataLogMsg4.Text"))
            Exit Sub
        End Try

        Try
            ' Save the type of file into the file, in case it is important later...
            streamOut.WriteLine(ctlToolbar.GetString("LogFileTag1.Text") & " = KI-Log 4.1")
            ' Now save the log details:
            streamOut.WriteLine(ctlToolbar.GetString("LogFileTag2.Text") & " = " & _
                Format(mysheet.Range(LogDateCell).Value, "G"))
            streamOut.WriteLine(ctlToolbar.GetString("LogFileTag3.Text") & " = " & mysheet.Range(LambdaCell).Value)
            ' The format line and this count are saved, but DoRestoreFromFile ignores both and
            ' counts the point lines instead.
            streamOut.WriteLine(ctlToolbar.GetString("LogFileTag4.Text") & " = " & mysheet.Range(LogIndexCell).Value)
            streamOut.WriteLine(ctlToolbar.GetString("LogFileTag8.Text") & " = " & mysheet.Range(LogIntervalCell).Value)
            ' These literal "Yes" and "No" strings are what DoRestoreFromFile compares against.
            streamOut.WriteLine(ctlToolbar.GetString("LogFileTag5.Text") & " = " & IIf(chkRelativeMode.Value, "Yes", "No"))
            ' An empty F16 in absolute mode is saved as 0.
            If IsNumeric(mysheet.Range(LogRefCell).Value()) Then
                dData = mysheet.Range(LogRefCell).Value()
            Else
                dData = 0.0#
            End If
            streamOut.WriteLine(ctlToolbar.GetString("LogFileTag6.Text") & " = " & dData)
            streamOut.WriteLine(ctlToolbar.GetString("LogFileTag7.Text") & " = " & mysheet.Range(LogDescCell).Value)

            tLogLength = mysheet.Range(LogIndexCell).Value
            ' Points are numbered 1 to n by row order rather than copied from column B, and the
            ' time is read through Text, so the file holds what the cell displays.
            For i = 1 To tLogLength
                sydTime = mysheet.Range(LogTimeCol & LogFirstRow + i - 1).Text
                dData = mysheet.Range(LogPointDataCol & LogFirstRow + i - 1).Value
                streamOut.WriteLine(i & vbTab & sydTime & vbTab & dData)
            Next i

            ' Finished, so close file
        Catch ex As Exception
            GerrorMessenger(ModNum, 10, ex.Message)
        Finally
            streamOut.Close()
        End Try


    End Sub

    ''' <summary>
    ''' Loads a log file written by DoSaveToFile back into the sheet: the header values go to their
    ''' cells, and each point's number, time and power to the log rows.
    ''' </summary>
    Private Sub DoRestoreFromFile()
        Dim VaR_Result As Object
        Dim streamIn As StreamReader = Nothing
        Dim sLine As String, sTag As String, sValue As String
        Dim item As DataLogItem
        Dim nRow As Integer = LogFirstRow

        If VerifyLogon() Then Exit Sub
        ' A cancelled dialog returns a value that is not a string, so the VarType test ends the
        ' routine.
        VaR_Result = KitsApplication.GetOpenFilename("Log Files (*.log),*.log", 0, ctlToolbar.GetString("DataLogMsg3.Text"))
        If VarType(VaR_Result) <> vbString Then Exit Sub

        Try
            streamIn = New StreamReader(CStr(VaR_Result), System.Text.Encoding.Unicode)
            ' The old log is cleared only after the file has opened, so a file that cannot be
            ' opened leaves the sheet untouched; the clear is not refused here because VerifyLogon
            ' has already returned False.
            cmdClearLog_Click()
            Do While streamIn.Peek() >= 0
                sLine = streamIn.ReadLine()
                ' Any line with a tab is taken as a point, and any other line containing " = " as
                ' a header, so header and point lines are recognised wherever they appear.
                If InStr(sLine, vbTab) > 0 Then
                    ' A point: number, time and power, as LogDataFields reads them.
                    item = LogDataFields(sLine)
                    ' One unreadable point ends the read; the points before it stay and are
                    ' counted.
                    If item.iNum < 0 Then Exit Do
                    mysheet.Range(LogPointNoCol & nRow).Value = item.iNum
                    mysheet.Range(LogTimeCol & nRow).Value = item.tTime.ToString("HH:mm:ss")
                    mysheet.Range(LogPointDataCol & nRow).Value = item.dPower
                    mysheet.Range(LinPointDataCol & nRow).Formula = "=" & ThisWorkbook.f(ThisWorkbook.FX.m_10pow) & "(" & _
                        ThisWorkbook.f(ThisWorkbook.FX.m_Ln) & "(10)*(" & LogPointDataCol & nRow & "+" & LogRefCell & ")/10)"
                    ' nRow advances only for points that were read, so rows are packed from row 21
                    ' while the point numbers from the file are kept.
                    nRow += 1
                ElseIf InStr(sLine, " = ") > 0 Then
                    ' A header line: tag = value.
                    sTag = Left(sLine, InStr(sLine, " = ") - 1)
                    sValue = Mid(sLine, InStr(sLine, " = ") + 3)
                    ' Tags are compared with the current resource strings, so a file written with
                    ' different tag text keeps its points but loses its header values.
                    Select Case sTag
                        Case ctlToolbar.GetString("LogFileTag2.Text")
                            mysheet.Range(LogDateCell).Value = sValue
                        Case ctlToolbar.GetString("LogFileTag3.Text")
                            mysheet.Range(LambdaCell).Value = sValue
                        Case ctlToolbar.GetString("LogFileTag8.Text")
                            mysheet.Range(LogIntervalCell).Value = sValue
                        Case ctlToolbar.GetString("LogFileTag5.Text")
                            chkRelativeMode.Value = (sValue = "Yes")
                        Case ctlToolbar.GetString("LogFileTag6.Text")
                            mysheet.Range(LogRefCell).Value = sValue
                        Case ctlToolbar.GetString("LogFileTag7.Text")
                            mysheet.Range(LogDescCell).Value = sValue
                    End Select
                End If
            Loop
            ' The count comes from the rows filled: three point lines leave nRow at 24, which
            ' gives 24 - 21 = 3.
            mysheet.Range(LogIndexCell).Value = nRow - LogFirstRow
            ' The restored file becomes the current log file shown in C17.
            m_CurrentLogFile = CStr(VaR_Result)
            mysheet.Range(LogFileCell).Value = m_CurrentLogFile
            UpdateStatistics()
            UpdateChart()
        Catch ex As Exception
            GerrorMessenger(ModNum, 48, ex.Message)
        Finally
            If streamIn IsNot Nothing Then streamIn.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Asks for a file name and saves the whole log there; a cancelled dialog changes nothing, and
    ''' the chosen name becomes the current log file.
    ''' </summary>
    Private Sub cmdSaveReadings_Click() Handles cmdSaveReadings.Click
        Dim VaR_Result As Object

        ' Ask which file to save to and save if Ok file to file:
        VaR_Result = KitsApplication.GetSaveAsFilename("*.log", "Log Files (*.log),*.log", 0, ctlToolbar.GetString("DataLogMsg3.Text"))
        If VarType(VaR_Result) <> vbString Then
            Exit Sub
        End If

        m_CurrentLogFile = VaR_Result
        mysheet.Range(LogFileCell).Value() = m_CurrentLogFile
        ' Save Data to file:
        DoSaveToFile()

    End Sub

    ''' <summary>
    ''' Starts a new automatic log, or resumes a paused one. Resuming only reapplies the interval
    ''' and the state flags and keeps the existing points. A new start checks C14 and C15, sets the
    ''' meter's mode, asks for a file, clears the log, writes the header file and then switches on
    ''' the meter's timer. While logging runs, the buttons and the connect control are disabled.
    ''' </summary>
    Private Sub cmdStartAutoLog_Click() Handles cmdStartAutoLog.Click
        ' Set up Autolog and return if Ok.
        Dim ItemCount As Long
        Dim VaR_Result As Object
        If Not ThisWorkbook.m_tester.netMeter.LinkState() Then
            Exit Sub
        End If

        Try
            ' m_LogContinue is set only by stopping a running log, so this branch resumes with the
            ' points kept and no new file.
            If m_LogContinue Then
                ' If in Restart mode, do this:
                ' Do reset as above:
                m_LogInterval = (mysheet.Range(LogIntervalCell).Value()) * 1000.0#
                ThisWorkbook.m_tester.netMeter.TimerInterval(m_LogInterval)
                m_AutoLogOn = True
                m_LogContinue = False
                SetDefaultPosition()
                KitsApplication.ActiveWindow.DisplayWorkbookTabs = False
                ToggleStartContinue()

                m_MenualReading = False
                EnableButtons(False)
                EnableConnectCtl(False)

                Exit Sub
            End If

        Catch Ex As Exception
            GerrorMessenger(ModNum, 11, Ex.Message)
        End Try

        Try
            ' If we reach this point, we must be starting a new autolog session.
            ItemCount = mysheet.Range(LogSizeCell).Value()

            ' C14 must be between 1 and 16000 points; 16000 matches the rows that cmdClearLog
            ' blanks.
            If ItemCount > 16000 Then
                MsgBox(ctlToolbar.GetString("DataLogMsg7.Text") & " 16000", MsgBoxStyle.Exclamation)
                Exit Sub
            End If

            If ItemCount < 1 Then
                MsgBox(ctlToolbar.GetString("DataLogMsg8.Text") & " 16000", MsgBoxStyle.Exclamation)
                Exit Sub
            End If

            ' The seconds in C15 become milliseconds: 0.5 gives 500 and is refused, while 1 gives
            ' exactly 1000 and is accepted.
            m_LogInterval = (mysheet.Range(LogIntervalCell).Value()) * 1000.0#
            ' Each 'burst' is one second, minimum interval of 1000 ms.
            If m_LogInterval < 1000 Then
                MsgBox(ctlToolbar.GetString("DataLogMsg9.Text"), MsgBoxStyle.Exclamation)
                Exit Sub
            End If

            ThisWorkbook.m_tester.netMeter.AutoTestMode()

            If chkRelativeMode.Value = True Then
                ThisWorkbook.m_tester.netMeter.RelativeMode(True)
                mysheet.Range(LogRefCell).Value = ThisWorkbook.m_tester.netMeter.Reference()
            Else
                ThisWorkbook.m_tester.netMeter.RelativeMode(False)
            End If

            ' The file is chosen before the log is cleared, so cancelling here leaves the existing
            ' points in place.
            VaR_Result = KitsApplication.GetSaveAsFilename("*.log", "Log Files (*.log),*.log", 0, ctlToolbar.GetString("DataLogMsg3.Text"))
            If VarType(VaR_Result) <> vbString Then
                Exit Sub
            End If

            m_CurrentLogFile = VaR_Result
            mysheet.Range(LogDateCell).value() = Format(Now(), "G")
            mysheet.Range(LogFileCell).value() = m_CurrentLogFile
            ' The clear is not refused here because m_AutoLogOn and m_LogContinue are not set
            ' until after the timer starts.
            cmdClearLog_Click()
            ' Row 21 is filled with 1, 0 and 0 while C13 stays at 0, so the first reading written
            ' by AddNewPoint lands on this same row.
            mysheet.Range(LogPointNoCol & LogFirstRow).value() = 1
            mysheet.Range(LogTimeCol & LogFirstRow).value() = 0
            mysheet.Range(LogPointDataCol & LogFirstRow).value() = 0

            UpdateChart()
            ' Writes the header with zero points at once, so the chosen file exists from the
            ' start; the full log is written again when the buffer fills.
            DoSaveToFile()

            SetDefaultPosition()

            KitsApplication.ActiveWindow.DisplayWorkbookTabs = False

            ' The timer is started before m_AutoLogOn is set, so any event that arrives in between
            ' is dropped by GetUpdate_DataReadyEvent.
            ThisWorkbook.m_tester.netMeter.TimerInterval(m_LogInterval)
            ThisWorkbook.m_tester.netMeter.TimerOn(True)

            m_AutoLogOn = True
            m_LogContinue = False
            ToggleStartContinue()
            cmdUndo.Enabled = False

            m_MenualReading = False
            EnableButtons(False)
            EnableConnectCtl(False)
            ' The first control of the named command bar stays disabled until logging is stopped
            ' or the buffer fills.
            KitsApplication.CommandBars("Sollemex").Controls(1).Enabled = False

        Catch Ex As Exception
            GerrorMessenger(ModNum, 12, Ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Moves the state down one level: running becomes paused, paused becomes idle, and idle stays
    ''' idle. The meter's timer is not switched off here; data-ready events are simply ignored once
    ''' m_AutoLogOn is False. The buttons, the connect control and the command-bar control come back
    ''' only when idle, which is detected by the start button showing its Start caption after
    ''' ToggleStartContinue.
    ''' </summary>
    Private Sub cmdStopAutoLog_Click() Handles cmdStopAutoLog.Click
        ' Stops the current Autolog session
        Try
            If m_AutoLogOn Then
                m_AutoLogOn = False
                m_LogContinue = True
                SetDefaultPosition()
            ElseIf m_LogContinue Then
                m_AutoLogOn = False
                m_LogContinue = False
                SetDefaultPosition()
            End If
            ToggleStartContinue()

            If cmdStartAutoLog.Caption = ctlToolbar.GetString("DataLogSheetButton5.Text") Then
                EnableButtons(True)
                ' Undo stays disabled unless a manual reading was taken.
                If Not m_MenualReading Then
                    cmdUndo.Enabled = False
                End If
                EnableConnectCtl(True)

                Try
                    KitsApplication.CommandBars("Sollemex").Controls(1).Enabled = True
                    KitsApplication.ActiveWindow.DisplayWorkbookTabs = True
                Catch Ex As Exception
                    GerrorMessenger(ModNum, 13, Ex.Message)
                End Try
            End If

        Catch Ex As Exception
            GerrorMessenger(ModNum, 14, Ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Removes one point and closes the gap. The point removed is the one in the active cell's row;
    ''' if C13 is active or the active cell cannot be read, the last point goes. Example: with 4
    ''' points and the cursor in row 22, rows 23 and 24 move up as points 2 and 3, row 24 is blanked
    ''' and C13 becomes 3. An active cell outside rows 21 to 24 changes nothing.
    ''' </summary>
    Private Sub cmdUndo_Click() Handles cmdUndo.Click
        Dim Row As Integer                      ' active cell row
        Dim lastItemNum As Integer            ' Last item in buffer
        Dim nRow As Integer                     ' for loop index
        Dim nRowShift As Integer                ' row shift down when deleting last item
        Dim nLastItemRow As Integer             ' Row of last data item to delete

        Dim MySelection As Excel.Range = Nothing                   ' Active cell

        Try

            If VerifyLogon() Then
                Exit Sub
            End If

            Try
                MySelection = KitsApplication.ActiveCell()
            Catch ex As Exception
            End Try

            Row = MySelection.Row

            If Err().Number <> 0 Then
                Err().Clear()
                Row = -1
            End If

            If KitsApplication.ActiveCell.Row = mysheet.Range(LogIndexCell).Row _
                And KitsApplication.ActiveCell.Column = mysheet.Range(LogIndexCell).Column Then
                Row = -1
            End If

            lastItemNum = mysheet.Range(LogIndexCell).Value
            If lastItemNum <= 0 Then
                ' Nothing to ''Undo''
                Exit Sub
            End If

            nRowShift = LogFirstRow
            nLastItemRow = nRowShift + lastItemNum - 1

            ' Set the pointer if there is an active cell in log area:
            If Row < 0 Then
                Row = nLastItemRow  ' select the data entry at the bottom of the active log file
            End If

            ' Check that Row is in range and if so, move it and amend index:
            If Row < nRowShift Or nLastItemRow < Row Then
                Exit Sub
            End If

            For nRow = Row To nLastItemRow - 1
                'shift up one row
                mysheet.Range(LogTimeCol & nRow).value() = mysheet.Range(LogTimeCol & nRow + 1)
                mysheet.Range(LogPointNoCol & nRow).value() = mysheet.Range(LogPointNoCol & nRow + 1).Value - 1
                mysheet.Range(LogPointDataCol & nRow).value() = mysheet.Range(LogPointDataCol & nRow + 1)
            Next nRow
            ' clear the last data line
            mysheet.Range(LogPointNoCol & nLastItemRow & ":" & LogPointDataCol & nLastItemRow).Value() = ""

            lastItemNum = lastItemNum - 1
            mysheet.Range(LogIndexCell).value() = lastItemNum

            UpdateStatistics()
            UpdateChart()

            Try
                ' The cell saved before editing is selected again, so the cursor stays where it
                ' was.
                MySelection.Select()

            Catch ex As Exception
            End Try


        Catch ex As Exception
            GerrorMessenger(ModNum, 15, ex.Message)
        End Try


    End Sub

#End Region

#Region " Worksheet Functions:"


    ''' <summary>
    ''' Rewrites the summary formulas for the current count: with 5 points the last row is 25, so
    ''' the max and min formulas span D21:D25 and the G statistics span G21:G25. The current value
    ''' needs at least one point and the others at least two; otherwise each formula shows an empty
    ''' string. Argument separators come from ThisWorkbook.f.xlArgDelim. Errors are swallowed.
    ''' </summary>
    Private Sub UpdateStatistics()
        ' Updates the statistics, assuming the Log Index cell
        ' contains the last item number.

        Try
            Dim firstrow As Integer = LogFirstRow
            Dim lastitem As Integer = mysheet.Range(LogIndexCell).Value()
            Dim lastrow As Integer = firstrow + lastitem - 1

            With mysheet.Range(StatCurrentCell)
                .Formula = "=" & ThisWorkbook.f(ThisWorkbook.FX.m_if) & "($C$13>0" & ThisWorkbook.f.xlArgDelim & "D" & lastrow & ThisWorkbook.f.xlArgDelim & """"")"
            End With
            With mysheet.Range(StatMaxCell)
                .Formula = "=" & ThisWorkbook.f(ThisWorkbook.FX.m_if) & "($C$13>1" & ThisWorkbook.f.xlArgDelim & ThisWorkbook.f(ThisWorkbook.FX.m_max) & "(D" & firstrow & ":D" & lastrow & ")" & ThisWorkbook.f.xlArgDelim & """"")"
            End With
            With mysheet.Range(StatMinCell)
                .Formula = "=" & ThisWorkbook.f(ThisWorkbook.FX.m_if) & "($C$13>1" & ThisWorkbook.f.xlArgDelim & ThisWorkbook.f(ThisWorkbook.FX.m_min) & "(D" & firstrow & ":D" & lastrow & ")" & ThisWorkbook.f.xlArgDelim & """"")"
            End With
            With mysheet.Range(LinStatAvgCell)
                .Formula = "=" & ThisWorkbook.f(ThisWorkbook.FX.m_if) & "($C$13>1" & ThisWorkbook.f.xlArgDelim & ThisWorkbook.f(ThisWorkbook.FX.m_average) & "(G" & firstrow & ":G" & lastrow & ")" & ThisWorkbook.f.xlArgDelim & """"")"
            End With
            With mysheet.Range(LinStatSigmaCell)
                .Formula = "=" & ThisWorkbook.f(ThisWorkbook.FX.m_if) & "($C$13>1" & ThisWorkbook.f.xlArgDelim & ThisWorkbook.f(ThisWorkbook.FX.m_stdev) & "(G" & firstrow & ":G" & lastrow & ")" & ThisWorkbook.f.xlArgDelim & """"")"
            End With
            With mysheet.Range(StatAvgCell)
                ' F14 and F15 are computed from the G14 and G15 results rather than from column D,
                ' with F16 subtracted from the average.
                .Formula = "=" & ThisWorkbook.f(ThisWorkbook.FX.m_if) & "($C$13>1" & ThisWorkbook.f.xlArgDelim & "10*" & ThisWorkbook.f(ThisWorkbook.FX.m_Log10) & "(G14)-F16" & ThisWorkbook.f.xlArgDelim & """"")"
            End With
            With mysheet.Range(StatSigmaCell)
                .Formula = "=" & ThisWorkbook.f(ThisWorkbook.FX.m_if) & "($C$13>1" & ThisWorkbook.f.xlArgDelim & "10*" & ThisWorkbook.f(ThisWorkbook.FX.m_Log10) & "(1+G15/G14)" & ThisWorkbook.f.xlArgDelim & """"")"
            End With

        Catch Ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Fills the wavelength list with the meter's wavelengths (ids 1 to n) and selects the one it is
    ''' set to; DLWavelenMap keeps each entry's wavelength id for the two-way auto test.
    ''' </summary>
    Private Sub UpdateWavelengthList()
        Dim i As Integer
        Dim dWavelength As Double, dCurrent As Double

        If Not ThisWorkbook.m_tester.netMeter.LinkState() Then
            Exit Sub
        End If

        ' Filling the list must not retune the meter through cboWavelength_Change.
        bUpdataWaveLenList = True
        Try
            cboWavelength.Clear()
            dCurrent = ThisWorkbook.m_tester.netMeter.Wavelength()
            ' Capped at the five slots of DLWavelenMap; a meter reporting three wavelengths fills
            ' slots 0 to 2 with ids 1, 2 and 3.
            For i = 1 To System.Math.Min(CInt(ThisWorkbook.m_tester.netMeter.NumberOfWavelengths()), DLWavelenMap.Length)
                dWavelength = ThisWorkbook.m_tester.netMeter.Wavelength(CByte(i))
                cboWavelength.AddItem(CStr(dWavelength))
                DLWavelenMap(i - 1) = i
                If dWavelength = dCurrent Then cboWavelength.ListIndex = i - 1
            Next i
            mysheet.Range(LambdaCell).Value() = dCurrent
        Catch ex As Exception
            GerrorMessenger(ModNum, 49, ex.Message)
        Finally
            ' The guard is cleared even on failure, so later user changes reach the meter again.
            bUpdataWaveLenList = False
        End Try
    End Sub

    ''' <summary>
    ''' Copies the meter's wavelength to C12, then reuses chkRelativeMode_Click to reapply the check
    ''' box mode and refresh F16.
    ''' </summary>
    Private Sub DoReadWavelength()
        If Not ThisWorkbook.m_tester.netMeter.LinkState() Then
            Exit Sub
        End If

        Try
            SetWaitCursor()
            mysheet.Range(LambdaCell).Value() = ThisWorkbook.m_tester.netMeter.Wavelength
            chkRelativeMode_Click()
        Catch ex As Exception
            GerrorMessenger(ModNum, 17, ex.Message)
        Finally
            RestoreCursor()
        End Try
    End Sub

#End Region

#Region " Events from the tester:"

    ''' <summary>
    ''' A disconnect drops the meter link; routines that check LinkState then do nothing until the
    ''' link is back.
    ''' </summary>
    Private Sub GetUpdate_DisconnectEvent(ByVal nValue As Double) Handles GetUpdate.DisconnectEvent
        ThisWorkbook.m_tester.netMeter.Unlink()
    End Sub

    ''' <summary>
    ''' Clearing the WithEvents field detaches both event handlers.
    ''' </summary>
    Public Sub DisposeOfCEvents()
        GetUpdate = Nothing
    End Sub

    ''' <summary>
    ''' Handles each timer event while logging: it takes a reading as cmdNewReading does, subtracts
    ''' the reference in relative mode and appends it. When the count reaches C14, for example the
    ''' 100th point with C14 at 100, it stops the timer, returns to idle, saves the whole log to the
    ''' current file and re-enables the controls. Exceptions are caught, so a failed event leaves
    ''' logging running.
    ''' </summary>
    Private Sub GetUpdate_DataReadyEvent(ByVal Para1 As Double) Handles GetUpdate.DataReadyEvent
        ' Calls the function on new data arriving on interrupt

        If Not m_AutoLogOn Then
            Exit Sub
        End If

        Dim newpower As Double
        Try
            If ThisWorkbook.m_tester.netMeter.AutoTestMode() Then
                If Not GetPowerinAutoTestMode(newpower) Then
                    Exit Try
                End If
            Else
                newpower = ThisWorkbook.m_tester.netMeter.Power
            End If

            ' IIf evaluates both arguments, so Reference is read even in absolute mode; only the
            ' chosen value differs.
            Dim dBref As Double = IIf(ThisWorkbook.m_tester.netMeter.RelativeMode, ThisWorkbook.m_tester.netMeter.Reference, 0)

            AddNewPoint(newpower - dBref)

            Dim lastitem As Integer = mysheet.Range(LogIndexCell).Value()
            Dim buffersize As Integer = mysheet.Range(LogSizeCell).Value()
            If lastitem >= buffersize Then
                ThisWorkbook.m_tester.netMeter.TimerOn(False)
                m_AutoLogOn = False
                m_LogContinue = False

                DoSaveToFile()

                ToggleStartContinue()
                If Not ThisWorkbook.m_Prefs.ShowBottomLogArea Then
                    SetDefaultPosition()
                End If

                EnableButtons(True)
                If Not m_MenualReading Then
                    cmdUndo.Enabled = False
                End If
                EnableConnectCtl(True)

                KitsApplication.CommandBars("Sollemex").Controls(1).Enabled = True
                KitsApplication.ActiveWindow.DisplayWorkbookTabs = True
            End If

        Catch ex As Exception
        Finally
        End Try

    End Sub


    ''' <summary>
    ''' Sets the meter to the chosen wavelength, except while the list is being filled or the meter
    ''' is unlinked. If logging is running or paused, or the log has points, the user must answer
    ''' Yes to go on. In auto test mode the meter is left alone and only C12 changes, because
    ''' GetPowerinAutoTestMode then uses the selection to pick readings.
    ''' </summary>
    Private Sub cboWavelength_Change() Handles cboWavelength.Change
        ' Update the meter if it exists.

        If bUpdataWaveLenList Then
            Exit Sub
        End If

        If Not ThisWorkbook.m_tester.netMeter.LinkState() Then
            Exit Sub
        End If

        ' AndAlso asks the question only when the first condition holds, while Or evaluates both
        ' sides, so C13 is read every time.
        If (VerifyLogon() Or CInt(mysheet.Range(LogIndexCell).Value()) <> 0) AndAlso MsgBox(ctlToolbar.GetString("DataLogMsg11.Text"), MsgBoxStyle.YesNo, ctlToolbar.GetString("DataLogMsg12.text")) <> MsgBoxResult.Yes Then
            Exit Sub
        End If

        SetWaitCursor()

        Try
            If ThisWorkbook.m_tester.netMeter.AutoTestMode() Then
            Else
                ThisWorkbook.m_tester.netMeter.Wavelength(CDbl(cboWavelength.Text))
            End If
            mysheet.Range(LambdaCell).Value() = CDbl(cboWavelength.Text)
        Catch ex As Exception
            GerrorMessenger(ModNum, 19, ex.Message)
        Finally
            RestoreCursor()
        End Try

    End Sub


#End Region

#Region " Private subroutines:"

    ''' <summary>
    ''' Points the chart's last series at the logged rows. It runs only while the data logging sheet
    ''' is current, row 21 has both a value and a time, and C13 is positive; a missing chart object,
    ''' chart or series ends it quietly. Values come from column D and category labels from column
    ''' C, over rows 21 to 20 + count.
    ''' </summary>
    Private Sub UpdateChart()

        Dim newobject As Excel.ChartObject
        Dim i As Integer, lastrow As Integer

        Try

            If ThisWorkbook.m_sheets.CurrentSheetId <> ThisWorkbook.KitsSheet.SheetId.DataLogging Then
                Exit Sub
            End If

            If General.IsBlank(mysheet.Range(LogPointDataCol & LogFirstRow)) Or _
                General.IsBlank(mysheet.Range(LogTimeCol & LogFirstRow)) Then
                Exit Sub
            End If
            Dim MySelection As Excel.Range = KitsApplication.ActiveCell
            lastrow = mysheet.Range(LogIndexCell).Value()
            If lastrow <= 0 Then
                Exit Sub
            End If

            ' Find the chart
            newobject = Nothing
            For i = 1 To (mysheet.ChartObjects().count)
                If mysheet.ChartObjects(i).Name = DataLogChartName Then
                    newobject = mysheet.ChartObjects(i)
                    Exit For
                End If
            Next i
            If (newobject Is Nothing) Then
                Exit Sub
            End If
            Dim mychart As Excel.Chart = newobject.Chart
            If mychart Is Nothing Then
                Exit Sub
            End If
            Dim mySC As Excel.SeriesCollection = mychart.SeriesCollection()
            If mySC Is Nothing Then
                Exit Sub
            End If
            Dim newSeries As Excel.Series = mySC.Item(mySC.Count)
            If newSeries Is Nothing Then
                Exit Sub
            End If

            ' Drawing objects are unprotected for the series and axis changes and protected again
            ' afterwards; the active cell saved earlier is selected again at the end.
            mysheet.Protect(, False, False, False, False)
            lastrow = lastrow + LogFirstRow - 1
            ' Column numbers 4 and 3 are D and C, matching LogPointDataCol and LogTimeCol; change
            ' them together with those constants.
            Dim ColNo As Integer = 4
            newSeries.Values = mysheet.Range(General.MakeCell(ColNo, LogFirstRow), General.MakeCell(ColNo, lastrow))
            ColNo = 3
            newSeries.XValues = mysheet.Range(General.MakeCell(ColNo, LogFirstRow), General.MakeCell(ColNo, lastrow))


            With mychart
                .Axes(Excel.XlAxisType.xlCategory, Excel.XlAxisGroup.xlPrimary).TickLabelPosition = Excel.XlTickLabelPosition.xlTickLabelPositionHigh
                ' One category label per eighth of the count: 20 points give 20 \ 8 + 1 = 3, so
                ' every third time is labelled, and fewer than 8 points label every one.
                ColNo = (mysheet.Range(LogIndexCellAbs).Value \ 8) + 1
                .Axes(Excel.XlAxisType.xlCategory, Excel.XlAxisGroup.xlPrimary).TickLabelSpacing = ColNo
                .PlotArea.Top = 5
                .PlotArea.Height = newobject.Height - 5
            End With

            mysheet.Protect(, , True, True, True)

            MySelection.Select()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Sets the start button from the two flags: Continue and enabled when paused, Start and
    ''' disabled while running, Start and enabled when idle. DoEvents processes pending messages so
    ''' the new caption is drawn.
    ''' </summary>
    Private Sub ToggleStartContinue()
        If m_LogContinue Then
            cmdStartAutoLog.Caption = ctlToolbar.GetString("DataLogSheetButton7.Text")  ' Continue
            cmdStartAutoLog.Enabled = True
        ElseIf m_AutoLogOn Then
            cmdStartAutoLog.Caption = ctlToolbar.GetString("DataLogSheetButton5.Text")  ' Start Log
            cmdStartAutoLog.Enabled = False
        Else
            cmdStartAutoLog.Caption = ctlToolbar.GetString("DataLogSheetButton5.Text")  ' Start Log
            cmdStartAutoLog.Enabled = True
        End If
        DoEvents()
    End Sub

    ''' <summary>
    ''' Public entry point for rebuilding this sheet's command bar.
    ''' </summary>
    Public Sub ReloadSollemexbar()
        CreateSollemexBar()
    End Sub

    ''' <summary>
    ''' Rebuilds the command bar for this sheet: it makes sure the bars exist, empties this one,
    ''' then adds connect, the pane toggle, restore, a print menu with three entries and help. Each
    ''' addition has its own Try, so one failure does not stop the rest. The captions used here must
    ''' match the strings Dispatch compares.
    ''' </summary>
    Private Sub CreateSollemexBar()
        Dim sButtonText As String = ""
        Dim sToolTipText As String = ""
        Dim KFMenuItem As CommandBarPopup
        Dim index As Integer
        Dim KFCommandsBar As CommandBar

        index = ThisWorkbook.m_sheets.IndexOf(ThisWorkbook.KitsSheet.SheetId.DataLogging, -1)

        Try
            Try
                ' Fill main toolbar with buttons if necessary:
                ThisWorkbook.m_tbMan.AddSollemexBars(index)

            Catch ex As ArgumentOutOfRangeException
                GerrorMessenger(ModNum, LogFirstRow, ex.Message)
            End Try

            ' Then add buttons to sollemex toolbar
            ' Get Sollemex bar
            KFCommandsBar = KitsApplication.CommandBars(TOOLBAR_NAME)
            If KFCommandsBar Is Nothing Then
                Exit Sub
            End If

            ThisWorkbook.m_tbMan.ClearSollemexbar()

            ' Add (De)Connect button:
            Try
                ThisWorkbook.m_tbMan.GetConnectNameTip(sButtonText, sToolTipText)
                ThisWorkbook.m_tbMan.AddButtonToBar(KFCommandsBar, sButtonText, 10, _
                    sToolTipText, 64, index)
            Catch ex As Exception
                GerrorMessenger(ModNum, 22, ex.Message)
            End Try

            Try
                ' The pane button's caption follows the current preference, and FreezeLogPane
                ' updates it after each toggle.
                If ThisWorkbook.m_Prefs.ShowBottomLogArea Then
                    sButtonText = ctlToolbar.GetString("ShowBottomMenuItem2.Text")
                Else
                    sButtonText = ctlToolbar.GetString("ShowBottomMenuItem1.Text")
                End If
                sToolTipText = ""
                ThisWorkbook.m_tbMan.AddButtonToBar(KFCommandsBar, sButtonText, 11, sToolTipText, 597, index)
            Catch ex As Exception
                GerrorMessenger(ModNum, 23, ex.Message)
            End Try

            ' Button to restore a previous log file
            Try
                sButtonText = ctlToolbar.GetString("DataLoggingToolbarButton4.Text")  ' Restore previous Log File
                sToolTipText = ctlToolbar.GetString("DataLoggingToolbarButton4.ToolTipText")
                ThisWorkbook.m_tbMan.AddButtonToBar(KFCommandsBar, sButtonText, 12, sToolTipText, 455, index)
            Catch ex As Exception
                GerrorMessenger(ModNum, 24, ex.Message)
            End Try

            ' Print popup menu
            Try
                sButtonText = ctlToolbar.GetString("DataLoggingToolbarButton5.Text")  ' print log file data
                sToolTipText = ctlToolbar.GetString("DataLoggingToolbarButton5.ToolTipText")
                KFMenuItem = ThisWorkbook.m_tbMan.AddMenuToBar(KFCommandsBar, sButtonText, sToolTipText)

                Try
                    sButtonText = ctlToolbar.GetString("PrintMenuItem1.Text") '"Print Data and Summary"
                    ThisWorkbook.m_tbMan.AddItemToMenu(KFMenuItem, sButtonText, 40, 0, index, False)
                Catch ex As Exception
                    GerrorMessenger(ModNum, 25, ex.Message)
                End Try

                Try
                    sButtonText = ctlToolbar.GetString("PrintMenuItem2.Text") '"Print Graph and Summary"
                    ThisWorkbook.m_tbMan.AddItemToMenu(KFMenuItem, sButtonText, 41, 0, index, False)
                Catch ex As Exception
                    GerrorMessenger(ModNum, 26, ex.Message)
                End Try

                Try
                    sButtonText = ctlToolbar.GetString("PrintMenuItem3.Text") ' "Print Graph"
                    ThisWorkbook.m_tbMan.AddItemToMenu(KFMenuItem, sButtonText, 42, 422, index, True)
                Catch ex As Exception
                    GerrorMessenger(ModNum, 27, ex.Message)
                End Try

            Catch ex As Exception
                GerrorMessenger(ModNum, 28, ex.Message)
            End Try

            ' Help button
            Try
                ThisWorkbook.m_tbMan.GetJumpNameTip(sButtonText, sToolTipText)
                ThisWorkbook.m_tbMan.AddButtonToBar(KFCommandsBar, sButtonText, 1, sToolTipText, 983, index)
            Catch ex As Exception
                GerrorMessenger(ModNum, 29, ex.Message)
            End Try

            DoEvents()

        Catch ex As Exception
            GerrorMessenger(ModNum, 30, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' True while automatic logging is running or paused; editing routines exit when it returns
    ''' True.
    ''' </summary>
    Private Function VerifyLogon() As Boolean
        Return (m_AutoLogOn Or m_LogContinue)
    End Function

    ''' <summary>
    ''' Each print routine sets a temporary print area, opens the built-in print dialog and then
    ''' clears the print area again.
    ''' </summary>
    Private Sub PrintGraphAndSummary()
        Try
            SetDefaultPosition()
            mysheet.PageSetup.PrintArea = GraphSummaryArea
            ThisWorkbook.m_tbMan.ExecuteBulitInCommand("File", "Print...")
            mysheet.PageSetup.PrintArea = ""
        Catch ex As Exception
            GerrorMessenger(ModNum, 31, ex.Message)
        End Try
    End Sub

    Private Sub PrintDataAndSummary()
        ' Prints the summary plus a number of rows beginning at row 10
        Try
            SetDefaultPosition()
            Dim maxitems As Integer = mysheet.Range(LogSizeCell).Value()
            ' With C14 at 100 the area is A10:H120, which covers the summary and rows 21 to 120.
            mysheet.PageSetup.PrintArea = SummaryAreaStart & ":" & PrintAreaRightMostCol & LogFirstRow + maxitems - 1
            ThisWorkbook.m_tbMan.ExecuteBulitInCommand("File", "Print...")
            mysheet.PageSetup.PrintArea = ""
        Catch ex As Exception
            GerrorMessenger(ModNum, 32, ex.Message)
        End Try
    End Sub

    Private Sub PrintGraph()
        Try
            SetDefaultPosition()
            mysheet.PageSetup.PrintArea = GraphOnlyArea
            ThisWorkbook.m_tbMan.ExecuteBulitInCommand("File", "Print...")
            mysheet.PageSetup.PrintArea = ""
        Catch ex As Exception
            GerrorMessenger(ModNum, 33, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' C11 is the resting cell, selected before printing and after changes of logging state.
    ''' </summary>
    Public Sub SetDefaultPosition()
        Try
            mysheet.Range(LogDateCell).Select()
        Catch Ex As Exception
            GerrorMessenger(ModNum, 34, Ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Each button is set in its own Try, so a missing control does not stop the others.
    ''' </summary>
    Private Sub EnableButtons(ByVal bEnabled As Boolean)
        ' A subroutine to enable/disable the buttons used in the UI.
        Try
            cmdUndo.Enabled = bEnabled
        Catch ex As Exception
            GerrorMessenger(ModNum, 35, ex.Message)
        End Try
        Try
            cmdNewReading.Enabled = bEnabled
        Catch ex As Exception
            GerrorMessenger(ModNum, 36, ex.Message)
        End Try
        Try
            cmdSaveReadings.Enabled = bEnabled
        Catch ex As Exception
            GerrorMessenger(ModNum, 37, ex.Message)
        End Try
        Try
            cmdClearLog.Enabled = bEnabled
        Catch ex As Exception
            GerrorMessenger(ModNum, 38, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Looks up this sheet's index and has the toolbar manager enable or disable its connect
    ''' control.
    ''' </summary>
    Private Sub EnableConnectCtl(ByVal bEnable As Boolean)
        Try
            Dim shIndex As Integer = ThisWorkbook.m_sheets.IndexOf(ThisWorkbook.KitsSheet.SheetId.DataLogging, -1)
            ThisWorkbook.m_tbMan.EnableLoggingConnect(shIndex, bEnable)

        Catch ex As Exception
            GerrorMessenger(ModNum, 39, ex.Message)
        End Try
    End Sub

#End Region

#Region " Worksheet Activate/Deactivate events:"

    ''' <summary>
    ''' Activation goes ahead only when the workbook version check passes; bDoActivateIsDone is set
    ''' after DoActivate.
    ''' </summary>
    Private Sub mysheet_Activate() Handles mysheet.Activate

        If Not ThisWorkbook.m_hidden.CheckWorkbookVersion() Then
            Exit Sub
        End If

        Call DoActivate()
        ThisWorkbook.bDoActivateIsDone = True

    End Sub

    ''' <summary>
    ''' Sets the sheet up on each activation: it initialises once, subscribes to the device events,
    ''' records this sheet as current, rebuilds the command bar, adds controls if they are missing,
    ''' restores the start caption, refreshes the wavelength list, shows the buttons and reapplies
    ''' the saved pane layout. It returns at once while bSheetExclusive is set, which
    ''' AddLoggingChart sets while it creates the chart.
    ''' </summary>
    Public Sub DoActivate()

        If (ThisWorkbook.bSheetExclusive) Then Exit Sub

        If (Not m_Initialised) Then
            ' inhibit UpdateSheet interrupts presently.
            If ThisWorkbook.m_tester.netMeter.LinkState() AndAlso ThisWorkbook.m_tester.netMeter.AutoTestMode() Then
                MsgBox(ctlToolbar.GetString("DataLogMsg10.Text"), MsgBoxStyle.OkOnly, General.m_ProgName & " " & WelsaNix.General.KITSMsg.GetString("WarningText.Text"))
            End If

            InitialiseMe()
            m_Initialised = True

            ' UserInterfaceOnly protection lets this code change the sheet while the user cannot.
            mysheet.Protect(, , True, True, True)
        End If

        Try
            ' Events are attached here and detached on deactivation, so readings arrive only while
            ' this sheet is active.
            GetUpdate = LanreLix.kiDevice.pEvents

            ThisWorkbook.RecordCurrentSheet(mysheet, -1)

            CreateSollemexBar()

            If Not bButtonsOn Then
                AddOnSheetButtons()
            End If

            ' Same caption rules as ToggleStartContinue.
            If m_LogContinue Then
                cmdStartAutoLog.Caption = ctlToolbar.GetString("DataLogSheetButton7.Text")  ' Continue
                cmdStartAutoLog.Enabled = True
            ElseIf m_AutoLogOn Then
                cmdStartAutoLog.Caption = ctlToolbar.GetString("DataLogSheetButton5.Text")  ' StartLog
                cmdStartAutoLog.Enabled = False
            Else
                cmdStartAutoLog.Caption = ctlToolbar.GetString("DataLogSheetButton5.Text")  ' StartLog
                cmdStartAutoLog.Enabled = True
            End If

            UpdateWavelengthList()

            DoEvents()

            ShowButtons()

            ' False applies the saved preference without flipping it.
            FreezeLogPane(False)

        Catch ex As Exception
            GerrorMessenger(ModNum, 40, ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Leaving the sheet stops automatic logging: m_AutoLogOn is cleared, the meter timer is
    ''' switched off and the event source is dropped, while m_LogContinue keeps its value. The sheet
    ''' name is recorded at the end even if stopping failed.
    ''' </summary>
    Private Sub mysheet_Deactivate() Handles mysheet.Deactivate
        ' Turn off events

        If ThisWorkbook.bSheetExclusive Then Exit Sub
        If ThisWorkbook.bOpenKitsTemplate Then Exit Sub

        If Not ThisWorkbook.m_hidden.CheckWorkbookVersion() Then
            Exit Sub
        End If

        Try
            ' and turn off the everything.
            m_AutoLogOn = False
            If ThisWorkbook.m_tester.netMeter.TimerOn() Then
                ThisWorkbook.m_tester.netMeter.TimerOn(False)
            End If

            ' Remove the events handler:
            GetUpdate = Nothing
        Catch Ex As Exception
            GerrorMessenger(ModNum, 41, Ex.Message)
        End Try

        ' Update the sheet name list:
        ThisWorkbook.UpdateSheetName(mysheet.Name, ThisWorkbook.KitsSheet.SheetId.DataLogging)
    End Sub

    ''' <summary>
    ''' AddOnSheetButtons creates the controls hidden; this makes the six command buttons visible by
    ''' matching control names and leaves the check box and combo box as they are.
    ''' </summary>
    Private Sub ShowButtons()

        Try
            Dim i As Integer
            Dim ctlThis As Excel.OLEObject
            For i = 1 To mysheet.OLEObjects.count
                ctlThis = mysheet.OLEObjects(i)
                Dim sControlName As String = ctlThis.Object.Name()
                If sControlName = "cmdNewReading" Then
                    ctlThis.Visible = True

                ElseIf sControlName = "cmdUndo" Then
                    ctlThis.Visible = True

                ElseIf sControlName = "cmdSaveReadings" Then
                    ctlThis.Visible = True

                ElseIf sControlName = "cmdClearLog" Then
                    ctlThis.Visible = True

                ElseIf sControlName = "cmdStartAutoLog" Then
                    ctlThis.Visible = True

                ElseIf sControlName = "cmdStopAutoLog" Then
                    ctlThis.Visible = True

                End If
            Next i

        Catch ex As Exception
            GerrorMessenger(ModNum, 42, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Applies the bottom-pane preference, flipping it first when bToggle is True. When the pane is
    ''' shown, the window is split and frozen at row 20 so the log scrolls under the summary, and
    ''' the next empty D row is selected; when it is hidden, the split is removed and C13 is
    ''' selected. The toolbar caption changes only on a toggle.
    ''' </summary>
    Private Sub FreezeLogPane(ByVal bToggle As Boolean)

        Dim KitsWindow As Excel.Window = KitsApplication.ActiveWindow()

        ' Change the show/hide state:
        If bToggle Then
            ThisWorkbook.m_Prefs.ShowBottomLogArea = Not ThisWorkbook.m_Prefs.ShowBottomLogArea
        End If

        If ThisWorkbook.m_Prefs.ShowBottomLogArea Then
            ' Show log data at bottom:
            KitsWindow.SplitRow = mysheet.Range("A" & CInt(LogFirstRow - 1)).Row
            KitsWindow.FreezePanes = True
            Dim nCurrentIndex As Integer = mysheet.Range(LogIndexCell).Value()
            mysheet.Range(LogPointDataCol & LogFirstRow + nCurrentIndex).Select()

            If bToggle Then
                ' Toggle has been pressed:
                ThisWorkbook.m_tbMan.sMenuItemText = ctlToolbar.GetString("ShowBottomMenuItem2.Text")
            End If
            ' If not, the state on entry to sheet predominates.

        Else
            'Hide log data at bottom:
            KitsWindow.Split = False
            KitsWindow.FreezePanes = False
            mysheet.Range(LogIndexCell).Select()

            If bToggle Then
                ' Toggle has been pressed:
                ThisWorkbook.m_tbMan.sMenuItemText = ctlToolbar.GetString("ShowBottomMenuItem1.Text")
            End If
            ' If not, the state on entry to sheet predominates.
        End If

    End Sub


    ''' <summary>
    ''' Called from the constructor: it removes leftover controls from an existing sheet and then
    ''' creates a fresh set.
    ''' </summary>
    Private Sub CreateDataLogging()
        ' Routine to set up the ActiveX objects when they are initially created.

        ' Get rid of what is there by default
        If Not ThisWorkbook.bIsNewKITS Then
            RemoveControls()
        End If


        AddOnSheetButtons()

    End Sub

    ''' <summary>
    ''' Creates the eight controls, positioned from C11, C12 and C16, then binds each one to its
    ''' WithEvents field by name and sets the captions. The buttons form two columns of three, 36
    ''' points apart (32 high plus a 4-point gap), with the left column at 4 and the right at 374.
    ''' bButtonsOn is set in Finally even if creation fails, so DoActivate does not try again.
    ''' </summary>
    Private Sub AddOnSheetButtons()
        ' Attempt to reposition and resize the buttons dynamically
        Dim centreleft As Double
        Dim buttonheights As Double
        Dim buttonlefts As Double
        Dim buttontop As Double
        Dim buttonwidths As Double
        Dim oneitem As Integer

        Dim newobject As Excel.OLEObject = Nothing     ' logo image.
        Dim ctlThis As Excel.OLEObject
        Dim CurrentCell As Excel.Range

        Try
            mysheet.Protect(, , False, True, True)

            CurrentCell = mysheet.Range(LogDateCell)
            buttontop = CurrentCell.Top
            buttonlefts = 4
            buttonwidths = 50
            buttonheights = 32

            ' Set up the Buttons and other controls:
            ctlThis = mysheet.OLEObjects.add("forms.commandbutton.1", top:=buttontop, Left:=buttonlefts, _
                width:=buttonwidths, height:=buttonheights)
            ctlThis.Name = "cmdNewReading"
            ctlThis.Visible = False

            ctlThis = mysheet.OLEObjects.add("forms.commandbutton.1", top:=buttontop + 36, Left:=buttonlefts, _
                width:=buttonwidths, height:=buttonheights)
            ctlThis.Name = "cmdUndo"
            ctlThis.Visible = False

            ctlThis = mysheet.OLEObjects.add("forms.commandbutton.1", top:=buttontop + 72, Left:=buttonlefts, _
                width:=buttonwidths, height:=buttonheights)
            ctlThis.Name = "cmdSaveReadings"
            ctlThis.Visible = False

            ' 292 + 40 + 40 + 2 = 374 points from the left edge.
            buttonlefts = 292 + 40 + 40 + 2
            ctlThis = mysheet.OLEObjects.add("forms.commandbutton.1", top:=buttontop, Left:=buttonlefts, _
                width:=buttonwidths, height:=buttonheights)
            ctlThis.Name = "cmdClearLog"
            ctlThis.Visible = False

            ctlThis = mysheet.OLEObjects.add("forms.commandbutton.1", top:=buttontop + 36, Left:=buttonlefts, _
                width:=buttonwidths, height:=buttonheights)
            ctlThis.Name = "cmdStartAutoLog"
            ctlThis.Visible = False

            ctlThis = mysheet.OLEObjects.add("forms.commandbutton.1", top:=buttontop + 72, Left:=buttonlefts, _
                width:=buttonwidths, height:=buttonheights)
            ctlThis.Name = "cmdStopAutoLog"
            ctlThis.Visible = False

            CurrentCell = mysheet.Range(RelativeCell)
            ' The check box is centred in C16: its left edge is the cell's centre minus half of
            ' its 10.5 width.
            centreleft = CurrentCell.Left() + (CurrentCell.Width / 2.0#)
            buttonwidths = 10.5
            ctlThis = mysheet.OLEObjects.add("forms.checkbox.1", top:=CurrentCell.Top, _
                Left:=centreleft - (buttonwidths / 2.0#), width:=buttonwidths, height:=CurrentCell.Height)
            ctlThis.Name = "chkRelativeMode"

            CurrentCell = mysheet.Range(LambdaCell)
            ' The combo box is 13.5 wide, aligned to the right edge of C12 and two points taller
            ' than the cell.
            buttonwidths = 13.5
            ctlThis = mysheet.OLEObjects.add("forms.combobox.1", top:=CurrentCell.Top, _
                Left:=CurrentCell.Left + CurrentCell.Width - buttonwidths, width:=buttonwidths, height:=CurrentCell.Height + 2)
            ctlThis.Name = "cboWavelength"

            mysheet.Protect(, , True, True, True)

            ' Now set up the control handles for those buttons and controls:
        Catch ex As Exception
            GerrorMessenger(ModNum, 43, ex.Message)
        Finally
            bButtonsOn = True
        End Try

        Try
            ' The WithEvents fields are set by control name, and their Handles clauses join the
            ' controls' events. The names given above must match both this loop and ShowButtons.
            For oneitem = 1 To mysheet.OLEObjects.count()

                ctlThis = mysheet.OLEObjects(oneitem)
                Dim sControlName As String = ctlThis.Object.Name()
                If sControlName = "cmdNewReading" Then
                    cmdNewReading = ctlThis.Object()
                    ThisWorkbook.FormatButtonFont(cmdNewReading)
                ElseIf sControlName = "cmdUndo" Then
                    cmdUndo = ctlThis.Object()
                    ThisWorkbook.FormatButtonFont(cmdUndo)
                ElseIf sControlName = "cmdSaveReadings" Then
                    cmdSaveReadings = ctlThis.Object()
                    ThisWorkbook.FormatButtonFont(cmdSaveReadings)
                ElseIf sControlName = "cmdClearLog" Then
                    cmdClearLog = ctlThis.Object()
                    ThisWorkbook.FormatButtonFont(cmdClearLog)
                ElseIf sControlName = "cmdStartAutoLog" Then
                    cmdStartAutoLog = ctlThis.Object()
                    ThisWorkbook.FormatButtonFont(cmdStartAutoLog)
                ElseIf sControlName = "cmdStopAutoLog" Then
                    cmdStopAutoLog = ctlThis.Object()
                    ThisWorkbook.FormatButtonFont(cmdStopAutoLog)
                ElseIf sControlName = "chkRelativeMode" Then
                    chkRelativeMode = ctlThis.Object()
                ElseIf sControlName = "cboWavelength" Then
                    cboWavelength = ctlThis.Object()
                    cboWavelength.Font.Italic = False
                    cboWavelength.Font.Size = 8
                ElseIf sControlName = "imgLogo" Then
                    ' A control named imgLogo, if present, is kept here and deleted after the
                    ' loop.
                    newobject = ctlThis
                End If
            Next oneitem

            If Not (newobject Is Nothing) Then
                newobject.Delete()
            End If


        Catch ex As Exception
            GerrorMessenger(ModNum, 44, ex.Message)
        End Try

        Try
            cmdNewReading.Caption = ctlToolbar.GetString("DataLogSheetButton1.Text")   ' New Reading 
            cmdUndo.Caption = ctlToolbar.GetString("DataLogSheetButton2.Text")  ' Undo 
            cmdSaveReadings.Caption = ctlToolbar.GetString("DataLogSheetButton3.Text")  ' Save Readings
            cmdClearLog.Caption = ctlToolbar.GetString("DataLogSheetButton4.Text")  ' Clear Log
            cmdStartAutoLog.Caption = ctlToolbar.GetString("DataLogSheetButton5.Text")  ' Start Autolog
            cmdStopAutoLog.Caption = ctlToolbar.GetString("DataLogSheetButton6.Text")  ' Stop Autolog
            chkRelativeMode.Caption = ""
        Catch ex As Exception
            GerrorMessenger(ModNum, 45, ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Creates the line chart once and exits if a chart named DataLoggingChart1 already exists. The
    ''' chart is made as a hidden chart sheet over D21:D22, moved onto this sheet as an object and
    ''' taken as the last ChartObject, then fitted into A1:H9 and renamed. bSheetExclusive is held
    ''' True throughout so that DoActivate returns early, and its earlier value is restored in
    ''' Finally together with sheet protection.
    ''' </summary>
    Public Sub AddLoggingChart()

        Dim bWasAlreadyExclusive As Boolean = ThisWorkbook.bSheetExclusive
        ThisWorkbook.bSheetExclusive = True

        mysheet.Protect(, False)

        Dim newobject As Excel.ChartObject
        Dim i As Integer
        Dim mychart As Excel.Chart
        Dim mychartarea As Excel.Range

        Try
            ' check whether the logging chart already exists:
            For i = 1 To mysheet.ChartObjects().count
                If mysheet.ChartObjects(i).Name() = DataLogChartName Then
                    Exit Sub
                End If
            Next i
            mychartarea = mysheet.Range("D" & LogFirstRow & ":D" & LogFirstRow + 1)

            mychart = mysheet.Parent.Charts.Add()
            mychart.Visible = Excel.XlSheetVisibility.xlSheetHidden

            With mychart
                .ChartWizard(mychartarea, Excel.XlChartType.xlLine, , _
                    Excel.XlRowCol.xlColumns, , , False, "")
                .Location(Excel.XlChartLocation.xlLocationAsObject, mysheet.Name)
            End With

            newobject = mysheet.ChartObjects(mysheet.ChartObjects().count)

            If newobject Is Nothing Then
                Exit Sub
            End If

            ' The top sits one row height plus 5 points below the top of A1:H9, and the height
            ' loses that row and 10 more points, so the chart stays inside the area.
            newobject.Top = mysheet.Range(GraphOnlyArea).Top + mysheet.Range("A1").Height + 5
            newobject.Left = mysheet.Range(GraphOnlyArea).Left + 5
            newobject.Width = mysheet.Range(GraphOnlyArea).Width - 10
            newobject.Height = mysheet.Range(GraphOnlyArea).Height - mysheet.Range("A1").Height - 10
            newobject.Name = DataLogChartName
            newobject.Chart.Axes(Excel.XlAxisType.xlCategory, Excel.XlAxisGroup.xlPrimary).TickLabels.Font.Size = 8
            newobject.Chart.Axes(Excel.XlAxisType.xlValue, Excel.XlAxisGroup.xlPrimary).TickLabels.Font.Size = 8
            newobject.Chart.Axes(Excel.XlAxisType.xlValue, Excel.XlAxisGroup.xlPrimary).MinorUnit = 0.01
            newobject.Visible = True
        Catch ex As Exception
            GerrorMessenger(ModNum, 46, ex.Message)
        Finally
            mychart = Nothing
            mychartarea = Nothing

            mysheet.Protect(, True)
            ThisWorkbook.bSheetExclusive = bWasAlreadyExclusive
        End Try

    End Sub

    ''' <summary>
    ''' Routes command-bar clicks by their caption text; "UpDateSheetOnConnect" refreshes the
    ''' wavelength list after connecting, and the other cases compare against the resource captions.
    ''' </summary>
    Public Sub Dispatch(ByVal CtrlName As String)
        ' Called by the toolbar button:
        Select Case CtrlName
            Case "UpDateSheetOnConnect"
                ' Update the worksheet:
                UpdateWavelengthList()

            ' Toolbar buttons are matched by their caption text from the resources. The captions
            ' set in CreateSollemexBar must equal these strings, and both show/hide captions
            ' have to be accepted because the button shows one or the other.
            Case ctlToolbar.GetString("ShowBottomMenuItem1.Text"), ctlToolbar.GetString("ShowBottomMenuItem2.Text")
                ' Toggle the Log File pane:
                FreezeLogPane(True)

            Case ctlToolbar.GetString("DataLoggingToolbarButton4.Text")
                DoRestoreFromFile()

            Case ctlToolbar.GetString("PrintMenuItem1.Text")
                PrintDataAndSummary()

            Case ctlToolbar.GetString("PrintMenuItem2.Text")
                PrintGraphAndSummary()

            Case ctlToolbar.GetString("PrintMenuItem3.Text")
                PrintGraph()

        End Select
    End Sub

#End Region

    ''' <summary>
    ''' Binds mysheet to the workbook sheet registered for the data logging id and then creates its
    ''' controls, so the WithEvents controls are bound from construction on.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        ' Initialize DataLogging Sheet reference
        mysheet = KitsWorkbook.Sheets(ThisWorkbook.m_sheets.SheetName(ThisWorkbook.KitsSheet.SheetId.DataLogging, -1))

        CreateDataLogging()
    End Sub

    ''' <summary>
    ''' Walks OLEObjects from last to first because deleting shifts the later indexes, and deletes
    ''' only the eight named controls. bButtonsOn is cleared and protection restored in Finally even
    ''' on failure.
    ''' </summary>
    Public Sub RemoveControls()
        Try
            Dim i As Integer

            Dim ctlThis As Excel.OLEObject

            mysheet.Protect(, , False, True, True)
            For i = mysheet.OLEObjects.count() To 1 Step -1
                ctlThis = mysheet.OLEObjects(i)
                Dim sControlName As String = ctlThis.Object.Name()
                If sControlName = "cmdNewReading" Then
                ElseIf sControlName = "cmdUndo" Then
                ElseIf sControlName = "cmdSaveReadings" Then
                ElseIf sControlName = "cmdClearLog" Then
                ElseIf sControlName = "cmdStartAutoLog" Then
                ElseIf sControlName = "cmdStopAutoLog" Then

                ElseIf sControlName = "chkRelativeMode" Then
                ElseIf sControlName = "cboWavelength" Then
                Else
                    Continue For
                End If
                ctlThis.Delete()
            Next i

        Catch ex As Exception
        Finally
            bButtonsOn = False
            mysheet.Protect(, , True, True, True)
        End Try

    End Sub

    ''' <summary>
    ''' Drops the event source and the resource manager, releases the COM objects listed below, then
    ''' forces a garbage collection so their wrappers are freed at once.
    ''' </summary>
    Public Overridable Overloads Sub Dispose()
        GetUpdate = Nothing

        ctlToolbar = Nothing

        ' Release the sheet's COM objects
        Try
            If System.Runtime.InteropServices.Marshal.IsComObject(cmdNewReading) Then Runtime.InteropServices.Marshal.ReleaseComObject(cmdNewReading)
            If System.Runtime.InteropServices.Marshal.IsComObject(cmdUndo) Then Runtime.InteropServices.Marshal.ReleaseComObject(cmdUndo)
            If System.Runtime.InteropServices.Marshal.IsComObject(cmdSaveReadings) Then Runtime.InteropServices.Marshal.ReleaseComObject(cmdSaveReadings)
            If System.Runtime.InteropServices.Marshal.IsComObject(cmdStartAutoLog) Then Runtime.InteropServices.Marshal.ReleaseComObject(cmdStartAutoLog)
            If System.Runtime.InteropServices.Marshal.IsComObject(cmdStopAutoLog) Then Runtime.InteropServices.Marshal.ReleaseComObject(cmdStopAutoLog)
            If System.Runtime.InteropServices.Marshal.IsComObject(chkRelativeMode) Then Runtime.InteropServices.Marshal.ReleaseComObject(chkRelativeMode)
            If System.Runtime.InteropServices.Marshal.IsComObject(cboWavelength) Then Runtime.InteropServices.Marshal.ReleaseComObject(cboWavelength)
            If System.Runtime.InteropServices.Marshal.IsComObject(mysheet) Then Runtime.InteropServices.Marshal.ReleaseComObject(mysheet)
            GC.Collect()
        Catch ex As Exception
            GerrorMessenger(ModNum, 47, ex.Message)
        End Try

    End Sub

End Class
End Namespace
