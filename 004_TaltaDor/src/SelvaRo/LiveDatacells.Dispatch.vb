' Builds pieces of Excel formula text from the per-wavelength return-loss cells and the pass/fail
' limit cells, and carries out the live-data clear commands and the report export. ORLCon, ORLChk
' and ORLLimit share one pattern: they walk the wavelengths and emit one delimiter-prefixed entry
' for ReturnLossA, for ReturnLossB, or for both, depending on a direction code of 1, 2 or 3.
' LinkLimit returns limit cell addresses for use in formulas, while LinkLimitValue reads the
' values in those cells. Dispatch first resets fail highlighting, then clears project or test
' ranges by command, and always finishes with RecalcMinMaxLoss. SaveReport asks for an .rlg path
' and hands the opened file number to SaveReportLog.
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Core
Imports Microsoft.Vbe.Interop
Imports LanreLix2003.DrvNet
Imports LorraTra

Namespace SelvaRo
Partial Public Class LiveDatacells

    ''' <summary>
    ''' Produces "&lt;cell&gt;&lt;&gt;str0" comparisons, one per wavelength and selected side,
    ''' ordered per wavelength with A before B. Every entry starts with the argument delimiter, so
    ''' the result can be appended directly after a leading argument. For example, 2 wavelengths
    ''' with direction 3 give four entries: A row 1, B row 1, A row 2, B row 2. Any direction
    ''' outside 1 to 3, or zero wavelengths, yields "".
    ''' </summary>
    Private Function ORLCon(ByVal ORLDir As Integer, ByVal str0 As String) As String
        Dim i As Integer
        Dim Result As String = ""
        If ORLDir >= 1 And ORLDir <= 3 Then
            Dim Cond As String = ""
            ' Wavelength i maps to row i+1, first column, of each return-loss range.
            For i = 0 To ThisWorkbook.m_Settings.NumOfWavelength - 1
                If ORLDir = 1 Or ORLDir = 3 Then
                    Cond = Cond + ThisWorkbook.f.xlArgDelim + General.FilterRow(ReturnLossA.Range(1 + i, 1).address) + "<>" + str0
                End If
                If ORLDir = 2 Or ORLDir = 3 Then
                    Cond = Cond + ThisWorkbook.f.xlArgDelim + General.FilterRow(ReturnLossB.Range(1 + i, 1).address) + "<>" + str0
                End If
            Next
            Result = Cond
        End If
        Return Result
    End Function

    ''' <summary>
    ''' Has the same shape as ORLCon, but each entry tests that a return-loss cell is at least the
    ''' ORL limit cell for the same wavelength.
    ''' </summary>
    Private Function ORLChk(ByVal ORLDir As Integer) As String
        Dim i As Integer
        Dim Result As String = ""
        If ORLDir >= 1 And ORLDir <= 3 Then
            Dim Cond As String = ""
            Dim LimitCell As String
            For i = 0 To ThisWorkbook.m_Settings.NumOfWavelength - 1
                ' Only the first cell of the ORL formula range is used, and the same limit serves
                ' both the A and B entries for this wavelength.
                LimitCell = General.FirstCellAddress(PassFailParas(i).ORLFormula.Address(, , Excel.XlReferenceStyle.xlA1))
                If ORLDir = 1 Or ORLDir = 3 Then
                    Cond = Cond + ThisWorkbook.f.xlArgDelim + General.FilterRow(ReturnLossA.Range(1 + i, 1).address) + ">=" + LimitCell
                End If
                If ORLDir = 2 Or ORLDir = 3 Then
                    Cond = Cond + ThisWorkbook.f.xlArgDelim + General.FilterRow(ReturnLossB.Range(1 + i, 1).address) + ">=" + LimitCell
                End If
            Next
            Result = Cond
        End If
        Return Result
    End Function

    ''' <summary>
    ''' Returns formula text rather than a value. When ChanLinkTest is Both, the limit and max-loss
    ''' cell addresses become the two arguments of the function name held at ThisWorkbook.f(5).
    ''' Otherwise only the limit cell address is returned.
    ''' </summary>
    Private Function LinkLimit(ByVal i As Integer) As String
        Dim Limit As String = ""
        If ThisWorkbook.m_Settings.PassFail.ChanLinkTest = LossTestType.Both Then
            Limit = ThisWorkbook.f(5) + "(" + General.FirstCellAddress(PassFailParas(i).LimitFormula.Address(, , Excel.XlReferenceStyle.xlA1)) + ThisWorkbook.f.xlArgDelim + General.FirstCellAddress(PassFailParas(i).MaxLossFormula.Address(, , Excel.XlReferenceStyle.xlA1)) + ")"
        Else
            Limit = General.FirstCellAddress(PassFailParas(i).LimitFormula.Address(, , Excel.XlReferenceStyle.xlA1))
        End If
        Return Limit
    End Function

    ''' <summary>
    ''' Reads the actual cell values, unlike LinkLimit. For Both, it returns the smaller value when
    ''' both cells are numeric, the numeric one when only one is, and "" when neither is. For
    ''' example, a limit of 2.5 and a max loss of 1.8 give "1.8", and an empty limit with a max loss
    ''' of 1.8 also gives "1.8".
    ''' </summary>
    Private Function LinkLimitValue(ByVal i As Integer) As String
        Dim Result As String = ""
        Dim LimitStr As String
        If ThisWorkbook.m_Settings.PassFail.ChanLinkTest = LossTestType.Both Then
            LimitStr = General.FirstCellAddress(PassFailParas(i).LimitFormula.Address(, , Excel.XlReferenceStyle.xlA1))
            ' An empty cell converts to an empty string, which IsNumeric rejects.
            LimitStr = CStr(General.KitsApplication.Range(LimitStr).Value)
            Dim MaxLossStr As String = General.FirstCellAddress(PassFailParas(i).MaxLossFormula.Address(, , Excel.XlReferenceStyle.xlA1))
            MaxLossStr = CStr(General.KitsApplication.Range(MaxLossStr).Value)
            If IsNumeric(LimitStr) And IsNumeric(MaxLossStr) Then
                Result = CStr(Math.Min(CDbl(LimitStr), CDbl(MaxLossStr)))
            ElseIf IsNumeric(LimitStr) Then
                Result = LimitStr
            ElseIf IsNumeric(MaxLossStr) Then
                Result = MaxLossStr
            Else
                Result = ""
            End If
        Else
            ' Outside Both, the limit cell's text is returned without any numeric check.
            LimitStr = General.FirstCellAddress(PassFailParas(i).LimitFormula.Address(, , Excel.XlReferenceStyle.xlA1))
            Result = CStr(General.KitsApplication.Range(LimitStr).Value)
        End If
        Return Result
    End Function

    ''' <summary>
    ''' Has the same shape as ORLCon, but each entry is "&lt;cell&gt;-&lt;limit&gt;", the difference
    ''' between a return-loss reading and its wavelength's ORL limit.
    ''' </summary>
    Private Function ORLLimit(ByVal ORLDir As Integer) As String
        Dim i As Integer
        Dim Result As String = ""
        If ORLDir >= 1 And ORLDir <= 3 Then
            Dim Cond As String = ""
            Dim LimitCell As String
            For i = 0 To ThisWorkbook.m_Settings.NumOfWavelength - 1
                LimitCell = General.FirstCellAddress(PassFailParas(i).ORLFormula.Address(, , Excel.XlReferenceStyle.xlA1))
                If ORLDir = 1 Or ORLDir = 3 Then
                    Cond = Cond + ThisWorkbook.f.xlArgDelim + General.FilterRow(ReturnLossA.Range(1 + i, 1).address) + "-" + LimitCell
                End If
                If ORLDir = 2 Or ORLDir = 3 Then
                    Cond = Cond + ThisWorkbook.f.xlArgDelim + General.FilterRow(ReturnLossB.Range(1 + i, 1).address) + "-" + LimitCell
                End If
            Next
            Result = Cond
        End If
        Return Result
    End Function

#Region "Live Data Command"
    ''' <summary>
    ''' Every command except ProjData first clears the highlighting left on the test-time cells and
    ''' resets the link-loss font colours. Then only the ranges selected by the command are cleared.
    ''' </summary>
    Public Sub Dispatch(ByVal iCmd As LDcmd)
        Dim KITSOutputRange As Excel.Range

        If iCmd <> LDcmd.ProjData Then
            Try
                Dim i As Integer
                ' Covers one row per wavelength per fibre, so 2 wavelengths and 12 fibres reset
                ' rows 1 to 24.
                For i = 1 To ThisWorkbook.m_Settings.NumOfWavelength * ThisWorkbook.m_CableDetails.FibreCount ' Clear the fail cell background colour and cell Comment attached
                    KITSOutputRange = TestTime.Range.Item(i, 1)
                    If Not KITSOutputRange.Comment Is Nothing Then
                        KITSOutputRange.Comment.Delete()
                    End If
                    KITSOutputRange.Interior.ColorIndex = ColorKITSOutput
                Next

                LinkLossAtoB.Range.Font.ColorIndex = Excel.Constants.xlAutomatic
                LinkLossBtoA.Range.Font.ColorIndex = Excel.Constants.xlAutomatic
                LinkLossAverage.Range.Font.ColorIndex = Excel.Constants.xlAutomatic
            Catch nErr As NullReferenceException
                LorraTra.General.GerrorMessenger(ModNum, 23, nErr.Message)
            End Try
        End If

        Select Case iCmd
            Case LDcmd.AllData
                ' AllData clears project data first, then test data.
                Call ClearProjData()
                Call ClearTestData()
            Case LDcmd.ProjData
                Call ClearProjData()
            Case LDcmd.TestData
                Call ClearTestData()
            Case LDcmd.AtoBData
                Try
                    ' TestTime is cleared in both the A-to-B and B-to-A cases, so clearing one
                    ' direction also removes the times recorded for the other.
                    PowerA.Range.ClearContents() 'Clear Test Data
                    ReferenceA.Range.ClearContents()
                    ReturnLossA.Range.ClearContents()
                    PowerA.Range.ClearComments()
                    ReferenceA.Range.ClearComments()
                    ReturnLossA.Range.ClearComments()
                    TestTime.Range.ClearContents()
                Catch nErr As NullReferenceException
                    LorraTra.General.GerrorMessenger(ModNum, 24, nErr.Message)
                End Try
            Case LDcmd.BtoAData
                Try
                    PowerB.Range.ClearContents() 'Clear Test Data
                    ReferenceB.Range.ClearContents()
                    ReturnLossB.Range.ClearContents()
                    PowerB.Range.ClearComments()
                    ReferenceB.Range.ClearComments()
                    ReturnLossB.Range.ClearComments()
                    TestTime.Range.ClearContents()
                Catch nErr As NullReferenceException
                    LorraTra.General.GerrorMessenger(ModNum, 25, nErr.Message)
                End Try
        End Select

        ' Runs for every command, including ProjData and any value no case matches.
        Call RecalcMinMaxLoss()

    End Sub

    ''' <summary>
    ''' Blanks each job field both in JobDetailInfo and in its sheet cell, keeping the two in step.
    ''' The first exception stops the sequence and is reported with code 26, so later fields keep
    ''' their old values.
    ''' </summary>
    Private Sub ClearProjData()
        ' This variable is the one the Catch clause below assigns.
        Dim xError As Exception
        Try
            ThisWorkbook.JobDetailInfo.JobNo = "" ' Clear the job data in the sheet cells and JobDetailInfo
            JobDetailCells.JobNo.Value = ""
            ThisWorkbook.JobDetailInfo.Project = ""
            JobDetailCells.Project.Value = ""
            ThisWorkbook.JobDetailInfo.Subject = ""
            JobDetailCells.Subject.Value = ""
            ThisWorkbook.JobDetailInfo.Stage = ""
            JobDetailCells.Stage.Value = ""
            ThisWorkbook.JobDetailInfo.Section = ""
            JobDetailCells.Section.Value = ""
            ThisWorkbook.JobDetailInfo.Duct = ""
            JobDetailCells.Duct.Value = ""
            ThisWorkbook.JobDetailInfo.ChannLink = ""
            JobDetailCells.ChannLink.Value = ""
            ThisWorkbook.JobDetailInfo.CircuitID = ""
            JobDetailCells.CircuitID.Value = ""
            ThisWorkbook.JobDetailInfo.Cable = ""
            JobDetailCells.Cable.Value = ""
            ThisWorkbook.JobDetailInfo.DrawingNo = ""
            JobDetailCells.DrawingNo.Value = ""
            ThisWorkbook.JobDetailInfo.Route = ""
            JobDetailCells.Route.Value = ""
            ThisWorkbook.JobDetailInfo.Sheath = ""
            JobDetailCells.Sheath.Value = ""
            ThisWorkbook.JobDetailInfo.Other = ""
            JobDetailCells.Other.Value = ""
            ThisWorkbook.JobDetailInfo.AddressA = ""
            JobDetailCells.AddressA.Value = ""
            ThisWorkbook.JobDetailInfo.AddressB = ""
            JobDetailCells.AddressB.Value = ""
            ThisWorkbook.JobDetailInfo.TerminalA.SheathID = ""
            JobDetailCells.TerminalA.SheathID.Value = ""
            ThisWorkbook.JobDetailInfo.TerminalA.SourceType = ""
            JobDetailCells.TerminalA.SourceType.Value = ""
            ThisWorkbook.JobDetailInfo.TerminalA.SourceSN = ""
            JobDetailCells.TerminalA.SourceSN.Value = ""
            ThisWorkbook.JobDetailInfo.TerminalA.MeterType = ""
            JobDetailCells.TerminalA.MeterType.Value = ""
            ThisWorkbook.JobDetailInfo.TerminalA.CalYN = ""
            JobDetailCells.TerminalA.CalYN.Value = ""
            ThisWorkbook.JobDetailInfo.TerminalA.OperatorName = ""
            JobDetailCells.TerminalA.OperatorName.Value = ""

            ' The B-terminal fields mirror the A-terminal ones.
            ThisWorkbook.JobDetailInfo.TerminalB.SheathID = ""
            JobDetailCells.TerminalB.SheathID.Value = ""
            ThisWorkbook.JobDetailInfo.TerminalB.SourceType = ""
            JobDetailCells.TerminalB.SourceType.Value = ""
            ThisWorkbook.JobDetailInfo.TerminalB.SourceSN = ""
            JobDetailCells.TerminalB.SourceSN.Value = ""
            ThisWorkbook.JobDetailInfo.TerminalB.MeterType = ""
            JobDetailCells.TerminalB.MeterType.Value = ""
            ThisWorkbook.JobDetailInfo.TerminalB.CalYN = ""
            JobDetailCells.TerminalB.CalYN.Value = ""
            ThisWorkbook.JobDetailInfo.TerminalB.OperatorName = ""
            JobDetailCells.TerminalB.OperatorName.Value = ""
        Catch xError
            LorraTra.General.GerrorMessenger(ModNum, 26, xError.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Only format 24 (.rlg) writes anything. For other values no dialog is shown and the sub ends
    ''' without opening a file.
    ''' </summary>
    Public Sub SaveReport(ByVal iFormat As Integer)
        Dim TestNum As Integer
        Dim TestName As String = ""
        Dim fileout_path As Object = Nothing

        ' The default name is "Report-" followed by today's date as yyyyMMdd.
        TestName = "Report-" + Format(Today, "yyyyMMdd")

        Select Case iFormat
            Case 24 ' Export to *.rlg
                fileout_path = General.KitsApplication.GetSaveAsFilename(TestName, " (*.rlg),*.rlg", 0)

        End Select
        ' GetSaveAsFilename returns Boolean False when the dialog is cancelled and the chosen path
        ' string otherwise.
        If VarType(fileout_path) = vbBoolean Then ' Handle the dialog return value
            If Not CBool(fileout_path) Then Exit Sub
        End If
        TestName = fileout_path
        If iFormat = 24 Then
            Try
                ' FreeFile picks an unused file number, and Output mode truncates any existing
                ' file at the path. If opening fails, code 27 is reported together with the path
                ' and a localized message, and nothing is written.
                TestNum = FreeFile()
                FileOpen(TestNum, TestName, OpenMode.Output, OpenAccess.Write)
            Catch xError As Exception
                LorraTra.General.GerrorMessenger(ModNum, 27, xError.Message + vbLf + vbLf + TestName + ": " + m_LDctlToolbar.GetString("LiveDataMsg7.Text"))
                Exit Sub
            End Try
            SaveReportLog(TestNum)
        End If
    End Sub
#End Region

End Class
End Namespace
