' Routes worksheet changes and toolbar menu commands on the live-data sheet to the matching setup
' dialogs and sheet updates. The cell-change Dispatch first asks m_LiveDataCells.CellTypeCheck
' whether the cell is a measurement capture cell. Capture cells are gated on a checked meter
' serial number. Any other cell goes to LDCellTypeCheck, which uses the fixed setup addresses to
' pick a setup handler. The menu Dispatch matches a control name against toolbar resource strings
' while DoNotRespond is raised. The terminal, test, pass/fail and memory-download handlers open a
' dialog through m_uimanager and refresh the sheet through m_LiveDataCells only when that dialog
' returns OK.
Imports Microsoft.Office.Interop
Imports System.Windows.Forms
Imports System.Resources
Imports WelsaNix


Namespace TaltaDor
Partial Public Class LiveData

  ''' <summary>
  ''' Fixed addresses of the setup areas on mysheet that LDCellTypeCheck tests the changed cell
  ''' against. H16 lies inside D12:H16, so which category it gets depends on the order of the
  ''' checks.
  ''' </summary>
  Private Const TerminalIDCells As String = "P5:Q6"
  Private Const WavelengthsCells As String = "L11:O11"
  Private Const ReferenceEndCell As String = "D17"
  Private Const TestDirectionCell As String = "H16"
  Private Const CableParametersCells As String = "D12:H16"
  Private Const PassFailFormulaCells As String = "L12:O20"

  ''' <summary>
  ''' Classifies a changed range into a setup category by testing intersections in a fixed order and
  ''' returning at the first match. Anything unmatched stays NotLDParaCell, including any multi-cell
  ''' range outside the terminal ID block. On an exception the error is reported and the result set
  ''' so far is returned.
  ''' </summary>
  Private Function LDCellTypeCheck(ByVal Target As Excel.Range) As LDCell
    Dim lighterCol As Integer
    LDCellTypeCheck = LDCell.NotLDParaCell

    Try
      ' The terminal ID block accepts a selection of up to two cells; every later check needs a
      ' single cell.
      If (General.KitsApplication.Intersect(Target, mysheet.Range(TerminalIDCells)) IsNot Nothing And Target.Cells.Count <= 2) Then
        LDCellTypeCheck = LDCell.LocationPara
        Exit Function
      End If

      If Target.Cells.Count > 1 Then Exit Function
      If General.KitsApplication.Intersect(Target, mysheet.Range(WavelengthsCells)) IsNot Nothing Then
        lighterCol = mysheet.Range(WavelengthsCells).Column
        ' Only the first NumOfWavelength columns of L11:O11 count. Example: with 2 wavelengths, L
        ' gives 12-12=0 and M gives 1, both below 2, while N gives 2 and falls through.
        If Target.Column - lighterCol < ThisWorkbook.m_Settings.NumOfWavelength Then
          LDCellTypeCheck = LDCell.TestPara
          Exit Function
        End If
      End If

      If (General.KitsApplication.Intersect(Target, mysheet.Range(ReferenceEndCell)) IsNot Nothing) Then
        LDCellTypeCheck = LDCell.TestPara
        Exit Function
      End If

      ' H16 is also the last column of CableParametersCells, so this check must come before that
      ' one for the cell to be treated as test setup rather than pass/fail.
      If (General.KitsApplication.Intersect(Target, mysheet.Range(TestDirectionCell)) IsNot Nothing) Then
        LDCellTypeCheck = LDCell.TestPara
        Exit Function
      End If

      If (General.KitsApplication.Intersect(Target, mysheet.Range(PassFailFormulaCells)) IsNot Nothing) Then
        lighterCol = mysheet.Range(PassFailFormulaCells).Column
        If Target.Column - lighterCol < ThisWorkbook.m_Settings.NumOfWavelength Then
          LDCellTypeCheck = LDCell.PassFailPara2
          Exit Function
        End If
      End If

      If (General.KitsApplication.Intersect(Target, mysheet.Range(CableParametersCells)) IsNot Nothing) Then
        lighterCol = mysheet.Range(CableParametersCells).Column
        ' Only the first and last columns of D12:H16 are pass/fail inputs. D gives 4-4=0, and H
        ' gives 8-4=4, which equals the 5 columns minus 1; columns E to G fall through.
        If Target.Column = lighterCol Or Target.Column - lighterCol = mysheet.Range(CableParametersCells).Columns.Count - 1 Then
          LDCellTypeCheck = LDCell.PassFailPara1
          Exit Function
        End If
      End If

      If General.KitsApplication.Intersect(Target, mysheet.Range(LengthUnitCell)) IsNot Nothing Then
        LDCellTypeCheck = LDCell.PassFailPara1
        Exit Function
      End If

      ' The fibre-length, splice and connector checks are delegated to m_LiveDataCells and are
      ' tried only after all fixed setup areas fail to match.
      If m_LiveDataCells.FibreLengthCheck(Target) Then
        LDCellTypeCheck = LDCell.FibreLength
        Exit Function
      End If

      If m_LiveDataCells.NumSpliceCheck(Target) Then
        LDCellTypeCheck = LDCell.NumSplices
        Exit Function
      End If

      If m_LiveDataCells.NumConnectorCheck(Target) Then
        LDCellTypeCheck = LDCell.NumConnectors
        Exit Function
      End If

    Catch ex As Exception
      GerrorMessenger(ModNum, 28, ex.Message)
    End Try
  End Function

  Private Sub Dispatch(ByVal Target As Excel.Range, ByVal iEvent As Integer)
    Dim iResult As Integer = 0
    Dim vSerNbr As String
    Try
      ' The serial number query serves only as a connection probe. A failure or a value of zero or
      ' below just refreshes the toolbar connect button, and processing continues.
      vSerNbr = ThisWorkbook.m_tester.netMeter.LocalSerialNo(True).ToString
      If CInt(vSerNbr) <= 0 Then Throw New System.ApplicationException
    Catch ex As Exception
      ThisWorkbook.m_tbMan.RefreshConnectButton()
    End Try
    ' Until a meter serial number is accepted for the job, a change in a capture cell must first
    ' pass ValidMeterSNToConnect. On success the sheet's meter number is written and the flag is
    ' set, so later captures skip this step.
    If Not ThisWorkbook.bMeterSNChecked Then
      ' Job is not open.  
      Select Case m_LiveDataCells.CellTypeCheck(Target, iEvent)
        Case LDCell.ReferenceA, LDCell.PowerA, LDCell.ReturnLossA
          If ValidMeterSNToConnect() = False Then
            'no meter connected. It is NOT ok to do anything yet
            Exit Sub
          Else
            'started a new job. Update connected meter SN
            m_LiveDataCells.UpdateMeterNo()
            ThisWorkbook.bMeterSNChecked = True
          End If
        Case Else
      End Select
    End If
    ' The cell is classified again here. Capture cells go to LiveDataCapture only with the flag
    ' set, and all other cells are passed to LDCellTypeCheck for a setup handler.
    Select Case m_LiveDataCells.CellTypeCheck(Target, iEvent)
      Case LDCell.ReferenceA
        If ThisWorkbook.bMeterSNChecked Then iResult = m_LiveDataCells.LiveDataCapture(Target, LDCell.ReferenceA, iEvent)
      Case LDCell.PowerA
        If ThisWorkbook.bMeterSNChecked Then iResult = m_LiveDataCells.LiveDataCapture(Target, LDCell.PowerA, iEvent)
      Case LDCell.ReturnLossA
        If ThisWorkbook.bMeterSNChecked Then iResult = m_LiveDataCells.LiveDataCapture(Target, LDCell.ReturnLossA, iEvent)
      Case Else
        Select Case LDCellTypeCheck(Target)
          Case LDCell.LocationPara
            SetTerminalIdNames()
          Case LDCell.TestPara
            ' Handle the cell change event
            SetTestSetup()
          Case LDCell.PassFailPara1, LDCell.PassFailPara2
            SetPassFailSetup()
          Case LDCell.FibreLength
            ' Each parameter kind is checked with its own second argument, 0.000001 for length and
            ' 0 for the counts. Each then recolours the link-loss cells with its own code 1, 2 or
            ' 3, and connector counts also update the maximum loss before recolouring.
            m_LiveDataCells.CheckParameterData(Target, 0.000001)
            m_LiveDataCells.UpdateLinkLossCellColor(Target, 1)
          Case LDCell.NumSplices
            m_LiveDataCells.CheckParameterData(Target, 0)
            m_LiveDataCells.UpdateLinkLossCellColor(Target, 2)
          Case LDCell.NumConnectors
            m_LiveDataCells.CheckParameterData(Target, 0)
            m_LiveDataCells.UpdateMaxLoss(Target)
            m_LiveDataCells.UpdateLinkLossCellColor(Target, 3)
          Case Else
        End Select
    End Select
    ' Only LiveDataCapture sets iResult, and a result of 1 means a manual input was detected. The
    ' user is warned, the workbook's secure flag is cleared and the secure status is redrawn.
    If iResult = 1 Then
      Try
        MsgBox("A manual input in cell " & MakeCell(Target.Column, Target.Row) & " is detected. This workbook will be set as NOT secure.", MsgBoxStyle.Exclamation)
        ThisWorkbook.m_SecureData.bDataIsSecure = False
        SetSecureStatus()
      Catch ex As Exception
        GerrorMessenger(ModNum, 54, ex.Message)
      End Try
    End If
  End Sub

  ''' <summary>
  ''' Handles toolbar and menu commands by comparing the control name with captions read from
  ''' ctlToolbar's resources, plus the literal UpDateSheetOnConnect. Select Case takes the first
  ''' matching case, and a name that matches nothing does nothing.
  ''' </summary>
  Public Sub Dispatch(ByVal CtrlName As String)
    Dim MeasCell As String = ""
    ' This stays set while a menu command writes to the sheet and is cleared after the Select,
    ' also when the command throws.
    DoNotRespond = True
    Try
    Select Case CtrlName
      Case "UpDateSheetOnConnect"
        m_LiveDataCells.UpdateMeterNo()
        m_LiveDataCells.UpdateDiagram()
      Case ctlToolbar.GetString("SetupMenuItem2.Text")
        SetTestSetup()
      Case ctlToolbar.GetString("SetupMenuItem3.Text")
        SetPassFailSetup()
      Case ctlToolbar.GetString("SetupMenuItem1.Text")
        SetTerminalIdNames()
      Case ctlToolbar.GetString("SetupMenuItem4.Text")
        SetReference()
      Case ctlToolbar.GetString("SetupMenuItem6.Text")
        SetAutotestWaitTime()
      Case ctlToolbar.GetString("ShowHideMenu1.Text"), ctlToolbar.GetString("ShowHideMenu2.Text")
        ShowHideJobDetails()
      Case ctlToolbar.GetString("ShowHideMenu3.Text"), ctlToolbar.GetString("ShowHideMenu4.Text")
        ShowHidePassFailSetup()
      Case ctlToolbar.GetString("ShowHideMenu5.Text"), ctlToolbar.GetString("ShowHideMenu6.Text")
        ShowHideTestSummary()
      Case ctlToolbar.GetString("SetupMenuItem9.Text")
        UnsetSecureData(True)
      Case ctlToolbar.GetString("SetupMenuItem10.Text")
        SetSecureData()
      Case ctlToolbar.GetString("TestDataMenuItem7.Text")
        m_LiveDataCells.SaveCsvReport()
      Case ctlToolbar.GetString("TestDataMenuItem8.Text")
        SetLoadCsvReport(True)
      Case ctlToolbar.GetString("TestDataMenuItem9.Text")
        SetLoadCsvReport(False)
      Case ctlToolbar.GetString("TestDataMenuItem5.Text")
        SetManualEntry()
      Case ctlToolbar.GetString("TestDataMenuItem6.Text")
        SetMemoryDownload()
      Case ctlToolbar.GetString("ClearMenuItem1.Text")
        m_LiveDataCells.Dispatch(LDcmd.AllData)
      Case ctlToolbar.GetString("ClearMenuItem2.Text")
        m_LiveDataCells.Dispatch(LDcmd.ProjData)
      Case ctlToolbar.GetString("ClearMenuItem3.Text")
        m_LiveDataCells.Dispatch(LDcmd.TestData)
      Case ctlToolbar.GetString("ClearMenuItem4.Text")
        m_LiveDataCells.Dispatch(LDcmd.AtoBData)
      Case ctlToolbar.GetString("ClearMenuItem5.Text")
        m_LiveDataCells.Dispatch(LDcmd.BtoAData)
    End Select
    Finally
    DoNotRespond = False
    End Try
  End Sub

  Private Sub SetTerminalIdNames()
    ' Cancelling the dialog leaves the sheet untouched; terminals are updated before the diagram
    ' is redrawn.
    If ThisWorkbook.m_uimanager.DoTerminalIDNames() <> DialogResult.OK Then Exit Sub
    Try
      m_LiveDataCells.UpdateTerminals()
      m_LiveDataCells.UpdateDiagram()
    Catch e As Exception
      GerrorMessenger(ModNum, 29, e.Message)
    End Try
  End Sub

  Private Sub SetTestSetup()
    Dim measCell As String = ""
    If ThisWorkbook.m_uimanager.DoTestSetup() <> DialogResult.OK Then Exit Sub
    Try
      ' A changed wavelength count is handled by LDNumWavelenChanged first. The pass/fail ranges,
      ' settings, diagram, loss limits and tested-cell colours are then refreshed in that order.
      If ThisWorkbook.m_Settings.PassFail.WavelengthsChanged Then LDNumWavelenChanged()
      m_LiveDataCells.FillPassFailMinMaxRange()
      m_LiveDataCells.SettingsChanged()
      m_LiveDataCells.UpdateDiagram()
      m_LiveDataCells.RecalcMinMaxLoss()
      m_LiveDataCells.UpdateTestedCellColor()
    Catch e As Exception
      GerrorMessenger(ModNum, 30, e.Message)
    End Try
  End Sub

  Private Sub SetPassFailSetup()
    Dim fibreCount As Integer
    Dim ret As Integer
    ' bStayInKits is raised only while the pass/fail dialog is open. The fibre count is read
    ' before the dialog so that a change made in it can be detected afterwards.
    ThisWorkbook.bStayInKits = True
    fibreCount = ThisWorkbook.m_CableDetails.FibreCount
    ret = ThisWorkbook.m_uimanager.DoPassFailSetup()
    ThisWorkbook.bStayInKits = False
    If ret <> DialogResult.OK Then
      Exit Sub
    End If

    Try
      Dim savedFibreCount As Integer
      ' While LDNumWavelenChanged runs, FibreCount is set back to its pre-dialog value and then
      ' restored, so the wavelength change is applied with the old count and the fibre change is
      ' applied separately after it. Example: with 12 fibres before and 24 chosen along with new
      ' wavelengths, LDNumWavelenChanged sees 12, the count returns to 24, then
      ' LDFibreCntChanged(12) runs. Clearing FormulaChanged skips RebuildPFnILMarginFormula below.
      If ThisWorkbook.m_Settings.PassFail.WavelengthsChanged Then
        savedFibreCount = ThisWorkbook.m_CableDetails.FibreCount
        ThisWorkbook.m_CableDetails.FibreCount = fibreCount
        LDNumWavelenChanged()
        ThisWorkbook.m_CableDetails.FibreCount = savedFibreCount
        ThisWorkbook.m_Settings.PassFail.FormulaChanged = False
      End If
      If fibreCount <> ThisWorkbook.m_CableDetails.FibreCount Then LDFibreCntChanged(fibreCount)

    Catch e As Exception
      GerrorMessenger(ModNum, 31, e.Message)
    End Try
    ' A separate Try so the sheet refresh still runs if applying the wavelength or fibre count
    ' change failed.
    Try
      UpdateLengthUnit()
      If ThisWorkbook.m_Settings.PassFail.FormulaChanged Then m_LiveDataCells.RebuildPFnILMarginFormula()
      m_LiveDataCells.FillCableDetailsRange()
      m_LiveDataCells.FillPassFailMinMaxRange()
      m_LiveDataCells.UpdateFibreMaxLossAll()
      m_LiveDataCells.UpdateFibreID()
      m_LiveDataCells.UpdateDiagram()
      m_LiveDataCells.RecalcMinMaxLoss()
      m_LiveDataCells.UpdateTestedCellColor()
      m_LiveDataCells.LDSetFibreLength()
      m_LiveDataCells.LDSetNSandNC()
    Catch e As Exception
      GerrorMessenger(ModNum, 32, e.Message)
    End Try
  End Sub

  Private Sub SetMemoryDownload()
    Dim dlgsetting As DownloadSettings
    Dim mxDist As Integer
    dlgsetting = New DownloadSettings
    ' Nothing happens unless the meter link is up.
    If Not ThisWorkbook.m_tester.netMeter.LinkState Then Exit Sub
    Dim AutotestDef As Boolean
    Dim stTime, endTime As Integer
    Dim FibreGrp As Integer
    Try
      Dim TermSNstr As String
      Dim meterSN As String
      meterSN = ThisWorkbook.m_tester.MeterSerialNo
      If ThisWorkbook.m_Settings.ConnectedMeter = 1 Then
        TermSNstr = ThisWorkbook.m_Settings.TerminalA.MeterSN
      Else
        TermSNstr = ThisWorkbook.m_Settings.TerminalB.MeterSN
      End If
      ' The download is refused only when all three hold: the worksheet already records a serial
      ' number for the connected terminal (A when ConnectedMeter is 1, otherwise B), that number
      ' differs from the connected meter's, and the data is secure.
      If TermSNstr <> "" And meterSN <> TermSNstr And ThisWorkbook.m_SecureData.bSecureData Then
        MsgBox("The connected Meter S/N " & meterSN _
                & " is different from Meter S/N on the worksheet." _
                & " Cannot download memory from this meter.", MsgBoxStyle.Critical)
        Exit Sub
      End If

      ' The dialog fills the fibre group, distance, time range, settings and autotest choice by
      ' reference for FillMemoryData.
      If ThisWorkbook.m_uimanager.DoMemoryDownload(FibreGrp, mxDist, stTime, endTime, dlgsetting, AutotestDef) _
                           <> DialogResult.OK Then Exit Sub
      FillMemoryData(FibreGrp, mxDist, stTime, endTime, dlgsetting, AutotestDef)
      ' A terminal with no recorded serial number takes the connected meter's, both in settings
      ' and on the sheet.
      If TermSNstr = "" Then
        If ThisWorkbook.m_Settings.ConnectedMeter = 1 Then
          ThisWorkbook.m_Settings.TerminalA.MeterSN = meterSN
          m_LiveDataCells.UpdateSNonSheet(1, meterSN, False)
        Else
          ThisWorkbook.m_Settings.TerminalB.MeterSN = meterSN
          m_LiveDataCells.UpdateSNonSheet(2, meterSN, False)
        End If
      End If
    Catch e As Exception
      ' Errors here are shown directly in a message box rather than through GerrorMessenger.
      MsgBox(e.Message, MsgBoxStyle.Critical)
    Finally
      dlgsetting = Nothing
    End Try
  End Sub

  ''' <summary>
  ''' Records a final time tag, then writes every tag to a text file named with today's date in the
  ''' current directory, replacing any file of that name. It then appends the average download time
  ''' per fibre. The average takes the tag three before the end and the tag iCnt earlier, converts
  ''' both to seconds of the day and divides by iCnt. Example: tags 10:05:00 and 10:00:00 with iCnt
  ''' 10 give 300/10 = 30 seconds. An index before the first tag makes the average 0.
  ''' </summary>
  Public Sub OutputTimeTags(iCnt As Integer)
    Dim fileNum, iCtr As Integer
    Dim FileName As String
    Dim sTime As Date
    Dim seconds As Double
    sTimeTag(iTimeTagCnt) = Now
    sTimeComment(iTimeTagCnt) = "Finish DoMemoryDownload()"
    iTimeTagCnt = iTimeTagCnt + 1
    FileName = "TimeTagLiveData-" & Format(Today(), "yyyyMMdd") & ".txt"
    fileNum = FreeFile()
    FileOpen(fileNum, FileName, OpenMode.Output, OpenAccess.Write)
    WriteLine(fileNum, "KITS Memory Download Time Tag Log V4.15")
    For iCtr = 0 To iTimeTagCnt - 1
      WriteLine(fileNum, Format(sTimeTag(iCtr), "HH:mm:ss") & "    " & sTimeComment(iCtr))
    Next
    Try
      sTime = sTimeTag(iTimeTagCnt - 3)
      seconds = CDbl(Format(sTime, "HH")) * 3600 + CDbl(Format(sTime, "mm")) * 60 + CDbl(Format(sTime, "ss"))
      sTime = sTimeTag(iTimeTagCnt - iCnt - 3)
      seconds = seconds - (CDbl(Format(sTime, "HH")) * 3600 + CDbl(Format(sTime, "mm")) * 60 + CDbl(Format(sTime, "ss")))
      seconds = seconds / iCnt
    Catch ex As Exception
      seconds = 0
    End Try
    WriteLine(fileNum, "Average time to download data for 1 fibre is " & Format(seconds, "#.##") & " seconds")
    FileClose(fileNum)
  End Sub

  Private Sub SetReference()
    ThisWorkbook.m_uimanager.DoSetReference()
  End Sub

  Private Sub SetManualEntry()
    ThisWorkbook.m_uimanager.DoManualEntry()
    ' The data area is unlocked whatever the dialog returned.
    m_LiveDataCells.UnlockDataArea()
  End Sub

  Public Sub SetAutotestWaitTime()
    ThisWorkbook.m_uimanager.DoSetAutotestWait()
  End Sub

End Class
End Namespace 'TaltaDor
