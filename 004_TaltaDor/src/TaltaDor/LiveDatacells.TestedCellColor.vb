' Recolours the fonts of one group of live data cells, one row per wavelength, after a row is
' tested. It first resets every range in the group to automatic colour. When a pass/fail range
' exists and reports the group as failed, it marks link-loss cells above the link limit and
' return-loss cells below their limit in the failure colour. Under an IEC standard not marked OLD,
' it also marks power/reference pairs whose difference exceeds the uncertainty criterion in the
' gainer colour. Each stage has its own Try block, so an exception in one does not skip the later
' ones.
Imports LanreLix
Imports WelsaNix.General
Namespace TaltaDor
    Partial Public Class LiveDatacells


        ''' <summary>
        ''' Any row inside a wavelength group selects the whole group, because eRow is reduced to
        ''' the group's first row.
        ''' </summary>
        Public Sub TestedCellColor(ByVal eRow As Integer)
            System.Windows.Forms.Application.DoEvents()
            Dim CellAddress As String, i As Integer
            'Test Link Loss and Link Uncertainty
            Dim MatchRow As Integer = (eRow - m_DataRow) \ ThisWorkbook.m_Settings.NumOfWavelength
            ' Rounds down to the start of the group and converts to a 1-based offset within the
            ' ranges; e.g. with two wavelengths and eRow = m_DataRow + 5, 5 \ 2 = 2, so MatchRow =
            ' 2 * 2 + 1 = 5, covering rows 5 and 6.
            MatchRow = MatchRow * ThisWorkbook.m_Settings.NumOfWavelength + 1
            ' The reset runs before the PassFailTest check, so old colours are cleared even when
            ' there is no pass/fail range; an error silently stops the reset for the remaining
            ' rows.
            Try
                For i = 0 To ThisWorkbook.m_Settings.NumOfWavelength - 1
                    LinkLossAtoB.Range(MatchRow + i, 1).font.ColorIndex = Microsoft.Office.Interop.Excel.Constants.xlAutomatic
                    LinkLossBtoA.Range(MatchRow + i, 1).font.ColorIndex = Microsoft.Office.Interop.Excel.Constants.xlAutomatic
                    LinkLossAverage.Range(MatchRow + i, 1).font.ColorIndex = Microsoft.Office.Interop.Excel.Constants.xlAutomatic
                    ReturnLossA.Range(MatchRow + i, 1).font.ColorIndex = Microsoft.Office.Interop.Excel.Constants.xlAutomatic
                    ReturnLossB.Range(MatchRow + i, 1).font.ColorIndex = Microsoft.Office.Interop.Excel.Constants.xlAutomatic
                    PowerB.Range(MatchRow + i, 1).font.ColorIndex = Microsoft.Office.Interop.Excel.Constants.xlAutomatic
                    ReferenceA.Range(MatchRow + i, 1).font.ColorIndex = Microsoft.Office.Interop.Excel.Constants.xlAutomatic
                    PowerA.Range(MatchRow + i, 1).font.ColorIndex = Microsoft.Office.Interop.Excel.Constants.xlAutomatic
                    ReferenceB.Range(MatchRow + i, 1).font.ColorIndex = Microsoft.Office.Interop.Excel.Constants.xlAutomatic
                Next
            Catch ex As Exception
                'ignore DBNull exceptions
            End Try


            If IsNothing(PassFailTest) Then Exit Sub
            Try
                ' Only the group's first row holds the verdict, compared with the localised FAIL
                ' text; a passing group keeps the automatic colours.
                If CStr(PassFailTest.Range(MatchRow, 1).Value) = KITSMsg.GetString("xlFAIL.Text") Then
                    Dim Limit As String
                    For i = 0 To ThisWorkbook.m_Settings.NumOfWavelength - 1
                        ' This wavelength's return-loss limit is the first cell of its ORL formula
                        ' range, read below through KitsApplication.
                        CellAddress = FirstCellAddress(PassFailParas(i).ORLFormula.Address())
                        ' The three link-loss columns share one limit per wavelength and fail when
                        ' above it, while return loss fails when below its limit.
                        Limit = LinkLimitValue(MatchRow, i)
                        If (LinkLossAtoB.Range(MatchRow + i, 1).value > Limit) Then
                            LinkLossAtoB.Range(MatchRow + i, 1).font.ColorIndex = LDTestFailColor
                        End If
                        If (LinkLossBtoA.Range(MatchRow + i, 1).value > Limit) Then
                            LinkLossBtoA.Range(MatchRow + i, 1).font.ColorIndex = LDTestFailColor
                        End If
                        If (LinkLossAverage.Range(MatchRow + i, 1).value > Limit) Then
                            LinkLossAverage.Range(MatchRow + i, 1).font.ColorIndex = LDTestFailColor
                        End If
                        If ReturnLossA.Range(MatchRow + i, 1).value < KitsApplication.Range(CellAddress).Value Then
                            ReturnLossA.Range(MatchRow + i, 1).font.ColorIndex = LDTestFailColor
                        End If
                        If ReturnLossB.Range(MatchRow + i, 1).value < KitsApplication.Range(CellAddress).Value Then
                            ReturnLossB.Range(MatchRow + i, 1).font.ColorIndex = LDTestFailColor
                        End If
                    Next
                End If
            Catch ex As Exception
                ' Reported with code 42; the uncertainty check below still runs.
                GerrorMessenger(ModNum, 42, ex.Message)
            End Try

            Try
                ' The gainer check applies only when the standard cell's text contains IEC and
                ' does not contain OLD.
                If InStr(m_LDSheet.Range(conStandard).Value, "IEC") > 0 And InStr(m_LDSheet.Range(conStandard).Value, "OLD") <= 0 Then
                    Dim UncertaintyCriterion As Double
                    For i = 0 To ThisWorkbook.m_Settings.NumOfWavelength - 1
                        UncertaintyCriterion = PassFailParas(i).Uncertainty.Value
                        ' Non-numeric cells, such as blanks, skip the pair; e.g. PowerB -10.0
                        ' minus ReferenceA -10.5 gives 0.5, which exceeds a criterion of 0.3, so
                        ' both cells take the gainer colour.
                        If IsNumeric(PowerB.Range(MatchRow + i, 1).Value) And IsNumeric(ReferenceA.Range(MatchRow + i, 1).Value) Then
                            If CDbl(PowerB.Range(MatchRow + i, 1).Value) - CDbl(ReferenceA.Range(MatchRow + i, 1).Value) > UncertaintyCriterion Then
                                PowerB.Range(MatchRow + i, 1).font.ColorIndex = LDTestGainerColor
                                ReferenceA.Range(MatchRow + i, 1).font.ColorIndex = LDTestGainerColor
                            End If
                        End If
                        ' Same test in the other direction, pairing PowerA with ReferenceB.
                        If IsNumeric(PowerA.Range(MatchRow + i, 1).Value) And IsNumeric(ReferenceB.Range(MatchRow + i, 1).Value) Then
                            If CDbl(PowerA.Range(MatchRow + i, 1).Value) - CDbl(ReferenceB.Range(MatchRow + i, 1).Value) > UncertaintyCriterion Then
                                PowerA.Range(MatchRow + i, 1).font.ColorIndex = LDTestGainerColor
                                ReferenceB.Range(MatchRow + i, 1).font.ColorIndex = LDTestGainerColor
                            End If
                        End If
                    Next
                End If
            Catch ex As Exception
                ' Reported with code 92, distinct from the limit check's code.
                GerrorMessenger(ModNum, 92, ex.Message)
            End Try
        End Sub

    End Class
End Namespace
