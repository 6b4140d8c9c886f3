' Builds and writes the worksheet formulas behind the live-data cells. These are the
' per-wavelength link-loss cells computed from reference and power readings, one verdict formula
' merged down the PassFailTest rows with a helper formula in FormulaPart, and merged
' insertion-loss and ORL margin cells. The units digit of TestDirections picks which loss columns
' take part, and the tens digit is passed to ORLCon, ORLChk and ORLLimit. Order matters: link-loss
' cells are written first, UpdateFibreMaxLoss runs next, then the verdict, then the margins that
' compare against the verdict text. Each stage has its own Try block, so a failure is reported
' with its stage number and later stages still run.
Imports WelsaNix
Imports WelsaNix.General
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel
Imports Microsoft.Office.Core

Namespace TaltaDor
Partial Public Class LiveDatacells
    ''' <summary>
    ''' With bInit True every formula is rebuilt. With bInit False the link-loss columns and
    ''' ORLMargin are left untouched, and only FibreMaxLoss, the verdict cells and ILMargin are
    ''' cleared and rewritten.
    ''' </summary>
    Public Sub InsertFormula(ByVal bInit As Boolean)
        Dim i, iNumWV, iFunc, iDirec As Integer
        Dim sFC, xlRange, sTail As String
        Dim prng As Excel.Range

        sFC = ""
        xlRange = ""

        ' Splits TestDirections into two digits. For example, 21 gives iFunc 1 and iDirec 2, and
        ' 13 gives iFunc 3, which the next line treats the same as 0. Later code handles iFunc 0,
        ' 1, 2 and 4; any other units digit fails the verdict condition and the IL-margin range
        ' check.
        iFunc = (ThisWorkbook.m_Settings.TestDirections Mod 10)
        If iFunc = 3 Then iFunc = 0
        iDirec = (ThisWorkbook.m_Settings.TestDirections \ 10)

        Try
            ' Clear existing formulas
            If bInit Then
                ' Every clear is guarded by a null check because any of these named ranges may be
                ' absent on the sheet.
                If Not LinkLossAtoB.Range Is Nothing Then LinkLossAtoB.Range.Formula = ""
                If Not (LinkLossBtoA.Range Is Nothing) Then LinkLossBtoA.Range.Formula = ""
                If Not (LinkLossAverage.Range Is Nothing) Then LinkLossAverage.Range.Formula = ""
                If Not (ORLMargin.Range Is Nothing) Then ORLMargin.Range.Formula = ""
            End If

            ' These four are cleared on every call, whatever bInit is, because they are always
            ' rewritten below.
            If Not FibreMaxLoss.Range Is Nothing Then FibreMaxLoss.Range.Formula = ""
            If Not ILMargin.Range Is Nothing Then ILMargin.Range.Formula = ""

            If Not PassFailTest.Range Is Nothing Then PassFailTest.Range.Formula = ""
            If Not FormulaPart.Range Is Nothing Then FormulaPart.Range.Formula = ""
        Catch ex As Exception
            ' The second argument is a stage number (17 to 22 in this method), so a report shows
            ' which block failed.
            GerrorMessenger(ModNum, 17, ex.Message)
        End Try

        ' Two xlQuot characters back to back. This is what a cell gets when its inputs are
        ' missing, and the pass/fail and ORL conditions below test against it.
        Dim xlZeroHack As String = ThisWorkbook.f.xlQuot & ThisWorkbook.f.xlQuot

        ' These names are reused later for unrelated formula parts. For example, sRefA and sRefB
        ' end up holding the two threshold conditions of the verdict.
        Dim sRefA, sRefB, sPowA, sPowB, sLinA, sLinB, sLine, sCond, sLimit As String

        Try
            iNumWV = ThisWorkbook.m_Settings.NumOfWavelength

            If bInit Then
                ' The A-to-B column is written when only that direction is tested (1) or when both
                ' are tested (0).
                If (iFunc = 1 Or iFunc = 0) Then
                    If Not ReferenceA.Range Is Nothing And Not PowerB.Range Is Nothing Then
                        For i = 1 To iNumWV
                            sRefA = FilterRow(ReferenceA.Range(i, 1).address)
                            sPowB = FilterRow(PowerB.Range(i, 1).address)
                            ' Each argument of the f(2) call compares one input cell with xlEmpty,
                            ' so the loss is only computed when both readings exist.
                            sCond = sRefA & "<>" & ThisWorkbook.f.xlEmpty & ThisWorkbook.f.xlArgDelim & sPowB & "<>" & ThisWorkbook.f.xlEmpty
                            ' The result is ReferenceA minus PowerB, falling back to xlZeroHack.
                            ' For example, a reference of -3.0 and a power of -5.5 give 2.5.
                            sFC = "=" & ThisWorkbook.f(1) & "(" & ThisWorkbook.f(2) & "(" & sCond & ")" & ThisWorkbook.f.xlArgDelim & sRefA & "-" & sPowB & ThisWorkbook.f.xlArgDelim & xlZeroHack & ")"
                            LinkLossAtoB.Range(i, 1).Formula = sFC
                            sFC = ""
                        Next
                    End If
                End If

                If (iFunc = 2 Or iFunc = 0) Then
                    If Not ReferenceB.Range Is Nothing And Not PowerA.Range Is Nothing Then
                        For i = 1 To iNumWV
                            sRefB = FilterRow(ReferenceB.Range(i, 1).address)
                            sPowA = FilterRow(PowerA.Range(i, 1).address)
                            ' Mirrors the A-to-B formula with ReferenceB and PowerA swapped in.
                            sCond = sRefB & "<>" & ThisWorkbook.f.xlEmpty & ThisWorkbook.f.xlArgDelim & sPowA & " <> " & ThisWorkbook.f.xlEmpty
                            sFC = "=" & ThisWorkbook.f(1) & "(" & ThisWorkbook.f(2) & "(" & sCond & ")" & ThisWorkbook.f.xlArgDelim & sRefB & "-" & sPowA & ThisWorkbook.f.xlArgDelim & xlZeroHack & ")"
                            LinkLossBtoA.Range(i, 1).Formula = sFC
                            sFC = ""
                        Next
                    End If
                End If

                ' The average needs all four readings plus both direction columns, so it is only
                ' written when both directions are tested.
                If (iFunc = 0) Then
                    If Not ReferenceA.Range Is Nothing And Not ReferenceB.Range Is Nothing And
                       Not PowerA.Range Is Nothing And Not PowerB.Range Is Nothing And
                       Not LinkLossAtoB.Range Is Nothing And Not LinkLossBtoA.Range Is Nothing And
                       Not LinkLossAverage.Range Is Nothing Then

                        For i = 1 To iNumWV
                            sRefA = FilterRow(ReferenceA.Range(i, 1).address)
                            sRefB = FilterRow(ReferenceB.Range(i, 1).address)
                            sPowA = FilterRow(PowerA.Range(i, 1).address)
                            sPowB = FilterRow(PowerB.Range(i, 1).address)
                            sLinA = FilterRow(LinkLossAtoB.Range(i, 1).address)
                            sLinB = FilterRow(LinkLossBtoA.Range(i, 1).address)

                            ' All four input cells must be non-empty; sLinA and sLinB are read
                            ' here but not used in the formula.
                            sCond = ThisWorkbook.f(2) & "(" & sRefA & "<>" & ThisWorkbook.f.xlEmpty & ThisWorkbook.f.xlArgDelim & sPowB & "<>" & ThisWorkbook.f.xlEmpty & ThisWorkbook.f.xlArgDelim & sRefB & "<>" & ThisWorkbook.f.xlEmpty & ThisWorkbook.f.xlArgDelim & sPowA & "<>" & ThisWorkbook.f.xlEmpty & ")"
                            ' Each of the four readings is multiplied by -0.1 (passed through
                            ' f.Num) and used as the second argument of f(4) with base 10. The two
                            ' power terms are summed over the two reference terms, and f(3) of
                            ' that ratio is multiplied by 10.
                            sFC = "=" & ThisWorkbook.f(1) & "(" & sCond & ThisWorkbook.f.xlArgDelim & "10*" & ThisWorkbook.f(3) & "((" & ThisWorkbook.f(4) & "(10" & ThisWorkbook.f.xlArgDelim & ThisWorkbook.f.Num(-0.1) & "*" & sPowA & ")+" & ThisWorkbook.f(4) & "(10" & ThisWorkbook.f.xlArgDelim & ThisWorkbook.f.Num(-0.1) & "*" & sPowB & "))/(" & ThisWorkbook.f(4) & "(10" & ThisWorkbook.f.xlArgDelim & ThisWorkbook.f.Num(-0.1) & "*" & sRefA & ")+" & ThisWorkbook.f(4) & "(10" & ThisWorkbook.f.xlArgDelim & ThisWorkbook.f.Num(-0.1) & "*" & sRefB & ")))" & ThisWorkbook.f.xlArgDelim & xlZeroHack & ")"
                            LinkLossAverage.Range(i, 1).formula = sFC
                            sFC = ""
                        Next
                    End If
                End If
            End If
        Catch ex As Exception
            ' sFC is appended so the report shows the formula text that was being written when the
            ' failure happened.
            GerrorMessenger(ModNum, 18, ex.Message & vbLf & vbLf & sFC)
        End Try

        ' Runs after the link-loss cells exist and before the verdict formula refers to
        ' FibreMaxLoss's first cell.
        UpdateFibreMaxLoss(1)

        Try
            ' VB gives And higher precedence than Or. So one of the four mode checks must hold,
            ' and then PassFailTest and FormulaPart must both exist. Mode 4 needs no link-loss
            ' range.
            If ((iFunc = 0 And Not LinkLossAtoB.Range Is Nothing And Not LinkLossBtoA.Range Is Nothing And Not LinkLossAverage.Range Is Nothing) Or
            (iFunc = 1 And Not LinkLossAtoB.Range Is Nothing) Or (iFunc = 2 And Not LinkLossBtoA.Range Is Nothing) Or (iFunc = 4)) _
            And Not PassFailTest.Range Is Nothing And Not FormulaPart.Range Is Nothing Then

                'PassFailTest
                sTail = ThisWorkbook.f.xlArgDelim & ThisWorkbook.f.xlQuot & ZalriLix.GetString("xlPASS.Text") & ThisWorkbook.f.xlQuot & ThisWorkbook.f.xlArgDelim & ThisWorkbook.f.xlQuot & ZalriLix.GetString("xlFAIL.Text") & ThisWorkbook.f.xlQuot & ")" & ThisWorkbook.f.xlArgDelim & ThisWorkbook.f.xlEmpty & ")"
                ' The four strings are built in parallel. sCond holds the not-empty checks, sLine
                ' compares against the bare limit, sRefA against limit minus uncertainty, and
                ' sRefB against limit plus uncertainty.
                sCond = ThisWorkbook.f(2) & "("
                sLine = ThisWorkbook.f(2) & "("
                sRefA = ThisWorkbook.f(2) & "("
                sRefB = ThisWorkbook.f(2) & "("

                If iFunc = 0 Then
                    xlRange = FilterRow(FibreMaxLoss.Range(1, 1).address)
                    ' The first condition term requires FibreMaxLoss's first cell to differ from
                    ' xlZeroHack.
                    sCond = sCond & xlRange & "<>" & xlZeroHack & ThisWorkbook.f.xlArgDelim

                    For i = 0 To ThisWorkbook.m_Settings.NumOfWavelength - 1
                        sPowA = FilterRow(LinkLossAverage.Range(1 + i, 1).address)
                        sCond = sCond & sPowA & "<>" & xlZeroHack
                        ' LinkLimit(i) returns formula text for wavelength i; the uncertainty
                        ' comes in as a cell reference.
                        sLimit = LinkLimit(i)

                        ' With AvePassFailIL set, only the averaged column is judged. Otherwise
                        ' both direction columns get their own term for each wavelength.
                        If ThisWorkbook.m_Settings.PassFail.AvePassFailIL Then
                            sLine = sLine & sPowA & "<=" & sLimit
                            sRefA = sRefA & sPowA & "<=" & sLimit & "-" & PassFailParas(i).Uncertainty.Address()
                            ' Worked example: limit 2.0, uncertainty 0.3, loss 2.1. Here 2.1<=1.7
                            ' is false, so sRefA's test misses, but 2.1<2.3 is true, so sRefB's
                            ' test holds. A loss of 1.6 meets both, and 2.4 meets neither.
                            sRefB = sRefB & sPowA & "<" & sLimit & "+" & PassFailParas(i).Uncertainty.Address()
                        Else
                            sPowB = FilterRow(LinkLossAtoB.Range(1 + i, 1).address)
                            sPowA = FilterRow(LinkLossBtoA.Range(1 + i, 1).address)

                            sLine = sLine & sPowB & "<=" & sLimit & ThisWorkbook.f.xlArgDelim & sPowA & "<=" & sLimit
                            sRefA = sRefA & sPowB & "<=" & sLimit & "-" & PassFailParas(i).Uncertainty.Address() & ThisWorkbook.f.xlArgDelim & sPowA & "<=" & sLimit & "-" & PassFailParas(i).Uncertainty.Address()
                            sRefB = sRefB & sPowB & "<" & sLimit & "+" & PassFailParas(i).Uncertainty.Address() & ThisWorkbook.f.xlArgDelim & sPowA & "<" & sLimit & "+" & PassFailParas(i).Uncertainty.Address()
                        End If

                        ' A delimiter goes between wavelengths. After the last one, the ORL terms
                        ' from ORLCon and ORLChk are appended and each argument list is closed.
                        If i < ThisWorkbook.m_Settings.NumOfWavelength - 1 Then
                            sCond = sCond & ThisWorkbook.f.xlArgDelim
                            sLine = sLine & ThisWorkbook.f.xlArgDelim
                            sRefA = sRefA & ThisWorkbook.f.xlArgDelim
                            sRefB = sRefB & ThisWorkbook.f.xlArgDelim
                        Else
                            sCond = sCond & ORLCon(iDirec, xlZeroHack) & ")"
                            sLine = sLine & ORLChk(iDirec) & ")"
                            sRefA = sRefA & ORLChk(iDirec) & ")"
                            sRefB = sRefB & ORLChk(iDirec) & ")"
                        End If

                        PassFailTest.Range(1 + i, 1).formula = " "
                        FormulaPart.Range(1 + i, 1).formula = " "
                    Next

                ElseIf iFunc = 1 Then
                    ' Same structure as mode 0, using only the A-to-B column.
                    xlRange = FilterRow(FibreMaxLoss.Range(1, 1).address)
                    sCond = sCond & xlRange & "<>" & xlZeroHack & ThisWorkbook.f.xlArgDelim

                    For i = 0 To ThisWorkbook.m_Settings.NumOfWavelength - 1
                        sPowB = FilterRow(LinkLossAtoB.Range(1 + i, 1).address)
                        sCond = sCond & sPowB & "<>" & xlZeroHack
                        sLimit = LinkLimit(i)

                        sLine = sLine & sPowB & "<=" & sLimit
                        sRefA = sRefA & sPowB & "<=" & sLimit & "-" & PassFailParas(i).Uncertainty.Address()
                        sRefB = sRefB & sPowB & "<" & sLimit & "+" & PassFailParas(i).Uncertainty.Address()

                        If i < ThisWorkbook.m_Settings.NumOfWavelength - 1 Then
                            sCond = sCond & ThisWorkbook.f.xlArgDelim
                            sLine = sLine & ThisWorkbook.f.xlArgDelim
                            sRefA = sRefA & ThisWorkbook.f.xlArgDelim
                            sRefB = sRefB & ThisWorkbook.f.xlArgDelim
                        Else
                            sCond = sCond & ORLCon(iDirec, xlZeroHack) & ")"
                            sLine = sLine & ORLChk(iDirec) & ")"
                            sRefA = sRefA & ORLChk(iDirec) & ")"
                            sRefB = sRefB & ORLChk(iDirec) & ")"
                        End If

                        PassFailTest.Range(1 + i, 1).formula = " "
                        FormulaPart.Range(1 + i, 1).formula = " "
                    Next

                ElseIf iFunc = 2 Then
                    ' Same structure again, using only the B-to-A column.
                    xlRange = FilterRow(FibreMaxLoss.Range(1, 1).address)
                    sCond = sCond & xlRange & "<>" & xlZeroHack & ThisWorkbook.f.xlArgDelim

                    For i = 0 To ThisWorkbook.m_Settings.NumOfWavelength - 1
                        sPowA = FilterRow(LinkLossBtoA.Range(1 + i, 1).address)
                        sCond = sCond & sPowA & "<>" & xlZeroHack
                        sLimit = LinkLimit(i)

                        sLine = sLine & sPowA & "<=" & sLimit
                        sRefA = sRefA & sPowA & "<=" & sLimit & "-" & PassFailParas(i).Uncertainty.Address()
                        sRefB = sRefB & sPowA & "<" & sLimit & "+" & PassFailParas(i).Uncertainty.Address()

                        If i < ThisWorkbook.m_Settings.NumOfWavelength - 1 Then
                            sCond = sCond & ThisWorkbook.f.xlArgDelim
                            sLine = sLine & ThisWorkbook.f.xlArgDelim
                            sRefA = sRefA & ThisWorkbook.f.xlArgDelim
                            sRefB = sRefB & ThisWorkbook.f.xlArgDelim
                        Else
                            sCond = sCond & ORLCon(iDirec, xlZeroHack) & ")"
                            sLine = sLine & ORLChk(iDirec) & ")"
                            sRefA = sRefA & ORLChk(iDirec) & ")"
                            sRefB = sRefB & ORLChk(iDirec) & ")"
                        End If

                        PassFailTest.Range(1 + i, 1).formula = " "
                        FormulaPart.Range(1 + i, 1).formula = " "
                    Next
                Else
                    ' Mode 4 has no loss terms, so the lists hold only the ORL checks.
                    For i = 0 To ThisWorkbook.m_Settings.NumOfWavelength - 1
                        PassFailTest.Range(1 + i, 1).formula = " "
                        FormulaPart.Range(1 + i, 1).formula = " "
                    Next
                    xlRange = ORLCon(iDirec, xlZeroHack) & ")"
                    ' The first character of ORLCon's text is dropped; in the other branches that
                    ' text follows the last loss term directly, and here nothing precedes it.
                    sCond = sCond & Right(xlRange, Len(xlRange) - 1)
                    xlRange = ORLChk(iDirec) & ")"
                    sRefA = sRefA & Right(xlRange, Len(xlRange) - 1)
                    ' All three threshold strings become the same ORL check, so the verdict
                    ' depends only on ORL.
                    sRefB = sRefA
                    sLine = sRefA
                End If

                sFC = "=" & ThisWorkbook.f(1) & "(" & sCond & ThisWorkbook.f.xlArgDelim & ThisWorkbook.f(1) & "(" & sLine & sTail
                ' The outer f(1) takes sCond, then an inner f(1) whose arguments are sRefA, the
                ' PASS text and a reference to FormulaPart's first cell, then xlEmpty.
                sFC = "=" & ThisWorkbook.f(1) & "(" & sCond & ThisWorkbook.f.xlArgDelim & ThisWorkbook.f(1) & "(" & sRefA & ThisWorkbook.f.xlArgDelim & ThisWorkbook.f.xlQuot & ZalriLix.GetString("xlPASS.Text") & ThisWorkbook.f.xlQuot & ThisWorkbook.f.xlArgDelim & FilterRow(FormulaPart.Range(1, 1).address) & ")" & ThisWorkbook.f.xlArgDelim & ThisWorkbook.f.xlEmpty & ")"
                ' The helper formula gives MARGINAL text when the sRefB test holds and FAIL text
                ' otherwise. The verdict shows this helper only when sRefA's test misses.
                sRefB = "=" & ThisWorkbook.f(1) & "(" & sRefB & ThisWorkbook.f.xlArgDelim & ThisWorkbook.f.xlQuot & ZalriLix.GetString("xlMARGINAL.Text") & ThisWorkbook.f.xlQuot & ThisWorkbook.f.xlArgDelim & ThisWorkbook.f.xlQuot & ZalriLix.GetString("xlFAIL.Text") & ThisWorkbook.f.xlQuot & ")"

                prng = m_LDSheet.Range(FormulaPart.Range(1, 1), FormulaPart.Range(ThisWorkbook.m_Settings.NumOfWavelength, 1))
                ' Clearing the whole column leaves the helper formula only in its first row.
                prng.ClearContents()

                prng(1, 1).formula = sRefB

                prng = m_LDSheet.Range(PassFailTest.Range(1, 1), PassFailTest.Range(ThisWorkbook.m_Settings.NumOfWavelength, 1))
                ' The range is unmerged before clearing and writing, so that only the first cell
                ' holds the formula when it is merged again below.
                prng.MergeCells = False
                prng.ClearContents()
                prng.VerticalAlignment = XlVAlign.xlVAlignCenter

                prng(1, 1).formula = sFC

                ' The Catch blocks append sFC, so resetting it keeps a later stage's error from
                ' showing this formula.
                sFC = ""
                sRefB = ""

                prng.MergeCells = True
            End If
        Catch ex As Exception
            GerrorMessenger(ModNum, 19, ex.Message & vbLf & vbLf & sFC)
        End Try

        Try
            ' ILMargin is only built for modes 0 to 2, since mode 4 has no loss columns.
            If iFunc >= 0 And iFunc <= 2 Then
                If Not ILMargin.Range Is Nothing Then
                    sCond = ThisWorkbook.f(5) & "("

                    For i = 0 To ThisWorkbook.m_Settings.NumOfWavelength - 1
                        ' Each margin term is limit minus loss. For example, with two wavelengths
                        ' in mode 1 this gives f(5) of two terms, one per A-to-B cell. In mode 0
                        ' without averaging there are two terms per wavelength.
                        sRefB = LinkLimit(i)
                        If iFunc = 0 Then
                            If ThisWorkbook.m_Settings.PassFail.AvePassFailIL Then
                                sPowA = FilterRow(LinkLossAverage.Range(1 + i, 1).address)
                                sCond = sCond & sRefB & "-" & sPowA
                            Else
                                sPowB = FilterRow(LinkLossAtoB.Range(1 + i, 1).address)
                                sPowA = FilterRow(LinkLossBtoA.Range(1 + i, 1).address)
                                sCond = sCond & sRefB & "-" & sPowB & ThisWorkbook.f.xlArgDelim & sRefB & "-" & sPowA
                            End If
                        ElseIf iFunc = 1 Then
                            sPowB = FilterRow(LinkLossAtoB.Range(1 + i, 1).address)
                            sCond = sCond & sRefB & "-" & sPowB
                        ElseIf iFunc = 2 Then
                            sPowA = FilterRow(LinkLossBtoA.Range(1 + i, 1).address)
                            sCond = sCond & sRefB & "-" & sPowA
                        End If

                        If i < ThisWorkbook.m_Settings.NumOfWavelength - 1 Then
                            sCond = sCond & ThisWorkbook.f.xlArgDelim
                        Else
                            sCond = sCond & ")"
                        End If
                    Next

                    ' The margin shows only while the verdict cell reads the pass or marginal
                    ' text, so these strings must come from the same ZalriLix keys used to write
                    ' the verdict; on any other verdict the cell shows xlEmpty.
                    sFC = "=" & ThisWorkbook.f(1) & "(" & ThisWorkbook.f(2) & "(" & FilterRow(PassFailTest.Range(1, 1).address) & "<>" & ThisWorkbook.f.xlQuot & ZalriLix.GetString("xlPASS.Text") & ThisWorkbook.f.xlQuot & ThisWorkbook.f.xlArgDelim & FilterRow(PassFailTest.Range(1, 1).address) & "<>" & ThisWorkbook.f.xlQuot & ZalriLix.GetString("xlMARGINAL.Text") & ThisWorkbook.f.xlQuot & ")" & ThisWorkbook.f.xlArgDelim & ThisWorkbook.f.xlEmpty & ThisWorkbook.f.xlArgDelim & sCond & ")"
                    prng = m_LDSheet.Range(ILMargin.Range(1, 1), ILMargin.Range(ThisWorkbook.m_Settings.NumOfWavelength, 1))
                    prng.MergeCells = False
                    prng.ClearContents()
                    prng.VerticalAlignment = XlVAlign.xlVAlignCenter
                    prng(1, 1).formula = sFC
                    sFC = ""
                    prng.MergeCells = True
                End If
            End If
        Catch ex As Exception
            GerrorMessenger(ModNum, 20, ex.Message & vbLf & vbLf & sFC)
        End Try

        Try
            ' The ORL margin is only rebuilt on initialisation.
            If bInit = False Then Exit Sub

            ' iDirec 1 needs ReturnLossA, 2 needs ReturnLossB, and 3 accepts either range being
            ' present.
            If ((iDirec = 1 Or iDirec = 3) And Not ReturnLossA.Range Is Nothing) Or
               ((iDirec = 2 Or iDirec = 3) And Not ReturnLossB.Range Is Nothing) Then
                If Not ORLMargin.Range Is Nothing Then
                    sCond = ORLLimit(iDirec)
                    ' The first character of ORLLimit's text is dropped before it becomes the
                    ' argument list of f(5), the same trimming used for the ORL terms in mode 4.
                    sCond = Right(sCond, Len(sCond) - 1)
                    sCond = ThisWorkbook.f(5) & "(" & sCond & ")"
                    ' Uses the same verdict gate as the IL margin, so the ORL margin appears only
                    ' on pass or marginal.
                    sFC = "=" & ThisWorkbook.f(1) & "(" & ThisWorkbook.f(2) & "(" & FilterRow(PassFailTest.Range(1, 1).address) & "<>" & ThisWorkbook.f.xlQuot & ZalriLix.GetString("xlPASS.Text") & ThisWorkbook.f.xlQuot & ThisWorkbook.f.xlArgDelim & FilterRow(PassFailTest.Range(1, 1).address) & "<>" & ThisWorkbook.f.xlQuot & ZalriLix.GetString("xlMARGINAL.Text") & ThisWorkbook.f.xlQuot & ")" & ThisWorkbook.f.xlArgDelim & ThisWorkbook.f.xlEmpty & ThisWorkbook.f.xlArgDelim & sCond & ")"

                    prng = m_LDSheet.Range(ORLMargin.Range(1, 1), ORLMargin.Range(ThisWorkbook.m_Settings.NumOfWavelength, 1))

                    prng.MergeCells = False
                    prng.ClearContents()
                    prng.VerticalAlignment = XlVAlign.xlVAlignCenter

                    prng(1, 1).formula = sFC
                    sFC = ""
                    prng.MergeCells = True
                End If
            End If

        Catch ex As Exception
            GerrorMessenger(ModNum, 22, ex.Message & vbLf & vbLf & sFC)
        End Try
    End Sub

End Class
End Namespace
