' Builds Excel formula fragments from cell addresses for pass/fail checks on the live data sheet.
' It also clears sheet sections and the matching settings on command, and saves a report log. The
' formula helpers take one block of rows per fibre, with one row per wavelength, and pick the A
' side, the B side or both from a direction code of 1 to 3. Dispatch first resets the test-time
' highlighting, then clears the parts named by the command. It always finishes with
' RecalcMinMaxLoss.
Imports WelsaNix
Imports WelsaNix.General
Imports System.Enum
Imports LanreLix
Imports WelsaNix.JobData
Imports TaltaDor.HP3582Data
Imports TaltaDor.HP3582Commands
Imports TaltaDor.KI6331Data
Imports TaltaDor.KI6331Commands
Imports Excel = Microsoft.Office.Interop.Excel

Namespace TaltaDor
Partial Public Class LiveDatacells

    'Localization

    Private Function GetLengthComponent___(ByVal iWav As Integer, ByVal iRow As Integer) As String
        ' Returns an empty string when the pass/fail formula is bidirection-dependent or when
        ' building the text throws; the error is reported through GerrorMessenger.
        Dim strRslt As String = ""
        If (m_Settings.PassFail.PassFailFormula <> PassFailFormulaType.pfBiDirectionDependent) _
         Then
            ' The text is the attenuation cell, then the value of f.UnitConvert, then "*(length
            ' cell - FibreLengthPara)". For example, iRow = 2 with 2 wavelengths gives FibreLength
            ' row (2-1)*2+1 = 3, the first wavelength row of fibre 2.
            Dim strUnitConv As String = f.UnitConvert()
            Try
                '*  <0 = Att(1)* con *((iRow*iNumWav+1,1)-FilterRow(FibreLengthPara)) >
                strRslt = PassFailParas(iWav).FiberAttenuation.Address _
                          & strUnitConv & "*(" _
                          & FilterRow((FibreLength.Range(((iRow - 1) * m_Settings.NumOfWavelength) + 1, 1)).Address) _
                          & "-" & FibreLengthPara.Address & ")"
            Catch ex As Exception
                Call GerrorMessenger(ModNum, 69, "Error in (" & iWav & ", " & iRow & ")" & vbCrLf & ex.Message)
            End Try
        End If
        Return strRslt
    End Function

    ''' <summary>
    ''' ORLDir 1 uses ReturnLossA, 2 uses ReturnLossB and 3 uses both; any other value returns "".
    ''' Each term is "cell&lt;&gt;str0" and is preceded by f.xlArgDelim, so a non-empty result
    ''' starts with that separator.
    ''' </summary>
    Private Function ORLCon(ByVal ORLDir As Integer, ByVal str0 As String) As String
        Dim strRslt As String = ""
        Dim strOut As String
        Dim i As Integer
        If ORLDir < 1 Or ORLDir > 3 Then
            ORLCon = strRslt
            Exit Function
        End If
        strOut = ""
        ' With 2 wavelengths and ORLDir = 3, four terms come out in the order A1, B1, A2, B2. With
        ' zero wavelengths the result is "".
        For i = 0 To (m_Settings.NumOfWavelength - 1)
            If (ORLDir = 1) Or (ORLDir = 3) Then
                strOut = strOut & f.xlArgDelim & FilterRow((ReturnLossA.Range(1 + i, 1)).address) & "<>" & str0
            End If
            If (ORLDir = 2) Or (ORLDir = 3) Then
                strOut = strOut & f.xlArgDelim & FilterRow((ReturnLossB.Range(1 + i, 1)).address) & "<>" & str0
            End If
        Next
        strRslt = strOut
        ORLCon = strRslt
    End Function

    ''' <summary>
    ''' Same direction rules and term order as ORLCon. Each term compares a return-loss cell with
    ''' "&gt;=" against the first cell of that wavelength's ORL formula range.
    ''' </summary>
    Private Function ORLChk(ByVal ORLDir As Integer) As String
        Dim strRslt As String = ""
        Dim strRight As String
        Dim strOut As String
        Dim i As Integer
        If ORLDir < 1 Or ORLDir > 3 Then
            ORLChk = strRslt
            Exit Function
        End If
        strOut = ""
        For i = 0 To (m_Settings.NumOfWavelength - 1)
            ' Only the first cell of the ORL formula range is used, so a multi-cell range still
            ' yields a single reference.
            strRight = FirstCellAddress(PassFailParas(i).ORLFormula.Address)
            If (ORLDir = 1) Or (ORLDir = 3) Then
                strOut = strOut & f.xlArgDelim & FilterRow((ReturnLossA.Range(1 + i, 1)).address) & ">=" & strRight
            End If
            If (ORLDir = 2) Or (ORLDir = 3) Then
                strOut = strOut & f.xlArgDelim & FilterRow((ReturnLossB.Range(1 + i, 1)).address) & ">=" & strRight
            End If
        Next
        strRslt = strOut
        ORLChk = strRslt
    End Function

    ''' <summary>
    ''' In a CHErrTest channel/link test, the term wraps the max-loss cell and the first cell of the
    ''' wavelength's max-loss formula as two arguments to f(5). Otherwise it is just the max-loss
    ''' cell address.
    ''' </summary>
    Private Function LinkLimit(ByVal i As Integer) As String
        Dim strRslt As String = ""
        Dim strOut As String = ""
        If m_Settings.PassFail.ChanLinkTest = LossTestType.CHErrTest _
        Then
            strOut = f(5) _
                     & "(" _
                     & FilterRow(FibreMaxLoss.Range(1 + i, ).Address) _
                     & f.xlArgDelim _
                     & FirstCellAddress(PassFailParas(i).MaxLossFormula.Address) _
                     & ")"
        Else
            strOut = FilterRow(FibreMaxLoss.Range(1 + i, ).Address)
        End If
        strRslt = strOut
        Return strRslt
    End Function

    ''' <summary>
    ''' Works on current cell values rather than addresses, so the result reflects the sheet at call
    ''' time. The row passed to FibreMaxLoss.Range is iRow + i.
    ''' </summary>
    Private Function LinkLimitValue(ByVal iRow As Integer, ByVal i As Integer) As String
        Dim strRslt As String = ""
        If m_Settings.PassFail.ChanLinkTest = LossTestType.CHErrTest _
        Then
            Dim str1 As String = FibreMaxLoss.Range(iRow + i).Value
            Dim str2 As String = FirstCellAddress(PassFailParas(i).MaxLossFormula.Address)
            ' The formula address is resolved through KitsApplication to read its present value.
            str2 = CStr(KitsApplication.Range(str2).Value)
            ' The smaller number is taken when both values are numeric, for example "3.2" and
            ' "2.5" give "2.5". If only one is numeric, that one is returned; if neither is, the
            ' result is "".
            If IsNumeric(str1) And IsNumeric(str2) _
            Then
                strRslt = Math.Min(CDbl(str1), CDbl(str2))
            ElseIf IsNumeric(str1) _
            Then
                strRslt = str1
            ElseIf IsNumeric(str2) _
            Then
                strRslt = str2
            Else
                strRslt = ""
            End If
        Else
            strRslt = FibreMaxLoss.Range(iRow + i).Value
        End If
        Return strRslt
    End Function

    ''' <summary>
    ''' Same direction rules and term order as ORLCon. Each term is the return-loss cell minus the
    ''' wavelength's ORL limit cell, giving the margin against the limit.
    ''' </summary>
    Private Function ORLLimit(ByVal ORLDir As Integer) As String
        Dim strRslt As String = ""
        Dim strRight As String
        Dim strOut As String
        Dim i As Integer
        If ORLDir < 1 Or ORLDir > 3 Then
            ORLLimit = strRslt
            Exit Function
        End If
        strOut = ""
        For i = 0 To (m_Settings.NumOfWavelength - 1)
            strRight = FirstCellAddress(PassFailParas(i).ORLFormula.Address)
            If (ORLDir = 1) Or (ORLDir = 3) Then
                strOut = strOut & f.xlArgDelim & FilterRow((ReturnLossA.Range(1 + i, 1)).address) & "-" & strRight
            End If
            If (ORLDir = 2) Or (ORLDir = 3) Then
                strOut = strOut & f.xlArgDelim & FilterRow((ReturnLossB.Range(1 + i, 1)).address) & "-" & strRight
            End If
        Next
        strRslt = strOut
        ORLLimit = strRslt
    End Function

    ''' <summary>
    ''' Clearing project data alone leaves the test highlighting untouched. Every other command
    ''' first strips comments and colour from the test-time cells, one row per wavelength per fibre.
    ''' </summary>
    Public Sub Dispatch(ByVal iCmd As LDcmd)
        'Reset colors
        If iCmd <> LDcmd.ProjData _
        Then
            Dim TestRng As Excel.Range
            Try
                For i As Integer = 1 To m_Settings.NumOfWavelength * m_CableDetails.FibreCount
                    TestRng = TestTime.Range(i, 1)
                    If Not TestRng.Comment Is Nothing Then TestRng.Comment.Delete()
                    TestRng.Interior.ColorIndex = ColorKITSOutput
                Next i
                LinkLossAtoB.Range.Font.ColorIndex = Excel.Constants.xlAutomatic
                LinkLossBtoA.Range.Font.ColorIndex = Excel.Constants.xlAutomatic
                LinkLossAverage.Range.Font.ColorIndex = Excel.Constants.xlAutomatic
            Catch ex As NullReferenceException
                Call GerrorMessenger(ModNum, 23, ex.Message)
            End Try
        End If

        ' Command values not listed here clear nothing beyond the colour reset.
        Select Case iCmd
            Case LDcmd.AllData
                Call ClearProjData()
                Call ClearTestData()
                Call ClearFibreDetails()
            Case LDcmd.ProjData
                Call ClearProjData()
            Case LDcmd.TestData
                Call ClearTestData()
            ' Clears the B-end readings, plus the reference on the terminal named by RefLocation.
            ' Both the sheet cell and the m_Settings copy of each serial number are blanked so
            ' they stay in step.
            Case LDcmd.AtoBData
                Try
                    MemLocationB.Range.ClearContents()
                    ID_TagB.Range.ClearContents()
                    PowerB.Range.ClearContents()
                    PowerB.Range.ClearComments()
                    If m_Settings.RefLocation = TerminalLocation.trmB Then
                        ReferenceB.Range.ClearContents()
                        ReferenceB.Range.ClearComments()
                    Else
                        ReferenceA.Range.ClearContents()
                        ReferenceA.Range.ClearComments()
                    End If
                    ReturnLossB.Range.ClearContents()
                    ReturnLossB.Range.ClearComments()
                    ' The whole TestTime range is cleared, not just B-side rows.
                    TestTime.Range.ClearContents()

                    JobDetailCells.TerminalB1.MeterSN.Value = ""
                    m_Settings.TerminalB.MeterSN = ""
                    If m_Settings.RefLocation = TerminalLocation.trmB Then
                        m_Settings.TerminalB.SourceSN = ""
                        JobDetailCells.TerminalB1.SourceSN.Value = ""
                    Else
                        m_Settings.TerminalA.SourceSN = ""
                        JobDetailCells.TerminalA1.SourceSN.Value = ""
                    End If
                Catch ex As NullReferenceException
                    GerrorMessenger(ModNum, 24, ex.Message)
                End Try
            ' Mirrors the A-to-B case for the A-end readings, but the reference cleared is the one
            ' on the terminal not named by RefLocation: ReferenceA when RefLocation is trmB,
            ' otherwise ReferenceB.
            Case LDcmd.BtoAData
                Try
                    MemLocationA.Range.ClearContents()
                    ID_TagA.Range.ClearContents()
                    PowerA.Range.ClearContents()
                    PowerA.Range.ClearComments()
                    If m_Settings.RefLocation = TerminalLocation.trmB _
                    Then
                        ReferenceA.Range.ClearContents()
                        ReferenceA.Range.ClearComments()
                    Else
                        ReferenceB.Range.ClearContents()
                        ReferenceB.Range.ClearComments()
                    End If
                    ReturnLossA.Range.ClearContents()
                    ReturnLossA.Range.ClearComments()
                    TestTime.Range.ClearContents()

                    m_Settings.TerminalA.MeterSN = ""
                    JobDetailCells.TerminalA1.MeterSN.Value = ""
                    If m_Settings.RefLocation = TerminalLocation.trmB _
                    Then
                        m_Settings.TerminalA.SourceSN = ""
                        JobDetailCells.TerminalA1.SourceSN.Value = ""
                    Else
                        m_Settings.TerminalB.SourceSN = ""
                        JobDetailCells.TerminalB1.SourceSN.Value = ""
                    End If
                Catch ex As NullReferenceException
                    GerrorMessenger(ModNum, 25, ex.Message)
                End Try
        End Select

        ' Runs after every command, including ProjData, so the min/max loss figures match whatever
        ' was just cleared.
        Call RecalcMinMaxLoss()
    End Sub

    Private Sub ClearProjData()
        ' Unlike Dispatch, any exception type is caught and reported here.
        Try
            JobDetailCells.JobNo.Value = ""
            JobDetailCells.Project.Value = ""
            JobDetailCells.Operator1.Value = ""
            JobDetailCells.Operator2.Value = ""
            JobDetailCells.ChannLink.Value = ""
            JobDetailCells.TerminalA1.SourceType.Value = ""
            JobDetailCells.TerminalA1.MeterType.Value = ""
            JobDetailCells.TerminalA1.CalYN.Value = ""

            JobDetailCells.TerminalB1.SourceType.Value = ""
            JobDetailCells.TerminalB1.MeterType.Value = ""
            JobDetailCells.TerminalB1.CalYN.Value = ""
        Catch ex As Exception
            GerrorMessenger(ModNum, 26, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Save View to file
    ''' </summary>
    Sub SaveReport(ByVal iFormat As Integer)
        Dim iSRptFile As Integer

        ' GetSaveAsFilename returns Boolean False when the dialog is cancelled and the chosen path
        ' otherwise, hence the Object type.
        Dim vv As Object = Nothing
        Dim LFileName As String
        ' The default name uses today's date, for example Report-20240131 for 31 January 2024.
        LFileName = "Report-" & Microsoft.VisualBasic.Strings.Format(Today, "yyyyMMdd")
        ' Only the RLG format has any effect; any other value returns without asking or writing.
        If iFormat = IOFormat.RLG Then
            Do
                vv = KitsApplication.GetSaveAsFilename(LFileName, " (*.rlg),*.rlg", 0)
                If VarType(vv) = vbBoolean Then
                    If Not CBool(vv) Then
                        Return
                    End If
                End If
                LFileName = CStr(vv)
                ' A path that does not exist exits at once. For an existing file, answering Yes
                ' ends the loop and keeps that name, and No reopens the dialog.
                If Dir(LFileName) = "" Then
                    Exit Do
                End If
            Loop Until MsgBox("File " & LFileName & " exists." & vbCrLf & vbCrLf & "Do you want to overwrite?", vbYesNo) = vbYes
        End If
        If iFormat = IOFormat.RLG Then
            Try
                ' FreeFile supplies an unused file number. OpenMode.Output truncates an existing
                ' file, which the overwrite prompt has already confirmed.
                iSRptFile = FreeFile()
                FileOpen(iSRptFile, LFileName, OpenMode.Output, OpenAccess.Write)
            Catch ex As Exception
                GerrorMessenger(ModNum, 27, ex.Message & vbLf & vbLf & LFileName & ": " & m_LDctlToolbar.GetString("LiveDataMsg7.Text"))
                Return
            End Try

            ' SaveReportLog is only reached when the open succeeded; a failed open reports the
            ' error with the toolbar's message text and returns.
            Call SaveReportLog(iSRptFile)
        End If
    End Sub

End Class
End Namespace
