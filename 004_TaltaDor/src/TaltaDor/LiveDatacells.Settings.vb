' Keeps the live data sheet's measurement columns in step with the test settings. It writes every
' fibre's readings to an open log file, clears readings and fibre details, sets the Locked flag on
' the reference, power and return-loss columns, and rebuilds the result formulas when settings
' change. Rows come in one block per fibre, NumOfWavelength rows long, so row iX + iY *
' NumOfWavelength holds wavelength iX of fibre iY. Errors are passed to GerrorMessenger with a
' code for each method and are not rethrown. CellTypeCheck sends click and key events on only
' while the meter link is up.
Imports Microsoft.Office.Interop.Excel

Namespace TaltaDor
Partial Public Class LiveDatacells
#Region "Cells"
#Region "Fixed Columns"
    'Fibre Details Selection Area
    'Terminal Selection Area
    'Fibre & Link Loss Requirements
#End Region
#Region "Variable Columns"
    'Active Results Area
#End Region


#End Region

#Region "Audit Functions"
    ''' <summary>
    ''' Writes the log header, the job parameters, a [Test Data] section with one comma-separated
    ''' line for each fibre and wavelength row, and an [End] marker. iLogFile must already be open
    ''' for output, and the Finally block closes it even after an error, so the caller must not
    ''' close it again.
    ''' </summary>
    Private Sub SaveReportLog(ByVal iLogFile As Integer)
        Dim iX As Integer
        Dim iY As Integer
        Dim sLineToSave As String
        Try
            WriteLine(iLogFile, "KITS Report Data Log V4.15")

            'Job Detail & Header Data
            WriteKITSParameter(True, iLogFile)
            WriteLine(iLogFile, "")
            WriteLine(iLogFile, "[Test Data]")
            'Test Data
            With ThisWorkbook.m_Settings
                ' If FibreCount is zero, no data lines are written and the section holds only its
                ' header and the [End] marker.
                For iY = 0 To ThisWorkbook.m_CableDetails.FibreCount - 1
                    For iX = 1 To .NumOfWavelength
                        ' Row index example: with NumOfWavelength = 2, fibre iY = 1 at wavelength
                        ' iX = 2 reads row 2 + 1 * 2 = 4, the second row of the second block.
                        sLineToSave = CStr(FibreID1.Range(iX + (iY * .NumOfWavelength), 1).value)
                        ' Field order is FibreID1, FibreID2, length, wavelength, ReferenceA,
                        ' PowerB, ReferenceB, PowerA, ReturnLossA, ReturnLossB, TestTime; anything
                        ' reading the log depends on this order.
                        sLineToSave = sLineToSave & ", " & CStr(FibreID2.Range(iX + (iY * .NumOfWavelength), 1).value)
                        sLineToSave = sLineToSave & ", " & CStr(FibreLength.Range(iX + (iY * .NumOfWavelength), 1).value)
                        sLineToSave = sLineToSave & ", " & CStr(TestWavelength.Range(iX + (iY * .NumOfWavelength), 1).value)
                        sLineToSave = sLineToSave & ", " & CStr(ReferenceA.Range(iX + (iY * .NumOfWavelength), 1).value)
                        sLineToSave = sLineToSave & ", " & CStr(PowerB.Range(iX + (iY * .NumOfWavelength), 1).value)
                        sLineToSave = sLineToSave & ", " & CStr(ReferenceB.Range(iX + (iY * .NumOfWavelength), 1).value)
                        sLineToSave = sLineToSave & ", " & CStr(PowerA.Range(iX + (iY * .NumOfWavelength), 1).value)
                        sLineToSave = sLineToSave & ", " & CStr(ReturnLossA.Range(iX + (iY * .NumOfWavelength), 1).value)
                        sLineToSave = sLineToSave & ", " & CStr(ReturnLossB.Range(iX + (iY * .NumOfWavelength), 1).value)
                        sLineToSave = sLineToSave & ", " & CStr(TestTime.Range(iX + (iY * .NumOfWavelength), 1).value)
                        WriteLine(iLogFile, sLineToSave)
                    Next
                Next
            End With

            WriteLine(iLogFile, "")
            WriteLine(iLogFile, "[End]")
        Catch ex As Exception
            ' Error code 28 identifies this method; the Finally block below still closes the file.
            WelsaNix.General.GerrorMessenger(modNum, 28, ex.Message)
        Finally
            ' Closing here means the file number is released on success and on failure alike.
            FileClose(iLogFile)
        End Try
    End Sub

    ''' <summary>
    ''' Empties the memory-location, ID-tag, reading and test-time columns, removes cell comments
    ''' from the six reading columns, then blanks the meter and source serial numbers in both the
    ''' settings object and the job detail cells so the two stay consistent.
    ''' </summary>
    Private Sub ClearTestData()
        Try
            With MemLocationA
                .Range.ClearContents
            End With
            With MemLocationB
                .Range.ClearContents
            End With
            With ID_TagA
                .Range.ClearContents
            End With
            With ID_TagB
                .Range.ClearContents
            End With

            With PowerA
                .Range.ClearContents
            End With
            With ReferenceA
                .Range.ClearContents
            End With
            With ReturnLossA
                .Range.ClearContents
            End With
            ' Comments are cleared separately from contents because ClearContents leaves cell
            ' comments in place.
            With PowerA
                .Range.ClearComments
            End With
            With ReferenceA
                .Range.ClearComments
            End With
            With ReturnLossA
                .Range.ClearComments
            End With
            With PowerB
                .Range.ClearContents
            End With
            With ReferenceB
                .Range.ClearContents
            End With
            With ReturnLossB
                .Range.ClearContents
            End With
            With PowerB
                .Range.ClearComments
            End With
            With ReferenceB
                .Range.ClearComments
            End With
            With ReturnLossB
                .Range.ClearComments
            End With

            With TestTime
                .Range.ClearContents
            End With
            ' Serial numbers are reset in memory first and then on the sheet; clearing only one
            ' would leave the report and the settings disagreeing.
            With ThisWorkbook.m_Settings
                .TerminalA.MeterSN = ""
                .TerminalB.MeterSN = ""
                .TerminalA.SourceSN = ""
                .TerminalB.SourceSN = ""
            End With
            JobDetailCells.TerminalA1.MeterSN.value = ""
            JobDetailCells.TerminalB1.MeterSN.value = ""
            JobDetailCells.TerminalA1.SourceSN.value = ""
            JobDetailCells.TerminalB1.SourceSN.value = ""
        Catch ex As NullReferenceException
            WelsaNix.General.GerrorMessenger(modNum, 29, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Wipes length, splice and connector columns, then writes the cable defaults back into the
    ''' first row of each fibre block only. With NumOfWavelength = 3 the values land in rows 1, 4
    ''' and 7, and the other wavelength rows stay empty.
    ''' </summary>
    Private Sub ClearFibreDetails()
        Dim I As Integer
        Try
            With FibreLength
                .Range.ClearContents
                .Range.ClearComments
            End With
            With NumberSplices
                .Range.ClearContents
                .Range.ClearComments
            End With
            With NumberConnectors
                .Range.ClearContents
                .Range.ClearComments
            End With

            With ThisWorkbook.m_Settings
                For I = 0 To ThisWorkbook.m_CableDetails.FibreCount - 1
                    FibreLength.Range(1 + (I * .NumOfWavelength), 1).Value = ThisWorkbook.m_CableDetails.FibreCableLength
                    NumberSplices.Range(1 + (I * .NumOfWavelength), 1).Value = ThisWorkbook.m_CableDetails.TotalSplices
                    NumberConnectors.Range(1 + (I * .NumOfWavelength), 1).Value = ThisWorkbook.m_CableDetails.NumberOfConnectors
                Next
            End With
            ' After the defaults are restored, GreyOutPassFailLimit is called with False.
            Call GreyOutPassFailLimit(False)
        Catch ex As NullReferenceException
            WelsaNix.General.GerrorMessenger(modNum, 71, ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Locked only takes effect while the sheet is protected, so the sheet is unprotected before and
    ''' protected again after each later column's flag is set. A column whose Range is Nothing is skipped.
    ''' </summary>
    Public Sub LockDataArea___()
        Try
            If ReferenceA.Range Is Nothing = False Then
                ReferenceA.Range.Select
                ReferenceA.Range.Locked = ThisWorkbook.m_SecureData.bSecureData
                ' Protection is reapplied with drawing objects, contents and scenarios after each
                ' flag is set, so the sheet ends protected.
                m_LDSheet.Protect(DrawingObjects:=True, Contents:=True, Scenarios:=True)
            End If
            If ReferenceB.Range Is Nothing = False Then
                ReferenceB.Range.Select
                m_LDSheet.Unprotect()
                ReferenceB.Range.Locked = ThisWorkbook.m_SecureData.bSecureData
                m_LDSheet.Protect(DrawingObjects:=True, Contents:=True, Scenarios:=True)
            End If
            If PowerA.Range Is Nothing = False Then
                PowerA.Range.Select
                m_LDSheet.Unprotect()
                PowerA.Range.Locked = ThisWorkbook.m_SecureData.bSecureData
                m_LDSheet.Protect(DrawingObjects:=True, Contents:=True, Scenarios:=True)
            End If
            If PowerB.Range Is Nothing = False Then
                PowerB.Range.Select
                m_LDSheet.Unprotect()
                PowerB.Range.Locked = ThisWorkbook.m_SecureData.bSecureData
                m_LDSheet.Protect(DrawingObjects:=True, Contents:=True, Scenarios:=True)
            End If
            If ReturnLossA.Range Is Nothing = False Then
                ReturnLossA.Range.Select
                m_LDSheet.Unprotect()
                ReturnLossA.Range.Locked = ThisWorkbook.m_SecureData.bSecureData
                m_LDSheet.Protect(DrawingObjects:=True, Contents:=True, Scenarios:=True)
            End If
            If ReturnLossB.Range Is Nothing = False Then
                ReturnLossB.Range.Select
                m_LDSheet.Unprotect()
                ReturnLossB.Range.Locked = ThisWorkbook.m_SecureData.bSecureData
                m_LDSheet.Protect(DrawingObjects:=True, Contents:=True, Scenarios:=True)
            End If
        Catch ex As Exception
            WelsaNix.General.GerrorMessenger(modNum, 64, ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Sets each existing reading column's Locked flag from the ProtectManualEntry preference
    ''' instead of a fixed value, and does not touch sheet protection, so the flag only takes effect
    ''' while the sheet is protected.
    ''' </summary>
    Public Sub UnlockDataArea()
        Try
            If ReferenceA.Range Is Nothing = False Then
                ReferenceA.Range.Locked = ThisWorkbook.m_Prefs.ProtectManualEntry
            End If
            If ReferenceB.Range Is Nothing = False Then
                ReferenceB.Range.Locked = ThisWorkbook.m_Prefs.ProtectManualEntry
            End If
            If PowerA.Range Is Nothing = False Then
                PowerA.Range.Locked = ThisWorkbook.m_Prefs.ProtectManualEntry
            End If
            If PowerB.Range Is Nothing = False Then
                PowerB.Range.Locked = ThisWorkbook.m_Prefs.ProtectManualEntry
            End If
            If ReturnLossA.Range Is Nothing = False Then
                ReturnLossA.Range.Locked = ThisWorkbook.m_Prefs.ProtectManualEntry
            End If
            If ReturnLossB.Range Is Nothing = False Then
                ReturnLossB.Range.Locked = ThisWorkbook.m_Prefs.ProtectManualEntry
            End If
        Catch ex As Exception
            WelsaNix.General.GerrorMessenger(modNum, 30, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Updates the reference-end and direction labels, chooses which reading columns count as local
    ''' for the current direction, reference location and connected meter, then rebuilds the
    ''' formulas and copies the first fibre's result rows down to every other fibre.
    ''' </summary>
    Public Sub SettingsChanged()
        Dim lCode As Integer
        Dim iTestDirections As Integer
        Dim iReferenceDirection As Integer
        Dim iTotalTestDirections As Integer
        Dim iTotalReferenceTests As Integer
        ReferenceEnd.Value = ThisWorkbook.m_tester.ReferenceEndStr
        TestDirection.Value = ThisWorkbook.m_tester.TestDirectionStr


        ' The units digit of TestDirections is the test direction; a value of 3 is folded into 0,
        ' so it shares the 10xx cases.
        iTestDirections = ThisWorkbook.m_Settings.TestDirections Mod 10
        If iTestDirections = 3 Then iTestDirections = 0
        ' Example: direction 1, RefLocation 2, ConnectedMeter 1 gives 1000 + 100 + 20 + 1 = 1121,
        ' which makes ReferenceA the local reference.
        lCode = 1000 + (iTestDirections * 100) + (ThisWorkbook.m_Settings.RefLocation * 10) + ThisWorkbook.m_Settings.ConnectedMeter

        ' All three are reset first, so any code whose Case sets nothing (such as 1111 or 1212),
        ' or that has no Case at all, leaves them Nothing.
        LocalReference = Nothing
        LocalPower = Nothing
        LocalReturnLoss = Nothing
        Select Case lCode
            Case 1121
                LocalReference = ReferenceA
            Case 1122
                LocalPower = PowerB
            Case 1111
            Case 1112
                LocalReference = ReferenceA
                LocalPower = PowerB
            Case 1101
            Case 1102
                LocalPower = PowerB
            Case 1221
                LocalPower = PowerA
            Case 1222
                LocalReference = ReferenceB
            Case 1211
                LocalReference = ReferenceB
                LocalPower = PowerA
            Case 1212
            Case 1201
                LocalPower = PowerA
            Case 1202
            Case 1021
                LocalReference = ReferenceA
                LocalPower = PowerA
            Case 1022
                LocalReference = ReferenceB
                LocalPower = PowerB
            Case 1011
                LocalReference = ReferenceB
                LocalPower = PowerA
            Case 1012
                LocalReference = ReferenceA
                LocalPower = PowerB
            Case 1001
                LocalPower = PowerA
            Case 1002
                LocalPower = PowerB
        End Select

        ' The tens digit of TestDirections is the reference direction; for TestDirections = 23 the
        ' test direction above becomes 0 and this becomes 2.
        iReferenceDirection = ThisWorkbook.m_Settings.TestDirections \ 10
        ' Example: reference direction 2 with meter 1 gives 121 and picks ReturnLossA. For
        ' directions 1 to 3, meter 1 always picks A and meter 2 always picks B; any other
        ' combination leaves LocalReturnLoss as Nothing.
        lCode = 100 + (iReferenceDirection * 10) + ThisWorkbook.m_Settings.ConnectedMeter
        Select Case lCode
            Case 111
                LocalReturnLoss = ReturnLossA
            Case 112
                LocalReturnLoss = ReturnLossB
            Case 121
                LocalReturnLoss = ReturnLossA
            Case 122
                LocalReturnLoss = ReturnLossB
            Case 131
                LocalReturnLoss = ReturnLossA
            Case 132
                LocalReturnLoss = ReturnLossB
        End Select
        Try
            ' The formulas are inserted first so that the first fibre's rows exist to serve as the
            ' template for the copies below.
            InsertFormula(True)

            ' Only with more than one fibre is there anything to copy; a single fibre keeps just
            ' its template rows.
            If ThisWorkbook.m_CableDetails.FibreCount > 1 Then
                iTotalReferenceTests = ThisWorkbook.m_Settings.NumOfWavelength
                ' Example: 4 fibres and 2 wavelengths copy rows 1 to 2 into rows 3 to 8 of each
                ' result column.
                iTotalTestDirections = ThisWorkbook.m_CableDetails.FibreCount * ThisWorkbook.m_Settings.NumOfWavelength

                'Active Results Area
                m_LDSheet.Range(FibreMaxLoss.Range(1, 1), FibreMaxLoss.Range(iTotalReferenceTests, 1)).Copy()
                ' xlPasteAll copies formulas and formatting together, and relative references
                ' shift so each fibre block refers to its own rows.
                m_LDSheet.Range(FibreMaxLoss.Range(iTotalReferenceTests + 1, 1), FibreMaxLoss.Range(iTotalTestDirections, 1)).PasteSpecial(XlPasteType.xlPasteAll, XlPasteSpecialOperation.xlPasteSpecialOperationNone)
                m_LDSheet.Range(LinkLossAtoB.Range(1, 1), LinkLossAtoB.Range(iTotalReferenceTests, 1)).Copy()
                m_LDSheet.Range(LinkLossAtoB.Range(iTotalReferenceTests + 1, 1), LinkLossAtoB.Range(iTotalTestDirections, 1)).PasteSpecial(XlPasteType.xlPasteAll, XlPasteSpecialOperation.xlPasteSpecialOperationNone)
                m_LDSheet.Range(LinkLossBtoA.Range(1, 1), LinkLossBtoA.Range(iTotalReferenceTests, 1)).Copy()
                m_LDSheet.Range(LinkLossBtoA.Range(iTotalReferenceTests + 1, 1), LinkLossBtoA.Range(iTotalTestDirections, 1)).PasteSpecial(XlPasteType.xlPasteAll, XlPasteSpecialOperation.xlPasteSpecialOperationNone)
                m_LDSheet.Range(LinkLossAverage.Range(1, 1), LinkLossAverage.Range(iTotalReferenceTests, 1)).Copy()
                m_LDSheet.Range(LinkLossAverage.Range(iTotalReferenceTests + 1, 1), LinkLossAverage.Range(iTotalTestDirections, 1)).PasteSpecial(XlPasteType.xlPasteAll, XlPasteSpecialOperation.xlPasteSpecialOperationNone)
                ' Failures in the margin, pass/fail and formula-part columns are ignored here, so
                ' the outer block still clears copy mode and recolours the columns.
                Try
                    m_LDSheet.Range(ILMargin.Range(1, 1), ILMargin.Range(iTotalReferenceTests, 1)).Copy()
                    m_LDSheet.Range(ILMargin.Range(iTotalReferenceTests + 1, 1), ILMargin.Range(iTotalTestDirections, 1)).PasteSpecial(XlPasteType.xlPasteAll, XlPasteSpecialOperation.xlPasteSpecialOperationNone)
                    m_LDSheet.Range(ORLMargin.Range(1, 1), ORLMargin.Range(iTotalReferenceTests, 1)).Copy()
                    m_LDSheet.Range(ORLMargin.Range(iTotalReferenceTests + 1, 1), ORLMargin.Range(iTotalTestDirections, 1)).PasteSpecial(XlPasteType.xlPasteAll, XlPasteSpecialOperation.xlPasteSpecialOperationNone)
                    m_LDSheet.Range(PassFailTest.Range(1, 1), PassFailTest.Range(iTotalReferenceTests, 1)).Copy()
                    m_LDSheet.Range(PassFailTest.Range(iTotalReferenceTests + 1, 1), PassFailTest.Range(iTotalTestDirections, 1)).PasteSpecial(XlPasteType.xlPasteAll, XlPasteSpecialOperation.xlPasteSpecialOperationNone)
                    m_LDSheet.Range(FormulaPart.Range(1, 1), FormulaPart.Range(iTotalReferenceTests, 1)).Copy()
                    m_LDSheet.Range(FormulaPart.Range(iTotalReferenceTests + 1, 1), FormulaPart.Range(iTotalTestDirections, 1)).PasteSpecial(XlPasteType.xlPasteAll, XlPasteSpecialOperation.xlPasteSpecialOperationNone)
                Catch ex As Exception
                End Try
                ' Turning off CutCopyMode ends the copy state left by the last Copy, and the
                ' selection is moved back to A4.
                General.KitsWorkbook.Application.CutCopyMode = False
                m_LDSheet.Range("A4").Select
            End If
            ' Column colouring runs whatever the fibre count.
            Call LDSetDataColumnColor()

        Catch ex As Exception
            WelsaNix.General.GerrorMessenger(modNum, 31, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns 0 as the LDCell whenever the meter link is down, so no cell is treated as active.
    ''' While the link is up, an iEvent of 1 is handled as a click and any other value as a key
    ''' press.
    ''' </summary>
    Public Function CellTypeCheck(Target As Range, iEvent As Integer) As LDCell
        If Not (ThisWorkbook.m_tester.netMeter.LinkState) Then
            CellTypeCheck = 0
            Exit Function
        End If

        If iEvent = 1 Then
            Return CellTypeCheckOnClick(Target)
        Else
            Return CellTypeCheckOnKey(Target)
        End If


    End Function

#End Region

End Class
End Namespace
