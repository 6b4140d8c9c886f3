' Manages the secure-data mode of the live data worksheet and merges CSV report data into it. The
' secure state lives in two flags on ThisWorkbook.m_SecureData: bSecureData (mode on) and
' bDataIsSecure (data verified). SetSecureStatus shows these flags as a coloured suffix on the
' heading cell. LoadSecureStatus reads the flags back from that suffix and checks the test data
' against the checksum SaveSecureChecksum stored in the hidden sheet. The constructor binds the
' sheet, prepares the XML map and wavelength count, and creates the LiveDatacells helper that does
' the cell-level work.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.Office.Interop
Imports System.Resources
Imports System.Windows.Forms
Imports WelsaNix.General

Namespace TaltaDor
Partial Public Class LiveData
    ''' <summary>
    ''' Heading cell whose text carries the secure status suffix; LoadSecureStatus parses the suffix
    ''' back out of this cell.
    ''' </summary>
    Private Const conTestDataHead As String = "A28"
    Private DoNotRespond As Boolean = False
    Private DoNotRespond2 As Boolean = False
    Private bCellHasValue As Boolean = False

    ''' <summary>
    ''' Arrays declared with upper bound 1000 hold 1001 entries, indices 0 to 1000.
    ''' </summary>
    Public sTimeTag(1000) As Date
    Public sTimeComment(1000) As String
    Public iTimeTagCnt As Integer = 0

#Region " Merge CSV File Report"
    ''' <summary>
    ''' Returns "" when the dialog is cancelled or gives any result other than OK, and also when
    ''' every step succeeds. Otherwise it returns the failed sections joined, e.g. "[Report
    ''' Parameters], [test color], ". Each section has its own Try, so one failure does not stop the
    ''' later sections.
    ''' </summary>
    Public Function MergeCsvReportData(ByVal sMeterSN As String) As String
        Dim msg As String = ""
        Dim UpdateFibreName, UpdateMeterSN, UpdateTestDate, UpdateJobNo As Boolean
        Dim FromTerminalName, ToTerminalName As Integer
        Dim resp As DialogResult
        Dim iTdex, iWdex As Integer
        Dim result As String
        Dim wdIndx(4) As Integer
        Dim fdex As Integer
        result = ""
        ' The Update flags and the terminal indices passed here are read by the steps below, and
        ' nothing else in this method assigns them.
        resp = ThisWorkbook.m_uimanager.DoMergeReport(CStr(mysheet.Range(JobDetailsCol1).Value), _
                                                        ThisWorkbook.JobDetailInfo.TestDate, _
                                                        ReportLogParas.JobDetail.JobNo, _
                                                        ReportLogParas.JobDetail.TestDate, _
                                                        ReportLogParas.JobDetail.TerminalA.TerminalName, _
                                                        ReportLogParas.JobDetail.TerminalB.TerminalName, _
                                                        UpdateMeterSN, UpdateJobNo, UpdateTestDate, ToTerminalName, FromTerminalName, UpdateFibreName)
        If resp = DialogResult.Cancel Then
            Return ""
        ElseIf resp = DialogResult.OK Then
            Try
                UpdateReportParameters(UpdateMeterSN, UpdateJobNo, UpdateTestDate)
            Catch ex As Exception
                msg &= "[Report Parameters], "
            End Try
            Try
                If UpdateMeterSN Then
                    m_LiveDataCells.UpdateMeterSNFromCSV(sMeterSN)
                End If
                ' A value of -1 marks a report wavelength with no matching settings wavelength.
                ' Example: report wavelengths 1310, 1550 and settings wavelengths 1550, 1310 give
                ' wdIndx = {1, 0, -1, -1}.
                For iTdex = 0 To 3
                    wdIndx(iTdex) = -1
                Next
                For iTdex = 0 To ReportLogParas.NumOfWavelength - 1
                    For iWdex = 0 To ThisWorkbook.m_Settings.NumOfWavelength - 1
                        ' If a wavelength appears twice in the settings, the later settings index
                        ' overwrites the earlier one.
                        If ThisWorkbook.m_Settings.Wavelength(iWdex) = ReportLogParas.Wavelength(iTdex) Then
                            wdIndx(iTdex) = iWdex
                        End If
                    Next
                Next
                ' Only fibres present in both the workbook and the report are merged. The loop
                ' stops at the smaller of the two fibre counts.
                For fdex = 0 To ThisWorkbook.m_CableDetails.FibreCount - 1
                    If fdex >= ReportLogParas.CableDetail.FibreCount Then
                        Exit For
                    End If
                    For iTdex = 0 To ReportLogParas.NumOfWavelength - 1
                        ' For KOA the column comes from the wdIndx map built above. For PM_KI each
                        ' fibre's own wavelength is matched, the first matching settings index is
                        ' used, and a wavelength with no match is skipped.
                        Select Case t_CsvType
                            Case WelsaNix.CsvType.KOA
                                m_LiveDataCells.MergeCsvTestData(fdex, iTdex, wdIndx(iTdex), UpdateTestDate, UpdateJobNo, ToTerminalName, FromTerminalName, UpdateFibreName)
                            Case WelsaNix.CsvType.PM_KI
                                For iWdex = 0 To ThisWorkbook.m_Settings.NumOfWavelength - 1
                                    If ThisWorkbook.m_Settings.Wavelength(iWdex) = CsvDataRow(fdex).Wl(iTdex).Wav Then
                                        m_LiveDataCells.MergeCsvTestData(fdex, iTdex, iWdex, UpdateTestDate, UpdateJobNo, ToTerminalName, FromTerminalName, UpdateFibreName)
                                        Exit For
                                    End If
                                Next
                            Case Else
                                ' t_CsvType is the same on every pass, so an unsupported type
                                ' returns "" on the first pass. In that case min/max loss and cell
                                ' colours are not updated.
                                MsgBox("Merge CSV Report not implemented for this type " & CStr(t_CsvType), MsgBoxStyle.Information)
                                Return result
                        End Select
                    Next
                Next
                ' Runs once, after all fibres are merged, so min/max loss reflects the merged
                ' values.
                m_LiveDataCells.RecalcMinMaxLoss()
            Catch ex As Exception
                msg &= "[Test Data], "
            End Try
            Try
                m_LiveDataCells.UpdateTestedCellColor()
            Catch ex As Exception
                msg &= "[test color], "
            End Try
            result = msg
        End If
        Return result
    End Function
#End Region

    ''' <summary>
    ''' Only 0 gives the "ON" caption; any other value gives "OFF". iLink is not modified despite
    ''' ByRef.
    ''' </summary>
    Public Function GetKITSLinkCapton(ByRef iLink As Integer) As String
        If iLink = 0 Then
            GetKITSLinkCapton = ctlToolbar.GetString("SetupMenuItem7.Text") 'Kits Link ON
        Else
            GetKITSLinkCapton = ctlToolbar.GetString("SetupMenuItem8.Text") 'Kits Link OFF
        End If
    End Function

    ''' <summary>
    ''' Returns False only when the meter S/N differs, meaning the meter must not be used. The check
    ''' returns True at once unless the meter link is up and secure data mode is on. The flag uses
    ''' the tens for a meter mismatch and the units for a source mismatch. Example: 11 shows only
    ''' the meter message and returns False; 1 warns and returns True; 2 shows the unknown-case
    ''' message and still returns True.
    ''' </summary>
    Public Function ValidMeterSNToConnect() As Boolean
        Dim iFlag As Integer
        Dim MSN As String = ""
        Dim SSN As String = ""
        If Not (ThisWorkbook.m_tester.netMeter.LinkState() And ThisWorkbook.m_SecureData.bSecureData) Then
            Return True
        End If
        iFlag = m_LiveDataCells.ValidMeterSNToConnect(MSN, SSN)
        If iFlag = 0 Then
            Return True
        ElseIf iFlag >= 10 Then
            MsgBox("The connected Meter S/N " & MSN & " is different from Meter S/N on the worksheet. This meter will not be used for live data reading.", MsgBoxStyle.Critical)
            Return False
        ElseIf (iFlag Mod 10) = 1 Then
            MsgBox("The connected Source S/N " & SSN & " is different from Source S/N on the worksheet. There may be error in live data reading.", MsgBoxStyle.Exclamation)
            Return True
        Else
            MsgBox("ValidMeterSNToConnect unknown case " & iFlag)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Caption names the action the menu item will take, so it is the opposite of the current mode.
    ''' </summary>
    Public Function GetSecureDataCapton(ByVal bSecureMode As Boolean) As String
        If bSecureMode Then
            GetSecureDataCapton = ctlToolbar.GetString("SetupMenuItem10.Text") 'Unset Secure Data
        Else
            GetSecureDataCapton = ctlToolbar.GetString("SetupMenuItem9.Text") 'Set Secure Data
        End If
    End Function

    ''' <summary>
    ''' With the mode off, only the bare heading is written. With it on, the suffix is appended and
    ''' only the suffix characters are coloured, xlColor1 when verified and xlColor3 when not.
    ''' </summary>
    Public Sub SetSecureStatus()
        Dim sStatus As String
        Dim ColorIndex As Excel.Constants
        Dim OrgTestDataHead As String
        Dim SecureStatusLen As Integer

        Try
            With ThisWorkbook.m_SecureData
                ' The bare heading is always taken from the hidden store, so calling this
                ' repeatedly never stacks suffixes.
                OrgTestDataHead = ThisWorkbook.m_hidden.GetVariable("Test Data Head")
                If .bSecureData = False Then
                    mysheet.Range(conTestDataHead).Value = OrgTestDataHead
                    Exit Sub
                Else
                    If .bDataIsSecure Then
                        sStatus = " (Data Is Secure)"
                        ColorIndex = Excel.Constants.xlColor1
                    Else
                        sStatus = " (Data Is NOT Secure)"
                        ColorIndex = Excel.Constants.xlColor3
                    End If
                End If
                mysheet.Range(conTestDataHead).Value2 = OrgTestDataHead & sStatus
                SecureStatusLen = Len(OrgTestDataHead)
                ' Characters is 1-based, so the suffix starts at Len + 1. Example: "Test Data" (9
                ' chars) plus " (Data Is Secure)" (17 chars) gives Characters(10, 17).
                mysheet.Range(conTestDataHead).Characters(SecureStatusLen + 1, Len(sStatus)).Font.ColorIndex = ColorIndex
            End With
        Catch ex As Exception
            GerrorMessenger(ModNum, 53, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Stores a checksum of the summed test data string. LoadSecureStatus rebuilds the same string
    ''' with SumTestData and passes it to DataAuthenticate against this stored value.
    ''' </summary>
    Public Sub SaveSecureChecksum()
        Dim TestDataStr As String
        TestDataStr = m_LiveDataCells.SumTestData()
        Dim checksum As String
        checksum = ThisWorkbook.m_SecureData.GenerateChecksum(TestDataStr)
        ThisWorkbook.m_hidden.SetVariable("Secure Checksum", checksum)
    End Sub

    Public Sub LoadSecureStatus()
        Dim TestDataHead As String
        Dim TestDataStr As String
        Dim DataChecksum As String
        Dim iResult As Integer

        TestDataHead = mysheet.Range(conTestDataHead).Value
        ' Secure state is read back from the status text SetSecureStatus put after the heading on
        ' the sheet; the heading kept in Hidden is the bare one.
        If InStr(TestDataHead, " (Data Is Secure)") > 0 Then
            ' Only a result of 1 counts as authenticated; any other value leaves the mode on but
            ' marks the data not secure.
            ThisWorkbook.m_SecureData.bSecureData = True
            TestDataStr = m_LiveDataCells.SumTestData()
            DataChecksum = ThisWorkbook.m_hidden.GetVariable("Secure Checksum")
            iResult = ThisWorkbook.m_SecureData.DataAuthenticate(TestDataStr, DataChecksum)
            If iResult = 1 Then
                ThisWorkbook.m_SecureData.bDataIsSecure = True
            Else
                ThisWorkbook.m_SecureData.bDataIsSecure = False
            End If
        ElseIf InStr(TestDataHead, " (Data Is NOT Secure)") > 0 Then
            ThisWorkbook.m_SecureData.bSecureData = True
            ThisWorkbook.m_SecureData.bDataIsSecure = False
        Else
            ThisWorkbook.m_SecureData.bSecureData = False
            ThisWorkbook.m_SecureData.bDataIsSecure = False
        End If
        ' Rewrites the heading from the restored flags and rebuilds the toolbar so menu captions
        ' match the loaded state.
        SetSecureStatus()
        ThisWorkbook.m_tbMan.RemoveSollemexBars()
        ReloadSollemexbar()
    End Sub

    ''' <summary>
    ''' Returns False with nothing changed when the user answers No. On Yes it unsets secure data
    ''' without a second prompt.
    ''' </summary>
    Public Function ConfirmKITSUnlik() As Boolean
        ConfirmKITSUnlik = False
        If MsgBox("Set this workbook as KITS Unlinked will remove Secure Data protection.This operation is not reversible." & vbLf & vbLf & _
                    "Are you sure to proceed? Press Yes to continue and press No to cancel.", MsgBoxStyle.YesNo) = MsgBoxResult.No Then Exit Function
        UnsetSecureData(False)
        ConfirmKITSUnlik = True
    End Function

    ''' <summary>
    ''' iMsg True asks for confirmation first. It unprotects the sheet, writes the bare heading
    ''' directly instead of calling SetSecureStatus, and clears both flags. Errors are reported with
    ''' code 49.
    ''' </summary>
    Private Sub UnsetSecureData(ByVal iMsg As Boolean)
        If iMsg Then
            If MsgBox("Unset Secure Data will remove secure protection and validation of the test data. This operation is not reversible." & _
                          "To resume secure data mode, all existing test data in the Live Data sheet will be cleared." & vbCrLf & vbCrLf & _
                        "Are you sure to proceed? Press Yes to continue and press No to cancel.", MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                Return
            End If
        End If
        Try
            m_LiveDataCells.SetProtectSheet(False)
            mysheet.Range(conTestDataHead).Value2 = ThisWorkbook.m_hidden.GetVariable("Test Data Head")
            ThisWorkbook.m_SecureData.bSecureData = False
            ThisWorkbook.m_SecureData.bDataIsSecure = False
        Catch ex As Exception
            GerrorMessenger(ModNum, 49, ex.Message)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Any existing test data is cleared through the TestData dispatch only after the user
    ''' confirms. A No answer exits with the mode unchanged. The sheet is then protected and both
    ''' flags are set before the heading is refreshed.
    ''' </summary>
    Private Sub SetSecureData()
        If m_LiveDataCells.TestDataAnyExist Then
            If MsgBox("Set Secure Data will clear all test data on the Live Data sheet." & vbNewLine & vbNewLine & _
                        "Are you sure to proceed? Press Yes to continue and press No to cancel.", MsgBoxStyle.YesNo) = MsgBoxResult.No Then Exit Sub
            m_LiveDataCells.Dispatch(LDcmd.TestData)
        End If
        Try
            m_LiveDataCells.SetProtectSheet(True)
            ThisWorkbook.m_SecureData.bSecureData = True
            ThisWorkbook.m_SecureData.bDataIsSecure = True
            SetSecureStatus()
        Catch ex As Exception
            GerrorMessenger(ModNum, 50, ex.Message)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' A new KITS workbook creates the XML map and sets TestWavelengthCount to -1. An existing
    ''' workbook checks its map, treats a failed check as no map, and reads the wavelength count
    ''' from the hidden sheet with 2 as default. Any failure is reported with code 40 and can leave
    ''' m_LiveDataCells unset.
    ''' </summary>
    Public Sub New()
        Dim i As Integer
        Dim objOLE1 As Excel.OLEObject = Nothing
        Dim objOLE2 As Excel.OLEObject = Nothing
        Try
            ctlToolbar = New Resources.ResourceManager(GetType(WelsaNix.ctlLiveDataToolbar))
            mysheet = KitsWorkbook.Sheets(ThisWorkbook.m_sheets.SheetName(ThisWorkbook.KitsSheet.SheetId.LiveData, -1))

            If ThisWorkbook.bIsNewKITS Then
                m_HasXml = CreateXMLMap()
                TestWavelengthCount = -1
            Else
                Try
                    m_HasXml = CheckXMLMap()
                Catch ex As Exception
                    m_HasXml = False
                End Try
                TestWavelengthCount = ThisWorkbook.m_hidden.GetVariable0("Number of Wavelengths", 2)
            End If
            ' The logo object is only remembered here and deleted after the loop, so the 1-based
            ' OLEObjects indices do not shift while iterating. The other listed names are matched
            ' but left alone.
            For i = 1 To mysheet.OLEObjects.count
                objOLE1 = mysheet.OLEObjects(i)
                Select Case CStr(objOLE1.Object.Name)
                    Case "imgLogo"
                        objOLE2 = objOLE1
                    Case "cmdJobDetails"
                    Case "cmdFormulaSec"
                    Case "cmdStatAnalysis"
                End Select
            Next i
            If Not (objOLE2 Is Nothing) Then
                objOLE2.Delete()
            End If
            m_LiveDataCells = New LiveDatacells(mysheet, ctlToolbar)
        Catch ex As Exception
            GerrorMessenger(ModNum, 40, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Drops the managed references, releases the COM reference to the sheet, and forces a
    ''' collection so the sheet object can be freed.
    ''' </summary>
    Public Overridable Sub Dispose()
        ctlToolbar = Nothing
        m_LiveDataCells = Nothing
        If System.Runtime.InteropServices.Marshal.IsComObject(mysheet) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(mysheet)
        GC.Collect()
    End Sub

End Class
End Namespace
