' Moves job details between the live data sheet cells (JobDetailCells), the in-memory
' JobDetailInfo record and the shared m_Settings, and binds the statistics block ranges used for
' loss and ORL summaries. SaveJobDetails copies sheet to record and LoadJobDetails copies record
' back to sheet, while UpdateMeterNo and ValidMeterSNToConnect reconcile the serial numbers read
' from the connected meter with those held in m_Settings and on the sheet. StatAnalysisRange picks
' between an XML map lookup and fixed sheet positions to find the statistics columns. Every method
' reports its own failure through GerrorMessenger with a distinct code instead of rethrowing.
Option Explicit On

Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel
Imports LanreLix
Imports WelsaNix

Namespace TaltaDor
Partial Public Class LiveDatacells


#Region "Private Const"

#End Region
#Region "Private Class Variables"

    'General Job Detail Cells data
#End Region


    Private Sub UpdateSaveFileName()
        'the SaveAs file name is not changed automatically when cell contents change.
        Dim fnum As Integer = 0
        'this seems to work ok to generate new report name, originally the intent was to
        'prevent template overwrite
        If fnum = 0 Then Exit Sub

        ' The flag stays raised only while the workbook is being saved under a new name; the
        ' Finally block lowers it again even when SaveAs throws.
        bOpenKitsTemplate = True
        'generate book name based on report no
        Try

            Dim bname = CStr(JobDetailCells.ReportNo.Value) & "-"

            ' Tries suffixes 1 to 30 and keeps the first one for which Dir finds no file with any
            ' .xls extension, e.g. report R7 with R7-1.xls present gives R7-2; if all 30 exist,
            ' the name stays as the bare report number plus the dash.
            For fnum = 1 To 30
                'if file name does not exists
                If (Dir(bname & CStr(fnum) & ".xls*") = "") Then
                    bname = bname & CStr(fnum)
                    Exit For
                End If
            Next

            KitsWorkbook.SaveAs(bname)
        Catch ex As Exception
            GerrorMessenger(ModNum, 45, ex.Message)
        Finally
            bOpenKitsTemplate = False
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when the seven statistics ranges were bound without an exception; the source of
    ''' their positions depends on whether the sheet carries an XML map.
    ''' </summary>
    Private Function StatAnalysisRange() As Boolean
        If LDXmlExists Then
            StatAnalysisRange = StatAnalysisRangeXML()
        Else
            StatAnalysisRange = StatAnalysisRangeNoXML()
        End If
    End Function

    ''' <summary>
    ''' Each statistics column is found by its mapped XML element; "_x0020_" is the XML name escape
    ''' for a space. A missing element leaves that range as it was, yet the function still returns
    ''' True.
    ''' </summary>
    Private Function StatAnalysisRangeXML() As Boolean
        'statistics analysis
        StatAnalysisRangeXML = False
        Dim XMLIndex As String = "/KITS/Stat_x0020_Analysis/"
        ' One row per wavelength, so every bound range spans wn cells below its header cell.
        Dim wn As Integer = m_Settings.NumOfWavelength

        Try
            Dim r As Excel.Range = m_LDSheet.XmlMapQuery(XMLIndex & "Wavelength")
            If Not r Is Nothing Then
                ' The header cell itself is excluded: with the header at C10 and wn = 3 the range
                ' is C11:C13.
                MinMaxWavelen.Range = KitsApplication.Range(r.Offset(1, 0), r.Offset(wn, 0))
            End If

            r = m_LDSheet.XmlMapQuery(XMLIndex & "Min_x0020_Loss")
            If Not r Is Nothing Then
                StatMinLoss.Range = KitsApplication.Range(r.Offset(1, 0), r.Offset(wn, 0))
                StatMinLoss.Range.NumberFormat = f.Num(0, 2)
            End If

            r = m_LDSheet.XmlMapQuery(XMLIndex & "Ave_x0020_Loss")
            If Not r Is Nothing Then
                StatAveLoss.Range = KitsApplication.Range(r.Offset(1, 0), r.Offset(wn, 0))
                StatAveLoss.Range.NumberFormat = f.Num(0, 2)
            End If

            r = m_LDSheet.XmlMapQuery(XMLIndex & "Max_x0020_Loss")
            If Not r Is Nothing Then
                StatMaxLoss.Range = KitsApplication.Range(r.Offset(1, 0), r.Offset(wn, 0))
                StatMaxLoss.Range.NumberFormat = f.Num(0, 2)
            End If

            r = m_LDSheet.XmlMapQuery(XMLIndex & "Min_x0020_ORL")
            If Not r Is Nothing Then
                StatMinORL.Range = KitsApplication.Range(r.Offset(1, 0), r.Offset(wn, 0))
                StatMinORL.Range.NumberFormat = f.Num(0, 2)
            End If

            r = m_LDSheet.XmlMapQuery(XMLIndex & "Ave_x0020_ORL")
            If Not r Is Nothing Then
                StatAveORL.Range = KitsApplication.Range(r.Offset(1, 0), r.Offset(wn, 0))
                StatAveORL.Range.NumberFormat = f.Num(0, 2)
            End If

            r = m_LDSheet.XmlMapQuery(XMLIndex & "Max_x0020_ORL")
            If Not r Is Nothing Then
                StatMaxORL.Range = KitsApplication.Range(r.Offset(1, 0), r.Offset(wn, 0))
                StatMaxORL.Range.NumberFormat = f.Num(0, 2)
            End If
            ' Reached only if no call above threw, so False means at least one range may be
            ' unbound.
            StatAnalysisRangeXML = True
        Catch ex As Exception
            GerrorMessenger(ModNum, 46, ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same seven ranges as the XML path, but located from a fixed header cell and walked one
    ''' column to the right at a time.
    ''' </summary>
    Private Function StatAnalysisRangeNoXML() As Boolean
        'column index for Statistics Analysis block
        StatAnalysisRangeNoXML = False
        Dim wn As Integer = m_Settings.NumOfWavelength
        Try
            ' The column letter and row number are joined into an address, e.g. "H" and 20 give
            ' H20, which heads the wavelength column.
            Dim r As Excel.Range = KitsApplication.Range(LDSheetRegions.StatAnalysisCol & CStr(LDSheetRegions.StatAnalysisRow))
            If Not r Is Nothing Then
                MinMaxWavelen.Range = KitsApplication.Range(r.Offset(1, 0), r.Offset(wn, 0))
            End If
            r = r.Offset(0, 1)
            If Not r Is Nothing Then
                StatMinLoss.Range = KitsApplication.Range(r.Offset(1, 0), r.Offset(wn, 0))
                StatMinLoss.Range.NumberFormat = f.Num(0, 2)
            End If
            r = r.Offset(0, 1)
            If Not r Is Nothing Then
                StatAveLoss.Range = KitsApplication.Range(r.Offset(1, 0), r.Offset(wn, 0))
                StatAveLoss.Range.NumberFormat = f.Num(0, 2)
            End If
            r = r.Offset(0, 1)
            If Not r Is Nothing Then
                StatMaxLoss.Range = KitsApplication.Range(r.Offset(1, 0), r.Offset(wn, 0))
                StatMaxLoss.Range.NumberFormat = f.Num(0, 2)
            End If
            r = r.Offset(0, 1)
            If Not r Is Nothing Then
                StatMinORL.Range = KitsApplication.Range(r.Offset(1, 0), r.Offset(wn, 0))
                StatMinORL.Range.NumberFormat = f.Num(0, 2)
            End If
            r = r.Offset(0, 1)
            If Not r Is Nothing Then
                StatAveORL.Range = KitsApplication.Range(r.Offset(1, 0), r.Offset(wn, 0))
                StatAveORL.Range.NumberFormat = f.Num(0, 2)
            End If
            r = r.Offset(0, 1)
            If Not r Is Nothing Then
                StatMaxORL.Range = KitsApplication.Range(r.Offset(1, 0), r.Offset(wn, 0))
                StatMaxORL.Range.NumberFormat = f.Num(0, 2)
            End If
            ' True only when every column was bound without an exception.
            StatAnalysisRangeNoXML = True
        Catch ex As Exception
            GerrorMessenger(ModNum, 47, ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies every job detail cell, both terminals included, into JobDetailInfo as strings. An
    ''' exception part way leaves the fields before it updated and the rest as they were.
    ''' </summary>
    Public Sub SaveJobDetails()
        Try
            JobDetailInfo.JobNo = CStr(JobDetailCells.JobNo.Value)
            JobDetailInfo.Project = CStr(JobDetailCells.Project.Value)
            JobDetailInfo.Operator1 = CStr(JobDetailCells.Operator1.Value)

            JobDetailInfo.Operator2 = CStr(JobDetailCells.Operator2.Value)
            JobDetailInfo.TestDate = CStr(JobDetailCells.TestDate.Value)
            JobDetailInfo.ReportNo = CStr(JobDetailCells.ReportNo.Value)
            JobDetailInfo.ChannLink = CStr(JobDetailCells.ChannLink.Value)

            JobDetailInfo.TerminalA.TerminalName = CStr(JobDetailCells.TerminalA1.TerminalName.Value)
            JobDetailInfo.TerminalA.SourceType = CStr(JobDetailCells.TerminalA1.SourceType.Value)
            JobDetailInfo.TerminalA.SourceSN = CStr(JobDetailCells.TerminalA1.SourceSN.Value)
            JobDetailInfo.TerminalA.MeterType = CStr(JobDetailCells.TerminalA1.MeterType.Value)
            JobDetailInfo.TerminalA.MeterSN = CStr(JobDetailCells.TerminalA1.MeterSN.Value)
            JobDetailInfo.TerminalA.CalYN = CStr(JobDetailCells.TerminalA1.CalYN.Value)

            JobDetailInfo.TerminalB.TerminalName = CStr(JobDetailCells.TerminalB1.TerminalName.Value)
            JobDetailInfo.TerminalB.SourceType = CStr(JobDetailCells.TerminalB1.SourceType.Value)
            JobDetailInfo.TerminalB.SourceSN = CStr(JobDetailCells.TerminalB1.SourceSN.Value)
            JobDetailInfo.TerminalB.MeterType = CStr(JobDetailCells.TerminalB1.MeterType.Value)
            JobDetailInfo.TerminalB.MeterSN = CStr(JobDetailCells.TerminalB1.MeterSN.Value)
            JobDetailInfo.TerminalB.CalYN = CStr(JobDetailCells.TerminalB1.CalYN.Value)
        Catch ex As Exception
            GerrorMessenger(ModNum, 48, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Writes JobDetailInfo back to the sheet; a blank stored value keeps whatever the cell already
    ''' holds, so loading never clears a filled cell.
    ''' </summary>
    Public Sub LoadJobDetails()
        Try
            'load job information onto live data sheet
            If JobDetailInfo.JobNo <> "" Then JobDetailCells.JobNo.Value = JobDetailInfo.JobNo
            If JobDetailInfo.Project <> "" Then JobDetailCells.Project.Value = JobDetailInfo.Project
            If JobDetailInfo.Operator1 <> "" Then JobDetailCells.Operator1.Value = JobDetailInfo.Operator1
            If JobDetailInfo.Operator2 <> "" Then JobDetailCells.Operator2.Value = JobDetailInfo.Operator2
            If JobDetailInfo.TestDate <> "" Then JobDetailCells.TestDate.Value = JobDetailInfo.TestDate
            If JobDetailInfo.ReportNo <> "" Then JobDetailCells.ReportNo.Value = JobDetailInfo.ReportNo
            If JobDetailInfo.ChannLink <> "" Then JobDetailCells.ChannLink.Value = JobDetailInfo.ChannLink

            ' The terminal name is the one field written even when blank, so a blank name replaces
            ' the cell's contents.
            JobDetailCells.TerminalA1.TerminalName.Value = JobDetailInfo.TerminalA.TerminalName
            If JobDetailInfo.TerminalA.SourceType <> "" Then JobDetailCells.TerminalA1.SourceType.Value = JobDetailInfo.TerminalA.SourceType
            If JobDetailInfo.TerminalA.SourceSN <> "" Then JobDetailCells.TerminalA1.SourceSN.Value = JobDetailInfo.TerminalA.SourceSN
            If JobDetailInfo.TerminalA.MeterType <> "" Then JobDetailCells.TerminalA1.MeterType.Value = JobDetailInfo.TerminalA.MeterType
            If JobDetailInfo.TerminalA.MeterSN <> "" Then
                ' The meter serial also goes into m_Settings, because ValidMeterSNToConnect
                ' compares the live meter against m_Settings rather than the sheet.
                m_Settings.TerminalA.MeterSN = JobDetailInfo.TerminalA.MeterSN
                JobDetailCells.TerminalA1.MeterSN.Value = JobDetailInfo.TerminalA.MeterSN
            End If
            If JobDetailInfo.TerminalA.CalYN <> "" Then JobDetailCells.TerminalA1.CalYN.Value = JobDetailInfo.TerminalA.CalYN

            JobDetailCells.TerminalB1.TerminalName.Value = JobDetailInfo.TerminalB.TerminalName
            If JobDetailInfo.TerminalB.SourceType <> "" Then JobDetailCells.TerminalB1.SourceType.Value = JobDetailInfo.TerminalB.SourceType
            If JobDetailInfo.TerminalB.SourceSN <> "" Then JobDetailCells.TerminalB1.SourceSN.Value = JobDetailInfo.TerminalB.SourceSN
            If JobDetailInfo.TerminalB.MeterType <> "" Then JobDetailCells.TerminalB1.MeterType.Value = JobDetailInfo.TerminalB.MeterType
            If JobDetailInfo.TerminalB.MeterSN <> "" Then
                m_Settings.TerminalB.MeterSN = JobDetailInfo.TerminalB.MeterSN
                JobDetailCells.TerminalB1.MeterSN.Value = JobDetailInfo.TerminalB.MeterSN
            End If
            If JobDetailInfo.TerminalB.CalYN <> "" Then JobDetailCells.TerminalB1.CalYN.Value = JobDetailInfo.TerminalB.CalYN
        Catch ex As Exception
            GerrorMessenger(ModNum, 49, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Only runs while the meter link is up. A status of 10 or more means the meter serial
    ''' conflicts with the one on record, and nothing is written; a source conflict alone (status 1)
    ''' still lets the meter serial be updated.
    ''' </summary>
    Public Sub UpdateMeterNo()
        'the live data tab meter SN changes if different from the serial no. retrieved from the meter
        Dim SerialNumber As String = ""
        Dim SourceNumber As String = ""

        Try
            If m_tester.netMeter.LinkState() Then
                If ValidMeterSNToConnect(SerialNumber, SourceNumber) >= 10 Then Exit Sub
                With m_Settings
                    ' ConnectedMeter = 1 puts the meter at terminal A and the remote source at
                    ' terminal B; any other value swaps the two.
                    If m_Settings.ConnectedMeter = 1 Then
                        m_Settings.TerminalA.MeterSN = SerialNumber
                        JobDetailCells.TerminalA1.MeterSN.Value = SerialNumber
                        ' The source serial is filled in only when none is recorded, so an
                        ' existing source serial is never overwritten here.
                        If .TerminalB.SourceSN = "" And SourceNumber <> "" Then
                            m_Settings.TerminalB.SourceSN = SourceNumber
                            JobDetailCells.TerminalB1.SourceSN.Value = SourceNumber
                        End If
                    Else
                        JobDetailCells.TerminalB1.MeterSN.Value = SerialNumber
                        m_Settings.TerminalB.MeterSN = SerialNumber
                        If .TerminalA.SourceSN = "" And SourceNumber <> "" Then
                            m_Settings.TerminalA.SourceSN = SourceNumber
                            JobDetailCells.TerminalA1.SourceSN.Value = SourceNumber
                        End If
                    End If
                End With
            End If
        Catch ex As Exception
            GerrorMessenger(ModNum, 50, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns a status built from two checks: 10 when the meter's serial differs from the recorded
    ''' meter serial, plus 1 when the remote source serial differs from the recorded source serial,
    ''' giving 0, 1, 10 or 11, or -1 after an exception. Both serials are handed back through the
    ''' ByRef arguments.
    ''' </summary>
    Public Function ValidMeterSNToConnect(ByRef sMeter As String, ByRef sSource As String) As Integer
        Dim iStatus As Integer = 0
        Dim sTmp As String
        Dim iReturn As Integer = -1

        Try
            With m_Settings
                sMeter = CStr(m_tester.MeterSerialNo)
                If (ThisWorkbook.m_Settings.ConnectedMeter = 1) Then
                    sTmp = .TerminalA.MeterSN
                Else
                    sTmp = .TerminalB.MeterSN
                End If
                ' A blank recorded serial counts as a match, so a first connection always passes
                ' this check.
                If sTmp <> "" And sTmp <> sMeter Then
                    iStatus = 10

                End If
                sSource = GetRemoteSN()
                If (ThisWorkbook.m_Settings.ConnectedMeter = 1) Then
                    sTmp = .TerminalB.SourceSN
                Else
                    sTmp = .TerminalA.SourceSN
                End If
                ' Skipped when either side is blank, e.g. recorded "" and remote "S12" adds
                ' nothing.
                If sTmp <> "" And sSource <> "" And sTmp <> sSource Then
                    iStatus += 1
                End If
                iReturn = iStatus
            End With
        Catch ex As Exception
            GerrorMessenger(ModNum, 88, ex.Message)
        End Try

        Return iReturn
    End Function


    ''' <summary>
    ''' Pushes terminal names from m_Settings to the job detail cells and to the two label cells in
    ''' columns A and B of the row just above the first data row.
    ''' </summary>
    Public Sub UpdateTerminals()
        With m_Settings
            Try
                JobDetailCells.TerminalA1.TerminalName.Value = .TerminalA.TerminalName
                JobDetailCells.TerminalB1.TerminalName.Value = .TerminalB.TerminalName
                Dim r As Excel.Range
                ' With m_DataRow = 12 the labels go to A11 and B11.
                r = m_LDSheet.Range("A" & CStr(m_DataRow - 1))
                If Not r Is Nothing Then
                    ' Names are cut to NumCharDisplay characters, e.g. 6 turns "Exchange North"
                    ' into "Exchan"; shorter names are written whole.
                    r.Value = Left(.TerminalA.TerminalName, .NumCharDisplay)
                    r.Offset(0, 1).Value = Left(.TerminalB.TerminalName, .NumCharDisplay)
                End If
            Catch ex As Exception
                GerrorMessenger(ModNum, 51, ex.Message)
            End Try
        End With
    End Sub


End Class
End Namespace
