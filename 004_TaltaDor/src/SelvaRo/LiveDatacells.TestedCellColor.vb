Option Strict Off
Option Explicit On
Imports Microsoft.Office.Interop

Namespace SelvaRo
Partial Public Class LiveDatacells

    'Formatting variables


    'ranges


    'All this function is doing at present is entering the date in the date of test column.


    Public Sub FillTestTime(ByVal row As Integer, ByVal iOverWrite As Integer)

        Dim strTestedCell As String

        Try
            If TestTime Is Nothing Then
                Exit Sub
            End If



            ' The units digit of TestDirections picks the link-loss columns that must hold
            ' numbers: 1 is A to B, 2 is B to A, and 0 or 3 is both. For example, 32 checks B to A
            ' only.
            Select Case ThisWorkbook.m_Settings.TestDirections Mod 10
                Case 1
                    If Not IsNumeric(LinkLossAtoB.Range(row, 1).Value) Then Exit Sub
                Case 2
                    If Not IsNumeric(LinkLossBtoA.Range(row, 1).Value) Then Exit Sub
                Case 0, 3
                    If Not IsNumeric(LinkLossAtoB.Range(row, 1).Value) Then Exit Sub
                    If Not IsNumeric(LinkLossBtoA.Range(row, 1).Value) Then Exit Sub
            End Select

            ' The tens digit picks the return-loss ends: 1 is A, 2 is B and 3 is both. Any other
            ' tens value checks no return-loss column.
            Select Case ThisWorkbook.m_Settings.TestDirections \ 10
                Case 1
                    If Not IsNumeric(ReturnLossA.Range(row, 1).Value) Then Exit Sub
                Case 2
                    If Not IsNumeric(ReturnLossB.Range(row, 1).Value) Then Exit Sub
                Case 3
                    If Not IsNumeric(ReturnLossA.Range(row, 1).Value) Then Exit Sub
                    If Not IsNumeric(ReturnLossB.Range(row, 1).Value) Then Exit Sub
            End Select

            ' Contents protection is lifted only long enough to write the time stamp.
            m_LDSheet.Protect(DrawingObjects:=False, Contents:=False, Scenarios:=True)
            With CType(TestTime.Range(row, 1), Excel.Range)
                ' The old value is read before it is overwritten, so a row that already had a
                ' stamp can be flagged as retested.
                strTestedCell = .Value
                .Value = Format(Now, "yyMMdd") + "/" + Format(Now, "HH:mm:ss")
                If (iOverWrite = 1) And (strTestedCell <> "") Then
                    .Interior.ColorIndex = LDRetestedColor
                    .ClearComments()
                    .AddComment(m_LDctlToolbar.GetString("LiveDataMsg3.Text"))
                End If
            End With

        Catch ex As Exception
            LorraTra.General.GerrorMessenger(ModNum, 41, ex.Message)
        Finally
            ' Finally also runs after the early Exit Sub paths, so the sheet always ends fully
            ' protected.
            m_LDSheet.Protect(DrawingObjects:=True, Contents:=True, Scenarios:=True)
        End Try
    End Sub

    Public Sub UpdateTestedCellColor()
        Dim i As Integer
        For i = 0 To ThisWorkbook.m_CableDetails.FibreCount - 1
            ' Each fibre takes NumOfWavelength rows, so this passes the first row of every block.
            TestedCellColor((m_DataRow) + (i * ThisWorkbook.m_Settings.NumOfWavelength))
        Next i
    End Sub

    '----------------------------------------------------------------------------
    ' Test the status of the cell eRow corresponding to pass / fail back to the 
    ' cell above 
    '
    Public Sub TestedCellColor(ByVal eRow As Integer)

        System.Windows.Forms.Application.DoEvents()

        '----------------------------------------------------------------------------
        ' Check if the "Fail" word is in the PassFailTest for the current line and set the color of 
        ' of all the cell values to failedcell color if pass fail is failed

        Dim iFibreRow As Integer                                    ' point at the first row of data block corresponding to a fibre.
        Dim iWaveR As Integer
        Dim strPassFailCriteria As String                           ' Hold the address of the return loss specification cell
        Dim linklossvalue As String


        ' tests are mostly for when the Vessel.Find finds nothing
        If PassFailTest Is Nothing Then Exit Sub

        ' This rounds down to the first row of the fibre's block, 1-based within the column
        ' ranges. With m_DataRow 10 and two wavelengths, eRow 12 or 13 gives 3.
        iFibreRow = eRow - m_DataRow
        iFibreRow = (iFibreRow \ ThisWorkbook.m_Settings.NumOfWavelength)
        iFibreRow = (iFibreRow * ThisWorkbook.m_Settings.NumOfWavelength) + 1

        Try
            For iWaveR = 0 To ThisWorkbook.m_Settings.NumOfWavelength - 1
                ' Highlights are reset first, so a fibre that now passes loses any earlier fail
                ' colours.
                LinkLossAtoB.Range((iFibreRow + iWaveR), 1).Font.ColorIndex = Excel.Constants.xlAutomatic
                LinkLossBtoA.Range((iFibreRow + iWaveR), 1).Font.ColorIndex = Excel.Constants.xlAutomatic
                LinkLossAverage.Range((iFibreRow + iWaveR), 1).Font.ColorIndex = Excel.Constants.xlAutomatic
                ReturnLossA.Range((iFibreRow + iWaveR), 1).Font.ColorIndex = Excel.Constants.xlAutomatic
                ReturnLossB.Range((iFibreRow + iWaveR), 1).Font.ColorIndex = Excel.Constants.xlAutomatic
            Next

            ' Only the block's first row holds the pass/fail text, and it is compared with the
            ' localised fail word.
            If CStr(PassFailTest.Range(iFibreRow, 1).Value) <> LorraTra.General.KITSMsg.GetString("xlFAIL.Text") Then Exit Sub

            For iWaveR = 0 To ThisWorkbook.m_Settings.NumOfWavelength - 1   ' Do for the number of wavelengths
                ' Row offset iWaveR uses PassFailParas(iWaveR), so the array needs NumOfWavelength
                ' entries.
                strPassFailCriteria = General.FirstCellAddress(PassFailParas(iWaveR).ORLFormula.Address) 'Get the cell which records the OverallReturnSpec  
                linklossvalue = LinkLimitValue(iWaveR)                      'Get the link loss specification
                ' Color the linkloss values above the threshold
                If LinkLossAtoB.Range((iFibreRow + iWaveR), 1).value > linklossvalue Then
                    LinkLossAtoB.Range(iFibreRow + iWaveR, 1).Font.ColorIndex = LDTestFailColor
                End If

                If LinkLossBtoA.Range(iFibreRow + iWaveR, 1).value > linklossvalue Then
                    LinkLossBtoA.Range(iFibreRow + iWaveR, 1).Font.ColorIndex = LDTestFailColor
                End If

                If LinkLossAverage.Range(iFibreRow + iWaveR, 1).value > linklossvalue Then
                    LinkLossAverage.Range(iFibreRow + iWaveR, 1).Font.ColorIndex = LDTestFailColor
                End If

                'Compare the value in the return loss column to the value on general sheet in CorbaMatrix_Ovaral_Return_Loss_.
                If ReturnLossA.Range(iFibreRow + iWaveR, 1).value < General.KitsApplication.Range(strPassFailCriteria, System.Reflection.Missing.Value).Value Then
                    ReturnLossA.Range(iFibreRow + iWaveR, 1).Font.ColorIndex = LDTestFailColor
                End If

                If ReturnLossB.Range(iFibreRow + iWaveR, 1).value < General.KitsApplication.Range(strPassFailCriteria, System.Reflection.Missing.Value).Value Then
                    ReturnLossB.Range(iFibreRow + iWaveR, 1).Font.ColorIndex = LDTestFailColor
                End If
            Next

        Catch ex As Exception
            LorraTra.General.GerrorMessenger(ModNum, 42, ex.Message)
        End Try
    End Sub
End Class
End Namespace
