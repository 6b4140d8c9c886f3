' Builds and writes the Excel worksheet formulas behind the link-loss, pass/fail, IL margin and
' ORL margin cells of the live data sheet. A single call runs several stages in a fixed order. It
' clears the target cells, splits the TestDirections setting into a direction and a technique, and
' writes the per-wavelength link-loss formulas. It then writes one pass/fail formula covering
' every wavelength row, an IL margin formula that reads that pass/fail cell, and, on
' initialisation only, an ORL margin formula. Each stage has its own Try block, so a failure in
' one is reported through GerrorMessenger with its own code and does not stop the later stages.
Imports System.Runtime.InteropServices
Imports System.Math

Imports Microsoft.Office.Interop

Imports LorraTra

Namespace SelvaRo
Partial Public Class LiveDatacells

#Region " Class Level Declarations "

    'Data columns

#End Region

    ''' <summary>
    ''' When bInit is False, only the IL margin and pass/fail cells are cleared and rebuilt, and the
    ''' per-wavelength link-loss and ORL formulas are left as they are. When bInit is True, every
    ''' section is rebuilt. Range wrappers that are Nothing are skipped, so a sheet without a given
    ''' section still gets formulas for the others.
    ''' </summary>
    Public Sub InsertFormula(ByVal bInit As Boolean)
        ' insert formulas for the IL and ORL sections
        Dim l_row As Integer
        Dim l_NumOfWavelength As Integer

        Dim textRange As Excel.Range

        Dim EXAddrX As String
        Dim EXAddrY As String
        Dim EXAddrZ As String
        Dim EXAddrP As String
        Dim EXAddrQ As String
        Dim EXAddrR As String
        Dim EXAddrS As String

        Dim EQPassFail As String
        Dim EQPass As String
        Dim EQAnd As String
        Dim EQOr As String

        Dim strFormula As String
        Dim strTmp As String
        Dim LL_Limit As String

        EXAddrX = ""
        strFormula = ""

        ' The setting packs two digits: the ones digit is the direction and the tens digit is the
        ' technique. For example, 23 gives a direction of 3, which is then treated as 0 (the
        ' both-directions path), and a technique of 2.
        Dim TestDirection As Integer = (ThisWorkbook.m_Settings.TestDirections Mod 10)
        If TestDirection = 3 Then TestDirection = 0

        Dim TestTechnique As Integer = (ThisWorkbook.m_Settings.TestDirections \ 10)

        Try
            If bInit Then
                ' These cells are only cleared on initialisation, because the link-loss and ORL
                ' formulas are only rewritten when bInit is True.
                If Not (LinkLossAtoB.Range Is Nothing) Then LinkLossAtoB.Range.Formula = ""
                If Not (LinkLossBtoA.Range Is Nothing) Then LinkLossBtoA.Range.Formula = ""
                If Not (LinkLossAverage.Range Is Nothing) Then LinkLossAverage.Range.Formula = ""
                If Not (ORLMargin.Range Is Nothing) Then ORLMargin.Range.Formula = ""
            End If

            ' The IL margin and pass/fail cells are cleared on every call, since both are rebuilt
            ' below whatever bInit is.
            If Not (ILMargin.Range Is Nothing) Then ILMargin.Range.Formula = ""
            If Not (PassFailTest.Range Is Nothing) Then PassFailTest.Range.Formula = ""

        Catch ex As Exception
            LorraTra.General.GerrorMessenger(ModNum, 17, ex.Message)
        End Try

        ' EXAddrQ is two copies of f.xlQuot. It is the value compared against with "<>" in the
        ' pass/fail tests and the last argument of each link-loss formula.
        EXAddrQ = f.xlQuot & f.xlQuot

        Try
            '' set up IL formula cells
            l_NumOfWavelength = ThisWorkbook.m_Settings.NumOfWavelength

            ' The empty Then branch means this block runs only on initialisation. The A-to-B
            ' formulas are written when the direction is 1, or when it is 0 and both the
            ' ReferenceA and PowerB columns exist.
            If Not bInit Then
            ElseIf TestDirection = 1 Or (TestDirection = 0 _
                    And Not (ReferenceA.Range Is Nothing) And Not (PowerB.Range Is Nothing)) Then
                For l_row = 1 To l_NumOfWavelength
                    EXAddrX = FilterRow(ReferenceA.Range.Item(l_row, 1).address)
                    EXAddrY = FilterRow(PowerB.Range.Item(l_row, 1).address)
                    EXAddrP = EXAddrX & "<>" & f.xlEmpty & f.xlArgDelim _
                            & EXAddrY & "<>" & f.xlEmpty

                    ' Each row gets =f(1)(f(2)(X<>f.xlEmpty, Y<>f.xlEmpty), X-Y, EXAddrQ), where X
                    ' is that row's ReferenceA cell and Y its PowerB cell. Range.Item is 1-based,
                    ' so the loop runs from 1 to the wavelength count.
                    strFormula = "=" & f(1) & "(" & f(2) & "(" _
                            & EXAddrP & ")" _
                            & f.xlArgDelim & EXAddrX _
                            & "-" & EXAddrY & f.xlArgDelim & EXAddrQ _
                            & ")"
                    LinkLossAtoB.Range.Item(l_row, 1).Formula = strFormula
                    ' strFormula is reset after each write so that, if an exception occurs, the
                    ' error message shows only the formula being built at that moment.
                    strFormula = ""
                Next l_row
            End If
            ' This mirrors the A-to-B block using ReferenceB minus PowerA. It runs for direction
            ' 2, or for direction 0 when both of those columns exist.
            If Not bInit Then
            ElseIf TestDirection = 2 Or (TestDirection = 0 _
                    And Not (ReferenceB.Range Is Nothing) And Not (PowerA.Range Is Nothing)) Then
                For l_row = 1 To l_NumOfWavelength
                    EXAddrZ = FilterRow(ReferenceB.Range.Item(l_row, 1).address)
                    EXAddrX = FilterRow(PowerA.Range.Item(l_row, 1).address)
                    EXAddrP = EXAddrZ & "<>" & f.xlEmpty _
                            & f.xlArgDelim & EXAddrX & " <> " _
                            & f.xlEmpty

                    strFormula = "=" & f(1) & "(" & f(2) & "(" _
                        & EXAddrP & ")" _
                        & f.xlArgDelim & EXAddrZ _
                        & "-" & EXAddrX & f.xlArgDelim & EXAddrQ _
                        & ")"
                    LinkLossBtoA.Range.Item(l_row, 1).Formula = strFormula
                    strFormula = ""
                Next l_row
            End If
            ' The average needs all four measurement columns and all three link-loss columns, and
            ' it is only produced for direction 0.
            If Not bInit Then
            ElseIf TestDirection = 0 And Not (ReferenceA.Range Is Nothing) And Not (ReferenceB.Range Is Nothing) _
                    And Not (PowerA.Range Is Nothing) And Not (PowerB.Range Is Nothing) _
                    And Not (LinkLossAtoB.Range Is Nothing) And Not (LinkLossBtoA.Range Is Nothing) And Not (LinkLossAverage.Range Is Nothing) Then

                For l_row = 1 To l_NumOfWavelength
                    EXAddrX = FilterRow(ReferenceA.Range.Item(l_row, 1).address)
                    EXAddrZ = FilterRow(ReferenceB.Range.Item(l_row, 1).address)
                    EXAddrY = FilterRow(PowerA.Range.Item(l_row, 1).address)
                    EXAddrP = FilterRow(PowerB.Range.Item(l_row, 1).address)
                    EXAddrR = FilterRow(LinkLossAtoB.Range.Item(l_row, 1).address)
                    EXAddrS = FilterRow(LinkLossBtoA.Range.Item(l_row, 1).address)

                    EQAnd = f(2) & "(" _
                        & EXAddrX & "<>" & f.xlEmpty & f.xlArgDelim _
                        & EXAddrP & "<>" & f.xlEmpty & f.xlArgDelim _
                        & EXAddrZ & "<>" & f.xlEmpty & f.xlArgDelim _
                        & EXAddrY & "<>" & f.xlEmpty & ")"

                    ' The formula is guarded by an f(2) test that all four cells are non-empty.
                    ' Each power and reference cell is multiplied by -0.1 and passed with 10 to
                    ' f(4). The two power terms are summed and divided by the sum of the two
                    ' reference terms, and 10 times f(3) of that ratio is the result.
                    strFormula = "=" & f(1) & "(" & EQAnd _
                            & f.xlArgDelim & "10*" & f(3) & "((" & f(4) & "(10" _
                            & f.xlArgDelim & f.Num(-0.1) & "*" & EXAddrY & ")+" _
                            & f(4) & "(10" _
                            & f.xlArgDelim & f.Num(-0.1) & "*" & EXAddrP & "))/(" _
                            & f(4) & "(10" _
                            & f.xlArgDelim & f.Num(-0.1) & "*" & EXAddrX & ")+" _
                            & f(4) & "(10" _
                            & f.xlArgDelim & f.Num(-0.1) & "*" & EXAddrZ & ")))" _
                            & f.xlArgDelim & EXAddrQ _
                            & ")"
                    LinkLossAverage.Range.Item(l_row, 1).formula = strFormula

                    strFormula = ""
                Next l_row
            End If
        Catch ex As Exception
            ' Code 18 covers the link-loss stage, and the partly built formula is appended to the
            ' message.
            LorraTra.General.GerrorMessenger(ModNum, 18, ex.Message & vbNewLine & vbNewLine & strFormula)
        End Try

        Try
            ' In VB, And binds tighter than Or, so each direction is paired with its own required
            ' columns. Direction 0 needs all three link-loss columns, direction 1 needs A-to-B,
            ' direction 2 needs B-to-A, and direction 4 needs none. The pass/fail range must exist
            ' in every case.
            If (TestDirection = 0 And Not (LinkLossAtoB.Range Is Nothing) And Not (LinkLossBtoA.Range Is Nothing) And Not (LinkLossAverage.Range Is Nothing) _
                    Or TestDirection = 1 And Not (LinkLossAtoB.Range Is Nothing) _
                    Or TestDirection = 2 And Not (LinkLossBtoA.Range Is Nothing) _
                    Or TestDirection = 4) And Not (PassFailTest.Range Is Nothing) Then

                ' This tail closes the inner f(1) with the localized PASS and FAIL texts, then
                ' closes the outer f(1) with f.xlEmpty. The whole result is =f(1)(EQAnd,
                ' f(1)(EQOr, PASS, FAIL), f.xlEmpty).
                EQPassFail = f.xlArgDelim & f.xlQuot & ZalriLix.GetString("xlPASS.Text") & f.xlQuot & f.xlArgDelim _
                        & f.xlQuot & ZalriLix.GetString("xlFAIL.Text") & f.xlQuot & ")" _
                        & f.xlArgDelim & f.xlEmpty & ")"
                EQAnd = f(2) & "("
                EQOr = f(2) & "("

                If TestDirection = 0 Then
                    ' The loop index is 0-based because LinkLimit is indexed from 0, while
                    ' Range.Item is indexed from 1, hence 1 + l_row.
                    For l_row = 0 To (ThisWorkbook.m_Settings.NumOfWavelength - 1)
                        EXAddrX = FilterRow(LinkLossAverage.Range.Item(1 + l_row, 1).address)
                        LL_Limit = LinkLimit(l_row)

                        EQAnd = EQAnd & EXAddrX & "<>" & EXAddrQ
                        ' With averaged IL pass/fail, each row contributes one test of the average
                        ' against its limit. Otherwise each row contributes two tests, one for
                        ' A-to-B and one for B-to-A.
                        If ThisWorkbook.m_Settings.PassFail.AvePassFailIL Then
                            EQOr = EQOr & EXAddrX & "<=" & LL_Limit
                        Else
                            EXAddrY = FilterRow(LinkLossAtoB.Range.Item(1 + l_row, 1).address)
                            EXAddrZ = FilterRow(LinkLossBtoA.Range.Item(1 + l_row, 1).address)

                            EQOr = EQOr & EXAddrY & "<=" & LL_Limit _
                                & f.xlArgDelim & EXAddrZ & "<=" & LL_Limit
                        End If

                        ' Terms are separated by f.xlArgDelim between rows. After the last row,
                        ' the ORLCon and ORLChk text is appended directly and both lists are
                        ' closed. For two wavelengths in direction 1, EQOr becomes f(2)(Y1<=L0,
                        ' Y2<=L1 followed by the ORLChk text and a closing parenthesis.
                        If l_row < (ThisWorkbook.m_Settings.NumOfWavelength - 1) Then
                            EQAnd = EQAnd & f.xlArgDelim
                            EQOr = EQOr & f.xlArgDelim
                        Else
                            ' ORL Section
                            EQAnd = EQAnd & ORLCon(TestTechnique, EXAddrQ) & ")"
                            EQOr = EQOr & ORLChk(TestTechnique) & ")"
                        End If

                        PassFailTest.Range.Item(1 + l_row, 1).formula = " "

                    Next l_row
                    strFormula = "=" & f(1) & "(" & EQAnd & f.xlArgDelim _
                            & f(1) & "(" & EQOr _
                            & EQPassFail
                ElseIf TestDirection = 1 Then
                    For l_row = 0 To (ThisWorkbook.m_Settings.NumOfWavelength - 1)
                        EXAddrY = FilterRow(LinkLossAtoB.Range.Item(1 + l_row, 1).address)

                        LL_Limit = LinkLimit(l_row)

                        EQAnd = EQAnd & EXAddrY & "<>" & EXAddrQ
                        EQOr = EQOr & EXAddrY & "<=" & LL_Limit

                        If l_row < (ThisWorkbook.m_Settings.NumOfWavelength - 1) Then
                            EQAnd = EQAnd & f.xlArgDelim
                            EQOr = EQOr & f.xlArgDelim
                        Else
                            ' ORL Section
                            EQAnd = EQAnd & ORLCon(TestTechnique, EXAddrQ) & ")"
                            EQOr = EQOr & ORLChk(TestTechnique) & ")"
                        End If
                        PassFailTest.Range.Item(1 + l_row, 1).formula = " "
                    Next l_row
                    strFormula = "=" & f(1) & "(" & EQAnd & f.xlArgDelim _
                            & f(1) & "(" & EQOr _
                            & EQPassFail
                ElseIf TestDirection = 2 Then
                    For l_row = 0 To (ThisWorkbook.m_Settings.NumOfWavelength - 1)
                        EXAddrY = FilterRow(LinkLossBtoA.Range.Item(1 + l_row, 1).address)

                        LL_Limit = LinkLimit(l_row)
                        EQAnd = EQAnd & EXAddrY & "<>" & EXAddrQ
                        EQOr = EQOr & EXAddrY & "<=" & LL_Limit

                        If l_row < (ThisWorkbook.m_Settings.NumOfWavelength - 1) Then
                            EQAnd = EQAnd & f.xlArgDelim
                            EQOr = EQOr & f.xlArgDelim
                        Else
                            ' ORL Section
                            EQAnd = EQAnd & ORLCon(TestTechnique, EXAddrQ) & ")"
                            EQOr = EQOr & ORLChk(TestTechnique) & ")"
                        End If
                        PassFailTest.Range.Item(1 + l_row, 1).formula = " "
                    Next l_row
                    strFormula = "=" & f(1) & "(" & EQAnd & f.xlArgDelim _
                            & f(1) & "(" & EQOr _
                            & EQPassFail
                Else
                    ' Given the guard above, this branch is reached only for direction 4, which
                    ' has no link-loss terms, so the formula is built from the ORL parts alone.
                    For l_row = 0 To (ThisWorkbook.m_Settings.NumOfWavelength - 1)
                        PassFailTest.Range.Item(1 + l_row, 1).formula = " "
                    Next l_row

                    strTmp = ORLCon(TestTechnique, EXAddrQ) & ")"
                    ' No row term comes before the ORL text here, so the first character of the
                    ' ORLCon result is dropped before it is appended. In the other branches that
                    ' text follows the last row term directly.
                    EQAnd = EQAnd & Microsoft.VisualBasic.Right(strTmp, Len(strTmp) - 1)
                    strTmp = ORLChk(TestTechnique) & ")"

                    EQOr = EQOr & Microsoft.VisualBasic.Right(strTmp, Len(strTmp) - 1)
                    strFormula = "=" & f(1) & "(" & EQAnd & f.xlArgDelim _
                            & f(1) & "(" & EQOr _
                            & EQPassFail

                End If

                'Now put it in the sheet (Merged cell causes mulitiple entries)
                textRange = m_LDSheet.Range(PassFailTest.Range.Item(1, 1), PassFailTest.Range.Item(ThisWorkbook.m_Settings.NumOfWavelength, 1))

                ' The range is unmerged and cleared before the formula is written into its top
                ' cell, then merged again so that one formula spans all the wavelength rows.
                textRange.MergeCells = False
                textRange.ClearContents()
                textRange.VerticalAlignment = Excel.Constants.xlCenter
                textRange.Item(1, 1).formula = strFormula
                strFormula = ""
                textRange.MergeCells = True

            End If
        Catch ex As Exception
            ' Code 19 covers the pass/fail stage.
            LorraTra.General.GerrorMessenger(ModNum, 19, ex.Message & vbNewLine & vbNewLine & strFormula)
        End Try

        Try
            ' The IL margin exists only for directions 0 to 2, so direction 4 gets no IL margin
            ' formula.
            If (TestDirection >= 0 And TestDirection <= 2) And Not (ILMargin.Range Is Nothing) Then

                ' EQPass collects one limit-minus-link-loss term per row, or two per row for
                ' direction 0 without averaging, all inside f(5)( ... ).
                EQPass = f(5) & "("
                For l_row = 0 To (ThisWorkbook.m_Settings.NumOfWavelength - 1)
                    LL_Limit = LinkLimit(l_row)
                    If TestDirection = 0 Then
                        If ThisWorkbook.m_Settings.PassFail.AvePassFailIL Then
                            EXAddrY = FilterRow(LinkLossAverage.Range.Item(1 + l_row, 1).address)
                            EQPass = EQPass & LL_Limit & "-" & EXAddrY
                        Else
                            EXAddrX = FilterRow(LinkLossAtoB.Range.Item(1 + l_row, 1).address)
                            EXAddrZ = FilterRow(LinkLossBtoA.Range.Item(1 + l_row, 1).address)

                            EQPass = EQPass _
                                    & LL_Limit & "-" & EXAddrX _
                                    & f.xlArgDelim _
                                    & LL_Limit & "-" & EXAddrZ
                        End If

                    ElseIf TestDirection = 1 Then
                        EXAddrX = FilterRow(LinkLossAtoB.Range.Item(1 + l_row, 1).address)

                        EQPass = EQPass & LL_Limit & "-" & EXAddrX

                    ElseIf TestDirection = 2 Then
                        EXAddrX = FilterRow(LinkLossBtoA.Range.Item(1 + l_row, 1).address)

                        EQPass = EQPass & LL_Limit & "-" & EXAddrX
                    End If

                    If l_row < (ThisWorkbook.m_Settings.NumOfWavelength - 1) Then
                        EQPass = EQPass & f.xlArgDelim
                    Else
                        EQPass = EQPass & ")"
                    End If

                Next l_row

                ' The margin formula is =f(1)(PassFailTopCell = PASS text, EQPass, f.xlEmpty). It
                ' reads the pass/fail cell written in the previous stage, so it depends on that
                ' cell's position.
                strFormula = "=" & f(1) & "(" _
                        & FilterRow(PassFailTest.Range.Item(1, 1).address _
                        ) & "=" & f.xlQuot & ZalriLix.GetString("xlPASS.Text") & f.xlQuot _
                        & f.xlArgDelim & EQPass _
                        & f.xlArgDelim & f.xlEmpty _
                        & ")"

                'Now put it in the sheet (Merged cell causes mulitiple entries)
                textRange = m_LDSheet.Range(ILMargin.Range.Item(1, 1), ILMargin.Range.Item(ThisWorkbook.m_Settings.NumOfWavelength, 1))

                ' The same unmerge, clear, write and re-merge order is used so the single formula
                ' lands in the top cell of the IL margin block.
                textRange.MergeCells = False
                textRange.ClearContents()
                textRange.VerticalAlignment = Excel.Constants.xlCenter
                textRange.Item(1, 1).formula = strFormula
                strFormula = ""

                textRange.MergeCells = True

            End If
        Catch ex As Exception
            ' Code 20 covers the IL margin stage.
            LorraTra.General.GerrorMessenger(ModNum, 20, ex.Message & vbNewLine & vbNewLine & strFormula)
        End Try

        Try
            ' insert formulas for the ORL section
            If Not bInit Then Exit Sub

            ' Technique 1 uses the ReturnLossA column, technique 2 uses ReturnLossB, and technique
            ' 3 uses either. This block runs only if a matching column exists.
            If ((TestTechnique = 1 Or TestTechnique = 3) And Not (ReturnLossA.Range Is Nothing)) _
                    Or ((TestTechnique = 2 Or TestTechnique = 3) _
                    And Not (ReturnLossB.Range Is Nothing)) Then
                ' If the return loss modes are selected

                If Not (ORLMargin.Range Is Nothing) Then
                    ' and the return loss boxes are visible

                    EQPassFail = ORLLimit(TestTechnique)
                    ' The first character of the ORLLimit text is dropped before it is wrapped in
                    ' f(5)( ... ), because no term comes before it in this formula.
                    EQPassFail = Microsoft.VisualBasic.Right(EQPassFail, Len(EQPassFail) - 1)
                    EQPassFail = f(5) & "(" & EQPassFail & ")"

                    ' As with the IL margin, the ORL margin is shown only when the top pass/fail
                    ' cell equals the localized PASS text, and is f.xlEmpty otherwise.
                    strFormula = "=" & f(1) & "(" _
                            & FilterRow(PassFailTest.Range.Item(1, 1).address _
                            ) & "=" & f.xlQuot & ZalriLix.GetString("xlPASS.Text") & f.xlQuot _
                            & f.xlArgDelim & EQPassFail _
                            & f.xlArgDelim & f.xlEmpty _
                            & ")"

                    'Now put it in the sheet (Merged cell causes mulitiple entries)
                    textRange = m_LDSheet.Range(ORLMargin.Range.Item(1, 1), ORLMargin.Range.Item(ThisWorkbook.m_Settings.NumOfWavelength, 1))

                    ' The formula is written once into the top cell of the unmerged ORL margin
                    ' block, and the block is merged again afterwards.
                    textRange.MergeCells = False
                    textRange.ClearContents()
                    textRange.VerticalAlignment = Excel.Constants.xlCenter
                    textRange.Item(1, 1).formula = strFormula
                    strFormula = ""
                    textRange.MergeCells = True
                End If
            End If

        Catch ex As Exception
            ' Code 22 covers the ORL margin stage, and the formula being built is appended to the
            ' message.
            LorraTra.General.GerrorMessenger(ModNum, 22, ex.Message & vbNewLine & vbNewLine & strFormula)
        End Try

    End Sub

End Class

End Namespace
