Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Namespace RendaLio
Partial Public Class DataLogging
#Region " Class interface "
    Private Const LogDateCell As String = "C11"
    Private Const LambdaCell As String = "C12"
    Private Const LogIndexCell As String = "C13"
    Private Const LogIndexCellAbs As String = "$C$13"
    Private Const LogSizeCell As String = "C14"
    Private Const LogFileCell As String = "C17"
    Private Const LogRefCell As String = "F16"
    Private Const LogDescCell As String = "C18"
    Private Const LogIntervalCell As String = "C15"
    Private Const StatCurrentCell As String = "F11"
    Private Const StatMaxCell As String = "F12"
    Private Const StatMinCell As String = "F13"
    Private Const StatAvgCell As String = "F14"
    Private Const StatSigmaCell As String = "F15"
    Private Const LinStatAvgCell As String = "G14"
    Private Const LinStatSigmaCell As String = "G15"
    Private Const HyperLinkCell As String = "A16"
    Private Const LogFirstRow As Integer = 21
    Private Const LogPointNoCol As String = "B"
    Private Const LogTimeCol As String = "C"
    Private Const LogPointDataCol As String = "D"
    Private Const LinPointDataCol As String = "G"
    Private Const GraphSummaryArea As String = "A1:H19"
    Private Const GraphOnlyArea As String = "A1:H9"
    Private Const SummaryAreaStart As String = "A10"
    Private Const LogDataStartRow As Integer = 20
    Private Const PrintAreaRightMostCol As String = "H"
    Public m_Initialised As Boolean

    Private m_MeterReferencePower As Double
    Private m_AutoLogOn As Boolean
    Private m_LogContinue As Boolean
    Private m_AutoLoggedData As Boolean
    Private m_DataLogger As FileLogger
    Private m_LogInterval As Double
    Private m_ConnectButton As Boolean
    Private m_MenualReading As Boolean

    Private Sub InitialiseMe()
        ' Init all the controls due to workbook open
        Dim strGif As String
        Dim myPicture As stdole.IPictureDisp
        Try
            strGif = ThisWorkbook.m_AppDirectory & "Custom\" & General.m_LogoFile
            Try
                myPicture = Application.Run("LoadImage", strGif)
                Image1.Picture = myPicture
            Catch oErr As Exception
                'do nothing
            End Try
            mysheet.Shapes.Item("Image1").Select()
            CType(mysheet, Object).Selection.ShapeRange.Item(1).Hyperlink.Address = m_WebUrl
            ' use meaningful texts for buttons
            cmdNewReading.Caption = m_tester.LegacyError(1001011, 1)
            cmdUndo.Caption = m_tester.LegacyError(1001011, 2)
            cmdSaveReadings.Caption = m_tester.LegacyError(1001011, 3)
            cmdClearLog.Caption = m_tester.LegacyError(1001011, 4)
            cmdStartAutoLog.Caption = m_tester.LegacyError(1001011, 5)
            cmdStopAutoLog.Caption = m_tester.LegacyError(1001011, 6)
            ' Ensure that the cursor is at the required place
            Call SetDefaultPosition()
            ' Set default input into the Log Date
            If mysheet.Range(LogDateCell).Value = "" Then
                mysheet.Range(LogDateCell).Value = VB.Format(VB.Today, "G")
            End If
            ' let us activate the undo button
            m_AutoLoggedData = False
            cmdUndo.Enabled = Not m_AutoLoggedData
        Catch oErr As Exception
            'do nothing
        End Try
    End Sub

    Private Sub chkRelativeMode_Click()
        Try
            If VerifyLogon() Then Exit Sub
            If Not kmcMeter.LinkState Then Exit Sub
            If chkRelativeMode.Value = True Then
                kmcMeter.RelativeMode = True
                m_MeterReferencePower = kmcMeter.Reference()
            Else
                kmcMeter.RelativeMode = False
                m_MeterReferencePower = 0
            End If
            mysheet.Range(LogRefCell).Value = VB.IIf(m_MeterReferencePower = 0, "", m_MeterReferencePower)
            mysheet.Range(LambdaCell).Value = kmcMeter.Wavelength
        Catch oErr As Exception
            System.Diagnostics.Debug.Assert(False, oErr.Message)
        End Try
    End Sub

    Private Sub cmdClearLog_Click()
        Dim lLastRow As Integer
        Dim nPts As Integer
        Dim dValue As Double
        Try
            If VerifyLogon() Then Exit Sub
            nPts = VB.IIf(Val(mysheet.Range(LogSizeCell).Value) < 16000, 16000, Val(mysheet.Range(LogSizeCell).Value))
            If nPts <= 0 Then Exit Sub
            lLastRow = LogFirstRow + nPts - 1
            mysheet.Range(LogPointNoCol & LogFirstRow & ":" & LogPointDataCol & lLastRow).Value = ""
            mysheet.Range(LogIndexCell).Value = 0
            mysheet.Range(LogFileCell).Value = ""
            Call UpdateStatistics()
            Call UpdateChart()
            mysheet.Range(LogIndexCell).Select()
            ' data has been reset so allow undo again
            m_AutoLoggedData = False
            cmdUndo.Enabled = Not m_AutoLoggedData
        Catch oErr As Exception
            System.Diagnostics.Debug.Assert(False, oErr.Message)
        End Try
    End Sub

    Private Sub DoLinkMeter()
        Try
            If kmcMeter.LinkState Or Not m_ConnectButton Then
                ' disconnect, abandon and close
                If VerifyLogon() Then Exit Sub
                ' Terminate any ongoing automatic data inputs
                kmcMeter.UnLink(True) ' unconditional unlink
                m_tester.Disconnect()
                ThisWorkbook.m_AutoConnect = False
                Call ToggleConnectButton()
            Else
                ' Connect otherwise
                If MeterReconnect() Then ThisWorkbook.m_AutoConnect = True
            End If
        Catch oErr As Exception
            System.Diagnostics.Debug.Assert(False, oErr.Message)
        End Try
    End Sub

    Private Sub cmdNewReading_Click()
        Dim nPts As Integer
        Dim dValue As Double
        Try
            If VerifyLogon() Then Exit Sub
            If Not MeterReconnect() Then Exit Sub
            If kmcMeter.AutoTestMode Then
                Call GtextMessenger(1, 5, m_tester.LegacyError(1001051, 1) & vbCrLf & m_tester.LegacyError(1001051, 2), "")
                Exit Sub
            End If
            ' Do not put any code before this line for GetActualValue error
            ' It is meter dependent
            Call SetWaitCursor()
            dValue = kmcMeter.Power - m_MeterReferencePower
            Call RestoreCursor()
            nPts = Val(mysheet.Range(LogIndexCell).Value)
            AddNewPoint(dValue)
            mysheet.Range(LogSizeCell).Value = mysheet.Range(LogIndexCell).Value
            ' Update the chart
            Call UpdateChart()
            m_MenualReading = True
            cmdUndo.Enabled = True
        Catch oErr As Exception
            System.Diagnostics.Debug.Assert(False, oErr.Message)
        End Try
    End Sub

    Private Sub OpenLogFile(ByVal strFile As String)
        m_DataLogger = New FileLogger()
        ' Set the appropriate values into the object
        m_DataLogger.Description = Trim(mysheet.Range(LogDescCell).Value)
        m_DataLogger.WaveLength = Val(mysheet.Range(LambdaCell).Value)
        m_DataLogger.ReferencePower = mysheet.Range(LogRefCell).Value
        m_DataLogger.RelativeMode = chkRelativeMode.Value
        If Not m_DataLogger.OpenLog(strFile) Then
            Call GtextMessenger(1, 24, m_tester.LegacyError(1001052, 1) & vbCrLf & strFile, "")
            m_DataLogger.Dispose()
        End If
    End Sub

    Private Sub AddNewPoint(ByVal DataPoint As Double)
        Dim nRow As Integer
        Dim nPts As Integer
        Try
            If Not m_DataLogger Is Nothing Then m_DataLogger.LogPoint(DataPoint)
            nPts = Val(mysheet.Range(LogIndexCell).Value)
            nRow = LogFirstRow + nPts
            nPts = nPts + 1
            mysheet.Range(LogPointDataCol & nRow).Value = DataPoint
            mysheet.Range(LinPointDataCol & nRow).Formula = "=Exp(Ln(10)*(D" & nRow & "+F16)/10)"
            mysheet.Range(LogTimeCol & nRow).Value = TimeString
            mysheet.Range(LogPointNoCol & nRow).Value = nPts
            mysheet.Range(LogIndexCell).Value = nPts
            ' Update the statistics
            Call UpdateStatistics()
            ' Update the chart
            Call UpdateChart()
            If Not CBool(ThisWorkbook.GetShowLatestLogging()) Then
                mysheet.Range(LogIndexCell).Select()
            End If
        Catch oErr As Exception
            System.Diagnostics.Debug.Assert(False, oErr.Message)
        End Try
    End Sub

    Private Sub DoSaveToFile()
        Dim dValue As Double
        Dim nPoints As Integer
        Dim nPtr As Integer
        Dim po As DateTime
        Dim StrTime As String
        Dim sLogFile As Object
        Try
            If VerifyLogon() Then Exit Sub
            Call General.ForceDriveDirectory(ThisWorkbook.m_AppDirectory & "\Data")
            sLogFile = Application.GetSaveAsFilename("data.log", "Log Files (*.log),*.log", 0, m_tester.LegacyError(1001081, 1))
            If VB.VarType(sLogFile) = vbBoolean Then
                'if return as false then exit, cacelled
                If Not CBool(sLogFile) Then Exit Sub
            End If
            nPoints = Val(mysheet.Range(LambdaCell).Value)
            m_DataLogger = New FileLogger()
            ' Set the appropriate values into the object
            m_DataLogger.Description = Trim(mysheet.Range(LogDescCell).Value)
            m_DataLogger.WaveLength = Val(mysheet.Range(LambdaCell).Value)
            m_DataLogger.ReferencePower = mysheet.Range(LogRefCell).Value
            m_DataLogger.RelativeMode = chkRelativeMode.Value
            If Not m_DataLogger.OpenLog(CStr(sLogFile)) Then
                m_DataLogger.Dispose()
                Exit Sub
            End If
            nPoints = mysheet.Range(LogIndexCell).Value
            For nPtr = 1 To nPoints
                StrTime = mysheet.Range(LogTimeCol & LogFirstRow + nPtr - 1).Text
                dValue = mysheet.Range(LogPointDataCol & LogFirstRow + nPtr - 1).Value
                m_DataLogger.SaveLogPoint(StrTime, dValue)
            Next
        Catch oErr As Exception
            System.Diagnostics.Debug.Assert(False, oErr.Message)
        End Try 'Ignore any errors.
        m_DataLogger.Dispose()
    End Sub

    Private Sub cmdSaveReadings_Click()
        Call DoSaveToFile()
    End Sub

    Private Sub cmdStartAutoLog_Click()
        Dim nPts As Long
        Try
            If m_LogContinue Then
                ' Resume auto logging option
                m_LogInterval = mysheet.Range(LogIntervalCell).Value * 1000
                kmcMeter.MeasureInterval = m_LogInterval
                m_AutoLogOn = True
                m_LogContinue = False
                kmcMeter.AutoMeasure = True
                Call SetDefaultPosition()
                Application.ActiveWindow.DisplayWorkbookTabs = False
                ' Toggle state to pause
                Call ToggleStartContinue()
                m_MenualReading = False
                Call EnableButtons(False)
                Call EnableConnectCtl(False)
                Exit Sub
            End If
            ' validate the data log cells
            ' Log Size between 1 and 16000
            nPts = Val(mysheet.Range(LogSizeCell).Value)
            If (nPts <= 1) Or (nPts > 16000) Then
                Call GtextMessenger(1, 9, m_tester.LegacyError(1001091, 1) & " 16000", "")
                Exit Sub
            End If
            ' Log Interval must be greater than 1 second
            m_LogInterval = mysheet.Range(LogIntervalCell).Value * 1000
            If m_LogInterval < 1000 Then
                Call GtextMessenger(1, 9, m_tester.LegacyError(1001091, 3), "")
                Exit Sub
            End If
            If Not MeterReconnect() Then Exit Sub
            If kmcMeter.AutoTestMode Then
                Call GtextMessenger(1, 9, m_tester.LegacyError(1001091, 4) & vbCrLf & m_tester.LegacyError(1001091, 5), "")
                Exit Sub
            End If
            mysheet.Range(LambdaCell).Value = kmcMeter.Wavelength
            ' set the reference power if working in relative mode
            If chkRelativeMode.Value = True Then
                kmcMeter.RelativeMode = True
                mysheet.Range(LogRefCell).Value = kmcMeter.Reference()
                m_MeterReferencePower = mysheet.Range(LogRefCell).Value
            Else
                kmcMeter.RelativeMode = False
                m_MeterReferencePower = 0
            End If
            ' Set up the data logging object
            General.ForceDriveDirectory(ThisWorkbook.m_AppDirectory & "\Data")
            Dim DataLogFile As Object = Application.GetSaveAsFilename("*.log", "Log Files (*.log),*.log", 0, m_tester.LegacyError(1001091, 6))
            If VB.VarType(DataLogFile) <> vbString Then Exit Sub
            Dim DataLogFileName As String = CStr(DataLogFile)
            Call cmdClearLog_Click()
            ' ReSize the chat area
            Call ReSizeChart()
            ' copy the data log file name over
            mysheet.Range(LogFileCell).Value = DataLogFileName
            ' use exact date/time when there is automatic logging
            mysheet.Range(LogDateCell).Value = VB.Format(VB.Now, "G")
            Call OpenLogFile(DataLogFileName)
            Call SetDefaultPosition()
            ' Setup the environment
            Application.ActiveWindow.DisplayWorkbookTabs = False
            kmcMeter.MeasureInterval = m_LogInterval
            kmcMeter.AutoMeasure = True
            kmcMeter.TimerInterval = 10000
            kmcMeter.TimerOn = True
            m_AutoLogOn = True
            m_LogContinue = False
            m_AutoLoggedData = True
            Call ToggleStartContinue()
            cmdUndo.Enabled = Not m_AutoLoggedData
            m_MenualReading = False
            Call EnableButtons(False)
            Call EnableConnectCtl(False)
            '  disable connect/disconnect button
            Application.CommandBars("Sollemex").Controls(1).Enabled = False
        Catch oErr As Exception
            System.Diagnostics.Debug.Assert(False, oErr.Message)
        End Try
    End Sub

    Private Sub cmdStopAutoLog_Click()
        Try
            If m_AutoLogOn Then
                ' Pause the Log Session
                m_AutoLogOn = False
                m_LogContinue = True
                kmcMeter.AutoMeasure = False
                Call SetDefaultPosition()
            ElseIf m_LogContinue Then
                ' Terminates the logging session
                m_AutoLogOn = False
                m_LogContinue = False
                m_DataLogger.Dispose()
                kmcMeter.AutoMeasure = True
                Call SetDefaultPosition()
            End If
            Call ToggleStartContinue()
            If cmdStartAutoLog.Caption = m_tester.LegacyError(1001203, 2) Then
                ' Overide the buttons readonly status
                Call EnableButtons(True)
                If Not m_MenualReading Then
                    cmdUndo.Enabled = False
                End If
                EnableConnectCtl(True)
                'enable connect/disconnect button
                Try
                    Application.CommandBars("Sollemex").Controls(1).Enabled = True
                Catch oErr As Exception
                    'do nothing
                End Try
            End If
        Catch oErr As Exception
            System.Diagnostics.Debug.Assert(False, oErr.Message)
        End Try
    End Sub

    Private Sub cmdUndo_Click()
        Dim nLast As Integer
        Dim nPts As Integer
        Dim lRow As Integer
        Dim RangeIndex As Excel.Range
        Dim CellRow As Integer
        Try
            If VerifyLogon() Then Exit Sub
            ' Determine the active cell
            Try
                RangeIndex = Application.ActiveCell
            Catch oErr As Exception
                'do nothing
            End Try
            CellRow = RangeIndex.Row
            If Err.Number Then
                Err.Clear()
                CellRow = -1
            End If
            ' Is the activecell the index cell?
            If Application.ActiveCell.Row = mysheet.Range(LogIndexCell).Row And _
              Application.ActiveCell.Column = mysheet.Range(LogIndexCell).Column Then CellRow = -1
            nPts = Val(mysheet.Range(LogIndexCell).Value)
            If nPts <= 0 Then
                Exit Sub
            End If
            nLast = LogFirstRow + nPts - 1
            ' Assume that the active cell is the correct one for deletion
            If CellRow < 0 Then
                CellRow = nLast
            End If
            ' Is there anything to delete?
            If (CellRow < LogFirstRow) Or (CellRow > nLast) Then Exit Sub
            ' Delete the item found
            For lRow = CellRow To nLast - 1
                mysheet.Range(LogTimeCol & lRow).Value = mysheet.Range(LogTimeCol & lRow + 1)
                mysheet.Range(LogPointNoCol & lRow).Value = mysheet.Range(LogPointNoCol & lRow + 1).Value - 1
                mysheet.Range(LogPointDataCol & lRow).Value = mysheet.Range(LogPointDataCol & lRow + 1)
            Next
            ' Delete the last log point's details
            mysheet.Range(LogPointNoCol & nLast & ":" & LogPointDataCol & nLast).Value = ""
            ' Update the log pointer
            nPts = nPts - 1
            mysheet.Range(LogIndexCell).Value = nPts
            ' Update the statistics
            Call UpdateStatistics()
            ' Update the chart
            Call UpdateChart()
            ' Return to previous bookmark
            Try
                RangeIndex.Select()
            Catch oErr As Exception
                'do nothing
            End Try
            If Not m_DataLogger Is Nothing Then
                m_DataLogger.UnSaveLogPoint()
            End If
        Catch oErr As Exception
            System.Diagnostics.Debug.Assert(False, oErr.Message)
        End Try 'Ignore any errors.
    End Sub

    Private Sub UpdateStatistics()
        Dim nPts As Integer
        Dim nFirstPt As Integer
        Dim nLastPt As Integer
        Try
            nFirstPt = LogFirstRow
            nPts = Val(mysheet.Range(LogIndexCell).Value)
            nLastPt = nFirstPt + nPts - 1
            mysheet.Range(StatCurrentCell).Formula = "=IF($C$13>0,D" & nLastPt & ","""")"
            mysheet.Range(StatMaxCell).Formula = "=IF($C$13>1,MAX(D" & nFirstPt & ":D" & nLastPt & ")," & """" & "" & """" & ")"
            mysheet.Range(StatMinCell).Formula = "=IF($C$13>1,MIN(D" & nFirstPt & ":D" & nLastPt & ")," & """" & "" & """" & ")"
            mysheet.Range(LinStatAvgCell).Formula = "=IF($C$13>1,AVERAGE(G" & nFirstPt & ":G" & nLastPt & ")," & """" & "" & """" & ")"
            mysheet.Range(LinStatSigmaCell).Formula = "=IF($C$13>1,STDEV(G" & nFirstPt & ":G" & nLastPt & ")," & """" & "" & """" & ")"

            mysheet.Range(StatAvgCell).Formula = "=IF($C$13>1,10*Log(G14)-F16,""" & """)"
            mysheet.Range(StatSigmaCell).Formula = "=IF($C$13>1,10*Log(1+G15/G14)," & """" & "" & """" & ")"
        Catch oErr As Exception
            System.Diagnostics.Debug.Assert(False, oErr.Message)
        End Try
    End Sub

    Private Sub DoReadWavelength()
        Try
            If Not MeterReconnect() Then Exit Sub
            Call SetWaitCursor()
            mysheet.Range(LambdaCell).Value = kmcMeter.Wavelength
            Call chkRelativeMode_Click()
            Call RestoreCursor()
        Catch oErr As Exception
            System.Diagnostics.Debug.Assert(False, oErr.Message)
        End Try
    End Sub

    Private Sub Image1_Click()
        Try
            workbook.FollowHyperlink(m_WebUrl)
        Catch oErr As Exception
            'just ingore error because there is nothing much can do
        End Try
    End Sub

    Private Sub kmcMeter_Timer(ByVal ErrorState As Integer)
        On Error Resume Next
        If m_AutoLogOn And Not kmcMeter.LinkState Then
            If MeterReconnect() Then
                ' Setup the environment
                Call SetWaitCursor()
                kmcMeter.MeasureInterval = m_LogInterval
                kmcMeter.AutoMeasure = True
                Call RestoreCursor()
            End If
            Call ToggleConnectButton()
        End If
    End Sub
    Private Sub kmcMeter_NewData(ByVal Power As Double, ByVal ErrorState As Integer)
        Dim nLastPt As Integer
        Dim nTotPts As Integer
        Try
            If Not m_AutoLogOn Then
                kmcMeter.AutoMeasure = False
                Exit Sub
            End If
        Catch oErr As Exception
            'do nothing
        End Try

        Try
            If (ErrorState = 0) Then
                ' Add new data point into the log
                Call AddNewPoint(Power - m_MeterReferencePower)
                ' Has the log been completed?
                nLastPt = mysheet.Range(LogIndexCell).Value
                nTotPts = mysheet.Range(LogSizeCell).Value
                If (nLastPt >= nTotPts) Then
                    ' Turn off the KIMeter Control
                    m_AutoLogOn = False
                    m_LogContinue = False
                    kmcMeter.AutoMeasure = False
                    m_DataLogger.Dispose()
                    Call ToggleStartContinue()
                    If Not CBool(ThisWorkbook.GetShowLatestLogging()) Then
                        Call SetDefaultPosition()
                    End If
                    ' Overide the buttons readonly status
                    Call EnableButtons(True)
                    If Not m_MenualReading Then
                        cmdUndo.Enabled = False
                    End If
                    EnableConnectCtl(True)
                End If
            End If
        Catch oErr As Exception
            'do nothing
        End Try
    End Sub
    Private Sub spbUpDown_SpinDown()
        Try
            If Not MeterReconnect() Then Exit Sub
            If VerifyLogon() Or (mysheet.Range(LogIndexCell).Value <> 0) Then
                If MsgBox(m_tester.LegacyError(1001151, 1), MsgBoxStyle.YesNo, m_tester.LegacyError(1001151, 2)) <> MsgBoxResult.Yes Then Exit Sub
            End If
            Call SetWaitCursor()
            kmcMeter.WavelengthDown()
            mysheet.Range(LambdaCell).Value = kmcMeter.Wavelength
            Call RestoreCursor()
        Catch oErr As Exception
            System.Diagnostics.Debug.Assert(False, oErr.Message)
        End Try
    End Sub

    Private Sub spbUpDown_SpinUp()
        Try
            If Not MeterReconnect() Then Exit Sub
            If VerifyLogon() Or (mysheet.Range(LogIndexCell).Value <> 0) Then
                If MsgBox(m_tester.LegacyError(1001151, 1), MsgBoxStyle.YesNo, m_tester.LegacyError(1001151, 2)) <> MsgBoxResult.Yes Then Exit Sub
            End If
            Call SetWaitCursor()
            kmcMeter.WavelengthUp()
            mysheet.Range(LambdaCell).Value = kmcMeter.Wavelength
            Call RestoreCursor()
        Catch oErr As Exception
            System.Diagnostics.Debug.Assert(False, oErr.Message)
        End Try
    End Sub

    Private Function MeterReconnect() As Boolean
        If kmcMeter.LinkState Then
            MeterReconnect = True ' don't do anything regardless
        Else
            Try
                ' connect to the meter
                If m_tester.ConnectMeter(kmcMeter) Then
                    Call chkRelativeMode_Click()
                    MeterReconnect = kmcMeter.LinkState
                    ' actions completed successful, change connect as well || disconnect
                    Call ToggleConnectButton()
                End If
            Catch oErr As Exception
                System.Diagnostics.Debug.Assert(False, oErr.Message)
            End Try
        End If
    End Function

    Private Sub UpdateChart()
        Dim ChartObj As Excel.ChartObject
        Dim lCurPt As Integer
        Dim lColOffset As Integer
        Dim chart As Excel.Chart
        Dim selection As Excel.Range
        Dim ser As Excel.Series
        Dim sers As Excel.SeriesCollection
        Dim sValues As String
        Try
            Try
                ' Don't update unless there is data in the table
                If mysheet.Range(LogPointDataCol & LogFirstRow).Value = "" Or mysheet.Range(LogTimeCol & LogFirstRow).Value = "" Then Exit Sub
            Catch oErr As Exception
                'do nothing
            End Try
            ' Determine the currently selected cell
            selection = Application.ActiveCell
            lCurPt = Val(mysheet.Range(LogIndexCell).Value)
            If lCurPt <= LogDataStartRow Then Exit Sub
            lCurPt = lCurPt + LogFirstRow - 1
            If Application.ActiveSheet.Name <> "Data Logging" Then Exit Sub
            ' Normal data features: offset by 4
            lColOffset = 4
            sValues = "='Data Logging'!R" & LogFirstRow & "C" & lColOffset & ":R" & lCurPt & "C" & lColOffset
            ChartObj = mysheet.ChartObjects(1)
            If ChartObj Is Nothing Then Exit Sub
            chart = ChartObj.Chart
            If chart Is Nothing Then Exit Sub
            sers = chart.SeriesCollection()
            If sers Is Nothing Then Exit Sub
            ser = sers.Item(sers.Count)
            If ser Is Nothing Then Exit Sub
            ' Chart add points
            mysheet.Protect(, False, False, False, False)
            ser.Values = sValues
            lColOffset = 3
            sValues = "='Data Logging'!R" & LogFirstRow & "C" & lColOffset & ":R" & lCurPt & "C" & lColOffset
            ser.XValues = sValues
            mysheet.Protect(, , True, True, True)
            selection.Select()
        Catch oErr As Exception
            System.Diagnostics.Debug.Assert(False, oErr.Message)
        End Try
    End Sub

    Private Sub ReSizeChart()
        Dim sLogData As String
        Dim sLogData1 As String
        Dim sLogData2 As String

        Try
            If m_DataLogger Is Nothing Then Exit Sub
            If m_DataLogger.Count = 0 Then Exit Sub
            ' Lets save the first data element
            sLogData = mysheet.Range(LogPointNoCol & LogFirstRow).Value
            sLogData1 = mysheet.Range(LogTimeCol & LogFirstRow).Value
            sLogData2 = mysheet.Range(LogPointDataCol & LogFirstRow).Value
            ' reset the first data element in log file
            mysheet.Range(LogPointNoCol & LogFirstRow).Value = 1
            mysheet.Range(LogTimeCol & LogFirstRow).Value = 0
            mysheet.Range(LogPointDataCol & LogFirstRow).Value = 0
            ' Manual update the chart with default values
            Call UpdateChart()
            ' Return value and send system back
            mysheet.Range(LogPointNoCol & LogFirstRow).Value = sLogData
            mysheet.Range(LogTimeCol & LogFirstRow).Value = sLogData1
            mysheet.Range(LogPointDataCol & LogFirstRow).Value = sLogData2
        Catch oErr As Exception
            System.Diagnostics.Debug.Assert(False, oErr.Message)
        End Try
    End Sub

    Private Sub ToggleConnectButton()
        Dim bt As Microsoft.Office.Core.CommandBar

        ' Change readings button to reflect current state
        Try
            If Not kmcMeter.LinkState Then
                cmdStartAutoLog.Caption = m_tester.LegacyError(1001202, 1)
                ActionResponse.m_tbMan.UpdateLoggingConnect(m_tester.LegacyError(1001202, 1))
                m_ConnectButton = True
            Else
                cmdStartAutoLog.Caption = m_tester.LegacyError(1001202, 2)
                ActionResponse.m_tbMan.UpdateLoggingConnect(m_tester.LegacyError(1001202, 2))
                m_ConnectButton = False
            End If
        Catch oErr As Exception
        End Try
        Try
            CType(Application, Object).DoEvents()
        Catch oErr As Exception
        End Try
    End Sub

    Private Sub ToggleStartContinue()
        ' Change buttons to reflect current state
        If m_LogContinue Then
            cmdStartAutoLog.Caption = m_tester.LegacyError(1001203, 1)
            cmdStartAutoLog.Enabled = True
        ElseIf m_AutoLogOn Then
            cmdStartAutoLog.Caption = m_tester.LegacyError(1001203, 2)
            cmdStartAutoLog.Enabled = False
        Else
            cmdStartAutoLog.Caption = m_tester.LegacyError(1001203, 2)
            cmdStartAutoLog.Enabled = True
        End If
        Try
            CType(Application, Object).DoEvents()
        Catch oErr As Exception
        End Try
    End Sub

    Private Sub CreateSollemexBar()
        'This function will insert a menu into the menubar and designate tools on the toolbar

        Dim toolbar As Microsoft.Office.Core.CommandBar
        Dim buttonText As String
        Dim menu As Microsoft.Office.Core.CommandBarPopup

        Try
            toolbar = Application.CommandBars(TOOLBAR_NAME)
            If toolbar Is Nothing Then Exit Sub
            buttonText = m_tester.LegacyError(1001201, 1) '="Link Meter"    (tag 1)
            Call ActionResponse.m_tbMan.AddButtonToBar(toolbar, buttonText, 10, m_tester.LegacyError(1001201, 2), 64) '="Connect to the meter"   (tag 2)
            buttonText = m_tester.LegacyError(1001201, 3) '="Restore Data From File...   (tag 3)
            Call ActionResponse.m_tbMan.AddButtonToBar(toolbar, buttonText, 11, m_tester.LegacyError(1001201, 4), 455) '="Restore data from a stored logged file"   (tag 4)
            buttonText = m_tester.LegacyError(1001201, 5) '=Print    (tag 5)
            menu = ActionResponse.m_tbMan.AddMenuToBar(toolbar, buttonText, m_tester.LegacyError(1001201, 6)) '="Printing command"   (tag 6)
            buttonText = m_tester.LegacyError(1001201, 7) '="&Print Data and Summary Area...   (tag 7)
            Call ActionResponse.m_tbMan.AddItemToMenu(menu, buttonText, 12, 0, False)
            buttonText = m_tester.LegacyError(1001201, 9) '="Print Graph and Summary Area...   (tag 9)
            Call ActionResponse.m_tbMan.AddItemToMenu(menu, buttonText, 13, 0, False)
            buttonText = m_tester.LegacyError(1001201, 11) '="Print Graph...   (tag 11)
            Call ActionResponse.m_tbMan.AddItemToMenu(menu, buttonText, 14, 422, True)
            buttonText = ""
            Call ActionResponse.m_tbMan.AddButtonToBar(toolbar, buttonText, 1, m_tester.LegacyError(1001201, 14), 983)
            Try
                CType(Application, Object).DoEvents()
            Catch oErr As Exception
                'the application does not support the doevents
            End Try
        Catch oErr As Exception
            System.Diagnostics.Debug.Assert(False, oErr.Message)
        End Try
    End Sub

    Private Function VerifyLogon() As Boolean
        ' Status returns TRUE if an error condition was found. 
        ' Returns FALSE if no error was found.
        Return m_AutoLogOn Or m_LogContinue
    End Function

    Private Sub PrintGraphAndSummary()
        Try
            Call SetDefaultPosition()
            mysheet.PageSetup.PrintArea = GraphSummaryArea
            ActionResponse.m_tbMan.ExecuteBulitInCommand("File", "Print...")
            mysheet.PageSetup.PrintArea = ""
        Catch oErr As Exception
            Call GerrorMessenger(1, 21)
        End Try
    End Sub

    Private Sub PrintDataAndSummary()
        Dim iLoop As Integer
        Try
            Call SetDefaultPosition()
            ' First Calculate the number of data point
            iLoop = Val(mysheet.Range(LogSizeCell).Value)
            mysheet.PageSetup.PrintArea = SummaryAreaStart & ":" & PrintAreaRightMostCol & LogDataStartRow + iLoop
            ActionResponse.m_tbMan.ExecuteBulitInCommand("File", "Print...")
            mysheet.PageSetup.PrintArea = ""
        Catch oErr As Exception
            Call GerrorMessenger(1, 22)
        End Try
    End Sub

    Private Sub PrintGraph()
        Try
            Call SetDefaultPosition()
            mysheet.PageSetup.PrintArea = GraphOnlyArea
            ActionResponse.m_tbMan.ExecuteBulitInCommand("File", "Print...")
            mysheet.PageSetup.PrintArea = ""
        Catch oErr As Exception
            Call GerrorMessenger(1, 23)
        End Try
    End Sub

    Public Sub SetDefaultPosition()
        Try
            mysheet.Range(LogDateCell).Select()
        Catch oErr As Exception
        End Try
    End Sub
    
    Private Sub EnableButtons(ByVal bEnabled As Boolean)
        Try
            cmdUndo.Enabled = bEnabled
        Catch oErr As Exception
        End Try
        Try
            cmdNewReading.Enabled = bEnabled
        Catch oErr As Exception
        End Try
        Try
            cmdSaveReadings.Enabled = bEnabled
        Catch oErr As Exception
        End Try
        Try
            cmdClearLog.Enabled = bEnabled
        Catch oErr As Exception
        End Try
    End Sub

    Private Sub EnableConnectCtl(ByVal bEnable As Boolean)
        Dim sCaption As String = m_tester.LegacyError(1002242, 2)
        m_tester.OnConnectButton(sCaption)
        ActionResponse.m_tbMan.UpdateLoggingConnect(sCaption)
    End Sub


    Private WithEvents mysheet As Excel.Worksheet
    Private WithEvents cmdNewReading As Interop.MSForms.CommandButton
    Private WithEvents cmdUndo As Interop.MSForms.CommandButton
    Private WithEvents cmdSaveReadings As Interop.MSForms.CommandButton
    Private WithEvents cmdClearLog As Interop.MSForms.CommandButton
    Private WithEvents cmdStartAutoLog As Interop.MSForms.CommandButton
    Private WithEvents cmdStopAutoLog As Interop.MSForms.CommandButton
    Private WithEvents chkRelativeMode As Interop.MSForms.CheckBox
    Private WithEvents spbUpDown As Interop.MSForms.SpinButton
    Private WithEvents Image1 As Interop.MSForms.Image
    Private WithEvents kmcMeter As KiDrv2Lib.KIMeterCtl
#End Region

    Private Sub mysheet_Activate()
        ' If we are in Excel 97 then the site term may not be supported
        On Error Resume Next ' Surpress error if not supported
        If Not m_Initialised Then
            mysheet.Protect(, , True, True, True) ' ensure consistant sheet
            Call InitialiseMe()
            m_Initialised = True
        End If
        ' Re-attach Sollemex Toobar
        Call CreateSollemexBar()
        ' Reset the background colour
        mysheet.Range("A1", "H1").Interior.ColorIndex = 40
        ' check out whether there is auto-connect to meter
        If Not ThisWorkbook.m_AutoConnect Then Exit Sub
        If Not ThisWorkbook.m_PreviousConnectFail Then
            If Not MeterReconnect() Then
                ThisWorkbook.m_PreviousConnectFail = True
                Exit Sub
            End If
        End If
        CType(Application, Object).DoEvents()
        If kmcMeter.LinkState Then
            If kmcMeter.AutoTestMode Then
                Call GtextMessenger(1, 24, m_tester.LegacyError(1001241, 2), m_ProgName & m_tester.LegacyError(1001241, 1))
            End If
        End If
        cmdUndo.Enabled = False
    End Sub

	Private Sub mysheet_Deactivate()
		Dim i As Integer
		Dim bt As Microsoft.Office.Core.CommandBar
		Dim cb As Microsoft.Office.Core.CommandBarControl
		Dim sbttext As String
		Dim sbtTooltip As String
		Dim argEx As ArgumentException


		' unlink the meter to make it available for other apps
		' and release the menu options

		Try
			'disable everything
			m_AutoLogOn = False
			If kmcMeter.TimerOn Then
				kmcMeter.TimerOn = False
			End If
			If kmcMeter.LinkState Then
				kmcMeter.UnLink(True)
			Else
				kmcMeter.UnLink(False)
			End If
			If Not m_DataLogger Is Nothing Then
				m_DataLogger.Dispose()
			End If
		Catch oErr As Exception
			System.Diagnostics.Debug.Assert(False, oErr.Message)
		End Try

		'deal with the toolbar and menu
		Try
			bt = Application.CommandBars(TOOLBAR_NAME)
			If bt Is Nothing Then
				Exit Sub
			End If
			For i = 0 To 1
				sbttext = m_tester.LegacyError(1001201, 2 * i + 1)
				sbtTooltip = m_tester.LegacyError(1001201, 2 * i + 2)
				Try
					cb = bt.Controls(sbttext)
				Catch argEx
					' the update has change the xp menu so just ignore
					sbttext = m_tester.LegacyError(1004142, 2)
					cb = bt.Controls(sbttext)
				End Try
				Debug.Assert(cb.TooltipText = sbtTooltip)
				cb.Delete()
			Next
			Try
				sbttext = m_tester.LegacyError(1001201, 5)
				sbtTooltip = m_tester.LegacyError(1001201, 6)
				cb = bt.Controls(sbttext)
				Debug.Assert(cb.TooltipText = sbtTooltip)
				cb.Delete()
			Catch argEx
				' if menu does not exist, ignore it
			End Try

			For i = 7 To 11 Step 2
				Try
					sbttext = m_tester.LegacyError(1001201, i)
					cb = bt.Controls(sbttext)
					cb.Delete()
				Catch oErr As Exception
				End Try
			Next
			Try
				sbttext = ""
				sbtTooltip = m_tester.LegacyError(1001201, 14)
				cb = bt.Controls(sbttext)
				Debug.Assert(cb.TooltipText = sbtTooltip)
				cb.Delete()
			Catch oErr As Exception
			End Try
		Catch oErr As Exception
			System.Diagnostics.Debug.Assert(False, oErr.Message)
		End Try
	End Sub

    Public Sub Dispatch(ByVal CtrlName As String)
        Select Case CtrlName
            Case m_tester.LegacyError(1001201, 1) ' link meter button (tag 1)
                Call DoLinkMeter()
            Case m_tester.LegacyError(1004142, 2) 'connect/disconnect button
                Call ToggleConnectButton()
            Case m_tester.LegacyError(1001201, 3) ' restore data from file button (tag 3)
                Call DoRestoreFromFile()
            Case m_tester.LegacyError(1001201, 7) ' menu print commands, date + summary
                Call PrintDataAndSummary()
            Case m_tester.LegacyError(1001201, 9) ' menu print commands, chart + summar
                Call PrintGraphAndSummary()
            Case m_tester.LegacyError(1001201, 11) ' menu print commands, chart only
                Call PrintGraph()
        End Select
    End Sub

    Public Sub New()
        MyBase.New()
        Dim i As Integer
        Dim eb As Excel.OLEObject
        Dim en As Object

        Try
            mysheet = workbook.Sheets("Data Logging")
            ' Initlaise the control array information
            For i = 1 To mysheet.OLEObjects().count
                eb = mysheet.OLEObjects(i)
                en = eb.Object.Name
                Select Case en
                    Case "cmdNewReading"
                        cmdNewReading = eb.Object
                    Case "cmdUndo"
                        cmdUndo = eb.Object
                    Case "cmdSaveReadings"
                        cmdSaveReadings = eb.Object
                    Case "cmdClearLog"
                        cmdClearLog = eb.Object
                    Case "cmdStartAutoLog"
                        cmdStartAutoLog = eb.Object
                    Case "cmdStopAutoLog"
                        cmdStopAutoLog = eb.Object
                    Case "chkRelativeMode"
                        chkRelativeMode = eb.Object
                    Case "spbUpDown"
                        spbUpDown = eb.Object
                    Case "Image1"
                        Image1 = eb.Object
                    Case "kmcMeter"
                        kmcMeter = eb.Object
                        ' workaround to complete the initialisation of the Kmeter class
                        eb.Visible = True
                        eb.Visible = False
                    Case Else
                        Debug.WriteLine("Todo:" & eb.Object.Name)
                End Select
            Next
        Catch oErr As Exception
            System.Diagnostics.Debug.Assert(False, oErr.Message)
        End Try
    End Sub

End Class
End Namespace
