' Exports the live measurement sheet to a CSV report. SaveCsvReport first scans the per-fibre
' ranges to find the last fibre that has any reading, then asks for a file name. It then writes a
' banner line, the job and setup block produced by WriteKITSParameter, a column header and one
' line per fibre up to that last fibre. WriteKITSParameter sends every record through
' OutputRecord, which picks the output style from a flag. All three routines share the file number
' opened in SaveCsvReport, so the file must be open before WriteKITSParameter runs.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Xl = Microsoft.Office.Interop.Excel
Imports Microsoft.Vbe.Interop
Namespace TaltaDor
Partial Public Class LiveDatacells

#Region " LiveDatacells DECLARATIONS "

#End Region

#Region " SaveCsvReport() "

    ' Save to CSV file
    ' Print all wavelength data to csv file
    ' Printed contents -
    '   1) Data of Job Detail tab
    '   2) Data of Project Condition tab
    '   3) Measurement data

    Public Sub SaveCsvReport()

        Dim buf, bufa, iLogFile As Integer
        Dim filename, localSN, remoteSN As String
        Dim bAbort As Boolean
        Dim ProgressBar As WelsaNix.frmProgress = Nothing
        Dim FileSaveAsName As Object

        '-- Get the last entry for the fibers
        Dim LastEntry As Integer = -1

        ' Each fibre occupies NumOfWavelength consecutive rows, at row bufa + buf *
        ' NumOfWavelength. For example, with 2 wavelengths, fibre index 2 uses rows 5 and 6.
        ' LastEntry ends as the highest fibre index with any power, reference or return-loss
        ' value. An exception stops the scan but keeps whatever LastEntry was found so far.
        Try
            Dim TheSettings As WelsaNix.LossTestingSettings = ThisWorkbook.m_Settings
            For buf = 0 To ThisWorkbook.m_CableDetails.FibreCount - 1
                For bufa = 1 To TheSettings.NumOfWavelength
                    If PowerA.Range(bufa + buf * TheSettings.NumOfWavelength, 1).value IsNot Nothing Then LastEntry = buf
                    If PowerB.Range(bufa + buf * TheSettings.NumOfWavelength, 1).value IsNot Nothing Then LastEntry = buf
                    If ReferenceA.Range(bufa + buf * TheSettings.NumOfWavelength, 1).value IsNot Nothing Then LastEntry = buf
                    If ReferenceB.Range(bufa + buf * TheSettings.NumOfWavelength, 1).value IsNot Nothing Then LastEntry = buf
                    If ReturnLossA.Range(bufa + buf * TheSettings.NumOfWavelength, 1).value IsNot Nothing Then LastEntry = buf
                    If ReturnLossB.Range(bufa + buf * TheSettings.NumOfWavelength, 1).value IsNot Nothing Then LastEntry = buf
                Next
            Next
        Catch ex As Exception
            ' no data entered
        End Try

        ' -1 means no measurement cell was non-empty, or the scan failed before finding one.
        If LastEntry = -1 Then
            MsgBox("The Live Data sheet has no data to save to .csv file.", MsgBoxStyle.Exclamation)
            Exit Sub
        End If

        ' The default name is "Report-" followed by today's date as eight digits: year, month,
        ' then day.
        filename = "Report-" & Format(Today, "yyyyMMdd")
Restart:
        ' GetSaveAsFilename returns the Boolean False on cancel and a path otherwise. Restart is
        ' re-entered when overwrite is declined, and the previous choice becomes the new default
        ' name.
        FileSaveAsName = General.KitsApplication.GetSaveAsFilename(filename, " (*.csv),*.csv", 0)
        If VarType(FileSaveAsName) = VariantType.Boolean Then If FileSaveAsName = False Then Exit Sub

        filename = FileSaveAsName
        ' Dir returns an empty string when no file matches, so the prompt appears only for an
        ' existing file.
        If Dir(filename) <> "" Then If MsgBox("File " & filename & " exists." & vbNewLine & vbNewLine & "Do you want to overwrite?", MsgBoxStyle.YesNo) <> MsgBoxResult.Yes Then GoTo Restart

        ' FreeFile supplies an unused file number. If opening fails, the error is reported with
        ' code 62 and nothing is written.
        Try
            iLogFile = FreeFile()
            FileOpen(iLogFile, filename, OpenMode.Output, OpenAccess.Write)
        Catch ex As Exception
            WelsaNix.General.GerrorMessenger(ModNum, 62, ex.Message & vbLf & vbLf & filename & ": " & m_LDctlToolbar.GetString("LiveDataMsg7.Text"))
            FileClose(iLogFile)
            Exit Sub
        End Try

        Try

            ProgressBar = New WelsaNix.frmProgress
            ' Value advances once per fibre, so it reaches LastEntry + 1 of this maximum.
            ProgressBar.Maximum = LastEntry + 3
            ProgressBar.Show()
            System.Windows.Forms.Application.DoEvents()

            Print(iLogFile, vbNewLine)

            ' When ConnectedMeter is 1, terminal A's meter is the local one; for any other value
            ' the serial numbers are swapped.
            If ThisWorkbook.m_Settings.ConnectedMeter = 1 Then
                localSN = ThisWorkbook.m_Settings.TerminalA.MeterSN
                remoteSN = ThisWorkbook.m_Settings.TerminalB.MeterSN
            Else
                remoteSN = ThisWorkbook.m_Settings.TerminalA.MeterSN
                localSN = ThisWorkbook.m_Settings.TerminalB.MeterSN
            End If

            Print(iLogFile, "Live Data from KITS4.15. Local SN: " & localSN & ". Remote SN: " & remoteSN & ". Time in 24h format. Wavelengths in nm. Optical Power values in dBm." & vbNewLine)

            WriteKITSParameter(False, iLogFile)
            Print(iLogFile, vbNewLine)

            ' The header always names four wavelength groups. A data row has 9 fibre fields plus 9
            ' per configured wavelength: the value fields and the date and time. With fewer than
            ' four wavelengths, rows are therefore shorter than the header.
            Print(iLogFile, "FibreA, FibreB, Length, NS, NC, MemA, MemB, ID_TagA, ID_TagB" & _
                ", Wl1, PwrA1, PwrB1, RefA1, RefB1, OrlA1, OrlB1, Date1, Time1" & _
                ", Wl2, PwrA2, PwrB2, RefA2, RefB2, OrlA2, OrlB2, Date2, Time2" & _
                ", Wl3, PwrA3, PwrB3, RefA3, RefB3, OrlA3, OrlB3, Date3, Time3" & _
                ", Wl4, PwrA4, PwrB4, RefA4, RefB4, OrlA4, OrlB4, Date4, Time4" & vbNewLine)

            With ThisWorkbook.m_Settings

                For buf = 0 To LastEntry

                    ProgressBar.Value += 1 : System.Windows.Forms.Application.DoEvents()

                    ' FibreID
                    Dim csv As String = ""
                    ' Fibre-level fields come only from the first row of the fibre's block, 1 +
                    ' buf * NumOfWavelength.
                    csv &= CStr(FibreID1.Range(1 + buf * .NumOfWavelength, 1).value)
                    csv &= "," & CStr(FibreID2.Range(1 + buf * .NumOfWavelength, 1).value)
                    ' CDbl turns an empty length cell into 0. Non-numeric text throws, and the
                    ' Catch below reports it.
                    csv &= "," & CStr(CDbl(FibreLength.Range(1 + buf * .NumOfWavelength, 1).value))
                    csv &= "," & CStr(NumberSplices.Range(1 + buf * .NumOfWavelength, 1).value)
                    csv &= "," & CStr(NumberConnectors.Range(1 + buf * .NumOfWavelength, 1).value)
                    csv &= "," & CStr(MemLocationA.Range(1 + buf * .NumOfWavelength, 1).value)
                    csv &= "," & CStr(MemLocationB.Range(1 + buf * .NumOfWavelength, 1).value)
                    csv &= "," & CStr(ID_TagA.Range(1 + buf * .NumOfWavelength, 1).value)
                    csv &= "," & CStr(ID_TagB.Range(1 + buf * .NumOfWavelength, 1).value)
                    For bufa = 1 To .NumOfWavelength
                        csv &= "," & CStr(TestWavelength.Range(bufa + buf * .NumOfWavelength, 1).value)
                        csv &= "," & CStr(PowerA.Range(bufa + buf * .NumOfWavelength, 1).value)
                        csv &= "," & CStr(PowerB.Range(bufa + buf * .NumOfWavelength, 1).value)
                        csv &= "," & CStr(ReferenceA.Range(bufa + buf * .NumOfWavelength, 1).value)
                        csv &= "," & CStr(ReferenceB.Range(bufa + buf * .NumOfWavelength, 1).value)
                        csv &= "," & CStr(ReturnLossA.Range(bufa + buf * .NumOfWavelength, 1).value)
                        csv &= "," & CStr(ReturnLossB.Range(bufa + buf * .NumOfWavelength, 1).value)
                        ' A stamp of 15 or more characters is rearranged by position. For example,
                        ' "abcdefghijklmno" becomes "ef/cd/ab,hijklmno": characters 5-6, 3-4 and
                        ' 1-2 joined by slashes, then characters 8 to 15. A shorter stamp becomes
                        ' a lone comma, which still fills the date and time columns.
                        Dim strTT As String = CStr(TestTime.Range(bufa + buf * .NumOfWavelength, 1).value)
                        If Len(strTT) >= 15 Then
                            strTT = Right(Left(strTT, 6), 2) & "/" & Right(Left(strTT, 4), 2) & "/" & Left(strTT, 2) & "," & Right(Left(strTT, 15), 8)
                        Else
                            strTT = ","
                        End If
                        csv &= "," & strTT
                    Next
                    Print(iLogFile, csv & vbNewLine)

                Next
            End With

            ' The file is closed before SaveAuthenticFile so that the complete contents are on
            ' disk when it reads the file. Finally calls FileClose again afterwards.
            If ThisWorkbook.m_SecureData.bSecureData And ThisWorkbook.m_SecureData.bDataIsSecure Then
                FileClose(iLogFile)
                ThisWorkbook.m_SecureData.SaveAuthenticFile(filename)
            End If


        Catch ex As Exception
            ' Write errors are reported with code 61. Lines already written stay in the file.
            WelsaNix.General.GerrorMessenger(ModNum, 61, ex.Message)
        Finally
            FileClose(iLogFile)
            ' ProgressBar is Nothing only if the failure happened before it was created.
            ProgressBar.Dispose()
        End Try

    End Sub

#End Region

#Region " WriteKITSParameter() "

    ''' <summary>
    ''' With brlg True, WriteLine writes the string in quotes with a line end. With brlg False,
    ''' Print writes it verbatim followed by CRLF. SaveCsvReport passes False, so the block is plain
    ''' text.
    ''' </summary>
    Private Sub OutputRecord(ByVal brlg As Boolean, ByVal iLogFile As Integer, ByVal sStr As String)
        If brlg = True Then
            WriteLine(iLogFile, sStr)
        Else
            Print(iLogFile, sStr & vbCrLf)
        End If
    End Sub

    ' write contents of the cells of the sheets

    Private Sub WriteKITSParameter(ByVal brlg As Boolean, ByVal iLogFile As Integer)

        ' Output is INI-like: a blank record, a [Section] line, then Key=value records. Job detail
        ' values are read from the sheet cells' Value2.
        OutputRecord(brlg, iLogFile, "")
        OutputRecord(brlg, iLogFile, "[Project Data]")
        OutputRecord(brlg, iLogFile, "Job No=" & CStr(JobDetailCells.JobNo.Value2))
        OutputRecord(brlg, iLogFile, "Project=" & CStr(JobDetailCells.Project.Value2))
        OutputRecord(brlg, iLogFile, "Operator 1=" & CStr(JobDetailCells.Operator1.Value2))
        OutputRecord(brlg, iLogFile, "Operator 2=" & CStr(JobDetailCells.Operator2.Value2))
        OutputRecord(brlg, iLogFile, "Date=" & CStr(JobDetailCells.TestDate.Value2))
        OutputRecord(brlg, iLogFile, "Report No=" & CStr(JobDetailCells.ReportNo.Value2))
        OutputRecord(brlg, iLogFile, "Channel/Perm Link=" & CStr(JobDetailCells.ChannLink.Value2))

        OutputRecord(brlg, iLogFile, "")
        OutputRecord(brlg, iLogFile, "[A Terminal]")
        OutputRecord(brlg, iLogFile, "Terminal ID=" & CStr(JobDetailCells.TerminalA1.TerminalName.Value2))
        OutputRecord(brlg, iLogFile, "Source Type=" & CStr(JobDetailCells.TerminalA1.SourceType.Value2))
        OutputRecord(brlg, iLogFile, "Source SN=" & CStr(JobDetailCells.TerminalA1.SourceSN.Value2))
        OutputRecord(brlg, iLogFile, "Meter Type=" & CStr(JobDetailCells.TerminalA1.MeterType.Value2))
        OutputRecord(brlg, iLogFile, "Meter SN=" & CStr(JobDetailCells.TerminalA1.MeterSN.Value2))
        OutputRecord(brlg, iLogFile, "CAL Y/N=" & CStr(JobDetailCells.TerminalA1.CalYN.Value2))

        OutputRecord(brlg, iLogFile, "")
        OutputRecord(brlg, iLogFile, "[B Terminal]")
        OutputRecord(brlg, iLogFile, "Terminal ID=" & CStr(JobDetailCells.TerminalB1.TerminalName.Value2))
        OutputRecord(brlg, iLogFile, "Source Type=" & CStr(JobDetailCells.TerminalB1.SourceType.Value2))
        OutputRecord(brlg, iLogFile, "Source SN=" & CStr(JobDetailCells.TerminalB1.SourceSN.Value2))
        OutputRecord(brlg, iLogFile, "Meter Type=" & CStr(JobDetailCells.TerminalB1.MeterType.Value2))
        OutputRecord(brlg, iLogFile, "Meter SN=" & CStr(JobDetailCells.TerminalB1.MeterSN.Value2))
        OutputRecord(brlg, iLogFile, "CAL Y/N=" & CStr(JobDetailCells.TerminalB1.CalYN.Value2))

        OutputRecord(brlg, iLogFile, "")
        OutputRecord(brlg, iLogFile, "[Formula Data]")
        ' The cable details are appended with &, which converts them to their string form.
        OutputRecord(brlg, iLogFile, "Fiber Count=" & ThisWorkbook.m_CableDetails.FibreCount)
        OutputRecord(brlg, iLogFile, "Fiber ID Start A=" & ThisWorkbook.m_CableDetails.FibreIDStart1)
        OutputRecord(brlg, iLogFile, "Fiber ID Start B=" & ThisWorkbook.m_CableDetails.FibreIDStart2)
        ' The Boolean flag is written as 1 or 0 rather than True or False.
        OutputRecord(brlg, iLogFile, "Fiber ID Consecutive=" & CStr(IIf(ThisWorkbook.m_CableDetails.FibreIDConsecutive, 1, 0)))
        OutputRecord(brlg, iLogFile, "Fiber Type=" & ThisWorkbook.m_CableDetails.FibreType)

        OutputRecord(brlg, iLogFile, "A Connector Type=" & ThisWorkbook.m_CableDetails.ConnectorTypeA)
        OutputRecord(brlg, iLogFile, "B Connector Type=" & ThisWorkbook.m_CableDetails.ConnectorTypeB)
        OutputRecord(brlg, iLogFile, "Reference Cords=" & ThisWorkbook.m_CableDetails.ReferenceCords)

        OutputRecord(brlg, iLogFile, "Fiber Length Parameter=" & ThisWorkbook.m_CableDetails.FibreCableLength)
        OutputRecord(brlg, iLogFile, "Fiber Length Unit=" & General.FibreLengthText(ThisWorkbook.m_CableDetails.KLengthUnit))

        OutputRecord(brlg, iLogFile, "Total Splices=" & ThisWorkbook.m_CableDetails.TotalSplices)
        OutputRecord(brlg, iLogFile, "Number of Connectors=" & ThisWorkbook.m_CableDetails.NumberOfConnectors)
        OutputRecord(brlg, iLogFile, "Number of Devices=" & ThisWorkbook.m_CableDetails.NumberOfDevices)
        OutputRecord(brlg, iLogFile, "Number of Wavelength=" & ThisWorkbook.m_Settings.NumOfWavelength)

        ' Pass/fail limits come from the settings object, while each wavelength value below is
        ' read from the PassFailParas cells.
        With ThisWorkbook.m_Settings

            OutputRecord(brlg, iLogFile, "Pass Fail Formula=" & .PassFail.PassFailFormula)
            OutputRecord(brlg, iLogFile, "Standard Selected=" & .PassFail.iStandardIndex)
            OutputRecord(brlg, iLogFile, "Splice Loss=" & .PassFail.SL)
            OutputRecord(brlg, iLogFile, "Connector Loss=" & .PassFail.CT)
            OutputRecord(brlg, iLogFile, "Connector Loss Other=" & .PassFail.CL)
            OutputRecord(brlg, iLogFile, "Device Loss=" & .PassFail.DL)
            OutputRecord(brlg, iLogFile, "Uncertainty=" & .PassFail.UA)
            Dim iNumWl As Integer
            ' Only the first four wavelengths get an ordinal label. The Exit For at the fifth caps
            ' this block at four wavelength groups, whatever NumOfWavelength holds.
            For iNumWl = 0 To ThisWorkbook.m_Settings.NumOfWavelength - 1
                Dim xWL As String
                Select Case iNumWl
                    Case 0 : xWL = "1st "
                    Case 1 : xWL = "2nd "
                    Case 2 : xWL = "3rd "
                    Case 3 : xWL = "4th "
                    Case Else : Exit For
                End Select

                OutputRecord(brlg, iLogFile, xWL & "Wavelength=" & CStr(PassFailParas(iNumWl).Wavelength.Value2))
                OutputRecord(brlg, iLogFile, xWL & "Fiber Attenuation=" & .PassFail.WL(iNumWl).FA)

                OutputRecord(brlg, iLogFile, xWL & "Max Loss=" & .PassFail.WL(iNumWl).ML)
                OutputRecord(brlg, iLogFile, xWL & "ORL Loss=" & .PassFail.WL(iNumWl).OL)
                OutputRecord(brlg, iLogFile, xWL & "Simple Limit=" & .PassFail.WL(iNumWl).SimpleLimit)
                OutputRecord(brlg, iLogFile, xWL & "ORL Limit=" & .PassFail.WL(iNumWl).SimpleLimitR)

            Next

        End With

        OutputRecord(brlg, iLogFile, "")
        OutputRecord(brlg, iLogFile, "[Implicit Params]")
        OutputRecord(brlg, iLogFile, "Test Directions=" & ThisWorkbook.m_Settings.TestDirections)
        ' Two settings are packed into one number: ConnectedMeter * 10 + RefLocation. For example,
        ' 2 and 1 give 21. The arithmetic binds tighter than &, so the sum is computed before
        ' concatenation.
        OutputRecord(brlg, iLogFile, "Meter Connections=" & ThisWorkbook.m_Settings.ConnectedMeter * 10 + ThisWorkbook.m_Settings.RefLocation)
        OutputRecord(brlg, iLogFile, "Num Char Display=" & ThisWorkbook.m_Settings.NumCharDisplay)
    End Sub

#End Region

End Class
End Namespace
