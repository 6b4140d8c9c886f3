Imports System.Math
Imports System.Runtime.InteropServices
Imports LanreLix.netGPIBOper
Imports WelsaNix.General
Imports Excel = Microsoft.Office.Interop.Excel

Namespace TaltaDor
Partial Public Class LiveDatacells
#Region "Data columns"

    ' Data columns


#End Region
#Region "Downloading data"
    ''' <summary>
    ''' Returns True when AskDataExists reports True for any cell that memory cell m would fill for
    ''' fibre k. Any exception is swallowed and returns True, so existing data is not overwritten.
    ''' </summary>
    Public Function CheckDataExist(ByVal m As Integer, ByVal k As Integer, ByVal D As Integer, ByVal dl As WelsaNix.DownloadSettings) As Boolean
        ' Work through Data Downloaded
        ' Take mtr/Cell number, calculate cell location in worksheet
        ' Do it for all wavelengths downloaded from instrument
        ' Ensure not overwriting data and if it is, give user choice of
        ' over writing data or not

        ' *******************************************************
        ' Initialise Variables
        ' *******************************************************
        CheckDataExist = False 'flag to indicate whether data already exists

        Dim y As Byte ' Loop counter used when reading the data arrays
        Dim g1 As Integer ' a user selected wavelength for a given meter (IQS600) or tunable source (IQS500) 
        Dim L1 As Integer 'Temporary loop counter variable
        Dim k1 As Integer ' location of the first data cell for a given fibre
        Dim lFibre As Integer ' temporary variable
        Dim s As Double  'Current wanted wavelength
        Dim n As Integer ' temporary variable
        Dim r As Excel.Range
        Dim FromMeter As Boolean
        Dim ReturnData As Boolean
        Dim MemCell As LanreLix.netMemCell


        Try

            'Make sure we have somewhere to put reference data
            FromMeter = (ThisWorkbook.m_Settings.RefLocation <> 0) And ThisWorkbook.m_Settings.UseReference

            'Get the location of the first cell, where data for this wl will be downloaded
            k1 = (k - 1) * ThisWorkbook.m_Settings.NumOfWavelength + 1

            'Open the specified memory cell
            MemCell = ThisWorkbook.m_tester.netMeter.MemLoc(CDbl(m))

            'Get the sort of data in this cell - NOTE: Will be the same as that stored for the file that was read in - Yea, right ... !
            n = MemCell.GetMemType
            Dim numWavl As Byte = MemCell.GetCount
            If numWavl = 0 Then Exit Function

            'Check each wavelength data downloaded
            For y = 0 To numWavl - 1
                s = MemCell.GetWavelength(y)
                ReturnData = False
                For L1 = 0 To ThisWorkbook.m_Settings.NumOfWavelength - 1 'number of wavelengths downloaded
                    ' Wavelengths count as the same when they differ by less than 5, so 1310
                    ' matches 1312. The first download slot within tolerance decides the outcome.
                    If Abs(dl.Wavelength(L1) - s) < 5 Then
                        'We should most-probably download this pair ... 
                        If Not dl.Download(L1) Then
                            ' A matching slot that is not selected for download ends the search
                            ' with ReturnData False, even if a later slot would also match.
                            Exit For
                        End If
                        ReturnData = True
                        Exit For
                    End If
                Next

                'Check location of this in the spreadsheet
                g1 = -1
                ' Finds the sheet row of this wavelength within the fibre's block. If no row
                ' matches, g1 stays -1 and nothing is checked for this wavelength.
                For L1 = 0 To ThisWorkbook.m_Settings.NumOfWavelength - 1 'number of wavelengths downloaded
                    ' test if user selected wavelength is equal to this wavelength
                    If Abs(CInt(TestWavelength.Range(k1 + L1, 1).Value) - s) < 5 Then
                        g1 = L1
                        Exit For
                    End If
                Next


                'If ReturnData is false - we are not going to download this pair - otherwise ...
                If ReturnData = True And g1 <> -1 Then
                    'Ok - so we will be downloading this
                    'What Type is it?
                    If n = 0 Or n = 1 Then
                        'This seems to be Reading-Only data really ... (used to check if the meter was LIVE WAVELENGTH (TM) or not ... )
                    Else
                        ' Row of this fibre and wavelength. With k = 3, two wavelengths and g1 =
                        ' 1, k1 = (3 - 1) * 2 + 1 = 5 and lFibre = 6.
                        lFibre = k1 + g1

                        ' Connector characterisation data checks all four reference and power
                        ' cells, plus both ORL cells when UseORLReading is set. Or does not
                        ' short-circuit, so AskDataExists is called for every cell in a group even
                        ' after one returns True.
                        If n = 6 Then
                            'Connector Characterisation Data
                            General.KitsApplication.EnableEvents = False
                            'Check passfail limit cells (1) Loss A (2) ORL A and (3) Loss B (4) ORL B
                            'Skip everything if we find something already!
                            If ThisWorkbook.m_Settings.ConnectedMeter = 1 Then
                                '(1) is reference A
                                '(2) is power B
                                '(3) is ReferenceB
                                '(4) is PowerA
                                If AskDataExists(ReferenceA.Range(lFibre, 1).Value) Or
                                    AskDataExists(PowerB.Range(lFibre, 1).Value) Or
                                    AskDataExists(ReferenceB.Range(lFibre, 1).Value) Or
                                    AskDataExists(PowerA.Range(lFibre, 1).Value) Then
                                    ' Yes, we have data and we don't want to over write it
                                    CheckDataExist = True
                                    ' Returns at the first cell where AskDataExists reports True.
                                    ' The remaining wavelengths are not checked.
                                    Exit Function
                                End If

                                If ThisWorkbook.m_Settings.UseORLReading Then
                                    If AskDataExists(ReturnLossA.Range(lFibre, 1).Value) Or _
                                       AskDataExists(ReturnLossB.Range(lFibre, 1).Value) Then
                                        CheckDataExist = True
                                        Exit Function
                                    End If
                                End If

                            Else
                                'Normal way of doing this ...
                                If AskDataExists(ReferenceA.Range(lFibre, 1).Value) Or
                                    AskDataExists(PowerA.Range(lFibre, 1).Value) Or
                                    AskDataExists(ReferenceB.Range(lFibre, 1).Value) Or
                                    AskDataExists(PowerB.Range(lFibre, 1).Value) Then
                                    ' Yes, we have data and we don't want to over write it
                                    CheckDataExist = True
                                    Exit Function
                                End If

                                If ThisWorkbook.m_Settings.UseORLReading Then
                                    If AskDataExists(ReturnLossA.Range(lFibre, 1).Value) Or _
                                      AskDataExists(ReturnLossB.Range(lFibre, 1).Value) Then
                                        CheckDataExist = True
                                        Exit Function
                                    End If
                                End If
                            End If


                            General.KitsApplication.EnableEvents = True
                        Else
                            'ORL Data - Check ReferenceA, PowerA, ReferenceB and PowerB
                            If Not FromMeter Then
                                ' Not downloading reference, active set to reference A or B
                                ' So ignore, don't do anything and just carry on
                                ' DON'T EXIT FUNCTION'
                            Else
                                General.KitsApplication.EnableEvents = False
                                ' The reference goes to column A when D and RefLocation are both
                                ' 1, or both not 1. Otherwise it goes to column B.
                                If (D = 1 And ThisWorkbook.m_Settings.RefLocation = 1) Or (D <> 1 And ThisWorkbook.m_Settings.RefLocation <> 1) Then
                                    'Download into the A column
                                    r = ReferenceA.Range
                                Else
                                    'Download into the B column
                                    r = ReferenceB.Range
                                End If

                                'Skip everything if we find something already!
                                If AskDataExists(r(lFibre, 1).Value) Then
                                    ' Yes, we have data and we don't want to over write it
                                    CheckDataExist = True
                                    Exit Function
                                End If
                                General.KitsApplication.EnableEvents = True
                            End If
                            ' The power column depends on D alone: 1 selects PowerA, anything else
                            ' selects PowerB.
                            If ThisWorkbook.m_Settings.UseLossReading Then
                                General.KitsApplication.EnableEvents = False
                                'Download into the Power A or Power B column
                                If D = 1 Then
                                    r = PowerA.Range
                                Else
                                    r = PowerB.Range
                                End If
                                'Skip everything if we find something already!
                                If AskDataExists(r(lFibre, 1).Value) Then
                                    ' Yes, we have data and we don't want to over write it
                                    CheckDataExist = True
                                    Exit Function
                                End If
                                General.KitsApplication.EnableEvents = True
                            End If      ' If m_Settings.UseLossReading Then
                        End If
                    End If
                End If
            Next y

        Catch ex As Exception
            ' Treat the cells as holding data, so nothing is overwritten
            CheckDataExist = True
        Finally
            General.KitsApplication.EnableEvents = True
            MemCell = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Writes the min, average and max over all fibres for each wavelength, first for link loss and
    ''' then for ORL. Each half has its own Try, so a failure in the loss half still lets ORL run.
    ''' </summary>
    Public Sub RecalcMinMaxLoss()
        Dim l As Double
        Dim iMin As Double
        Dim iMax As Double
        Dim iSum As Double
        Dim iWl As Integer
        Dim iFibre As Integer
        Dim iFNum As Integer

        Dim LLAorB As LiveDataDataColumn

        'Simplify!
        iFNum = m_Settings.TestDirections Mod 10
        ' TestDirections 3 or 13 gives 3, which is treated like 0 and selects the averaged link
        ' loss.
        If (iFNum = 3) Then iFNum = 0

        Select Case iFNum
            Case 1
                LLAorB = Me.LinkLossAtoB
            Case 2
                LLAorB = Me.LinkLossBtoA
            Case Else
                LLAorB = Me.LinkLossAverage
        End Select

        'Recalc Loss - First Column
        Try
            'Do all wavelengths in one run ( we should have numWl columns to do this ...
            For iWl = 0 To ThisWorkbook.m_Settings.NumOfWavelength - 1
                ' Sentinels. With FibreCount 0 the inner loop does not run, so 10000 and -10000
                ' are written as min and max. The average becomes 0 / 0 = NaN in Double arithmetic
                ' rather than an exception.
                iMin = 10000.0
                iSum = 0
                iMax = -10000.0

                For iFibre = 0 To ThisWorkbook.m_CableDetails.FibreCount - 1
                    ' Each fibre owns NumOfWavelength consecutive rows. With 2 wavelengths, fibre
                    ' index 2 at wavelength index 1 is row 1 + 2 * 2 + 1 = 6.
                    l = DVal(LLAorB.Range(iWl + iFibre * m_Settings.NumOfWavelength + 1, 1).value)
                    If l < iMin Then iMin = l
                    If l > iMax Then iMax = l
                    iSum += l
                Next
                iSum = iSum / m_CableDetails.FibreCount
                ' Statistics rows are indexed by wavelength only: row 1 is the first wavelength.
                StatMinLoss.Range(iWl + 1, 1).value = iMin
                StatAveLoss.Range(iWl + 1, 1).value = iSum
                StatMaxLoss.Range(iWl + 1, 1).value = iMax
            Next

        Catch ex As Exception
            GerrorMessenger(ModNum, 11, ex.Message)
        End Try

        'Recalc ORL - Third column
        Select Case m_Settings.TestDirections \ 10
            Case 1
                LLAorB = Me.ReturnLossA
            Case 2
                LLAorB = Me.ReturnLossB
            ' There is no averaged ORL column, so every direction except 2 uses ReturnLossA.
            Case Else
                LLAorB = Me.ReturnLossA
        End Select


        Try
            For iWl = 0 To ThisWorkbook.m_Settings.NumOfWavelength - 1
                iMin = 10000.0
                iSum = 0
                iMax = -10000.0

                For iFibre = 0 To ThisWorkbook.m_CableDetails.FibreCount - 1
                    l = DVal(LLAorB.Range(iWl + iFibre * m_Settings.NumOfWavelength + 1, 1).value)
                    If l < iMin Then iMin = l
                    If l > iMax Then iMax = l
                    iSum += l
                Next
                iSum = iSum / m_CableDetails.FibreCount
                StatMinORL.Range(iWl + 1, 1).value = iMin
                StatAveORL.Range(iWl + 1, 1).value = iSum
                StatMaxORL.Range(iWl + 1, 1).value = iMax
            Next

        Catch ex As Exception
            GerrorMessenger(ModNum, 12, ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Looks only at raw power, reference and return loss cells. Computed link loss cells are not
    ''' considered.
    ''' </summary>
    Public Function TestDataAnyExist() As Boolean
        TestDataAnyExist = False
        Dim iFibre As Integer
        Dim iWl As Integer

        Try
            'Go though the cells and test if data exists there
            For iFibre = 0 To ThisWorkbook.m_CableDetails.FibreCount - 1
                For iWl = 1 To ThisWorkbook.m_Settings.NumOfWavelength
                    If IsNumeric(PowerA.Range(m_Settings.NumOfWavelength * iFibre + iWl, 1).Value) Or
                   IsNumeric(PowerB.Range(m_Settings.NumOfWavelength * iFibre + iWl, 1).Value) Or
                   IsNumeric(ReferenceA.Range(m_Settings.NumOfWavelength * iFibre + iWl, 1).Value) Or
                   IsNumeric(ReferenceB.Range(m_Settings.NumOfWavelength * iFibre + iWl, 1).Value) Or
                   IsNumeric(ReturnLossA.Range(m_Settings.NumOfWavelength * iFibre + iWl, 1).Value) Or
                   IsNumeric(ReturnLossB.Range(m_Settings.NumOfWavelength * iFibre + iWl, 1).Value) Then
                        TestDataAnyExist = True
                        Exit Function
                    End If
                Next
            Next



        Catch ex As Exception
            GerrorMessenger(ModNum, 74, ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Looks only at the computed AtoB and BtoA link loss cells of one 0-based fibre, rows N *
    ''' iFibre + 1 to N * iFibre + N.
    ''' </summary>
    Private Function TestDataABExist(ByVal iFibre As Integer) As Boolean
        TestDataABExist = False
        Dim iWl As Integer

        Try
            For iWl = 1 To ThisWorkbook.m_Settings.NumOfWavelength
                If IsNumeric(LinkLossAtoB.Range(m_Settings.NumOfWavelength * iFibre + iWl, 1).Value) Then
                    TestDataABExist = True
                    Exit Function
                End If
                If IsNumeric(LinkLossBtoA.Range(m_Settings.NumOfWavelength * iFibre + iWl, 1).Value) Then
                    TestDataABExist = True
                    Exit Function
                End If
            Next

        Catch ex As Exception
            GerrorMessenger(ModNum, 66, ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Only the first row of a fibre's block holds its length. With 3 wavelengths, fibre index 2
    ''' uses row 7.
    ''' </summary>
    Private Function FibreLengthExist(ByVal iFibre As Integer) As Boolean
        FibreLengthExist = False
        Try
            'Test if the first fibre length data cell is filled out
            If IsNumeric(FibreLength.Range((m_Settings.NumOfWavelength * iFibre) + 1, 1).Value) Then
                FibreLengthExist = True
            End If

        Catch ex As Exception
            GerrorMessenger(ModNum, 67, ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' The direction comes from KLengthUnit, but metric versus imperial comes from Excel's
    ''' international setting, not from the cable details.
    ''' </summary>
    Public Sub ConvertValueUnit(ByVal iFibre As Integer)
        Dim v As Double
        Try
            v = FibreLength.Range((m_Settings.NumOfWavelength * iFibre) + 1, 1).Value2
            If (m_CableDetails.KLengthUnit) Then
                If General.KitsApplication.International(Excel.XlApplicationInternational.xlMetric) Then
                    v *= 1.0 / 1000.0
                Else
                    ' 0.000189394 is 1 / 5280 rounded. A round trip does not return exactly 1:
                    ' 5280 * 0.000189394 = 1.00000032.
                    v *= 0.000189394
                End If
            Else
                If General.KitsApplication.International(Excel.XlApplicationInternational.xlMetric) Then
                    v *= 1000.0
                Else
                    v *= 5280.0
                End If
            End If
            FibreLength.Range((m_Settings.NumOfWavelength * iFibre) + 1, 1).Value = v
        Catch ex As Exception
            GerrorMessenger(ModNum, 68, ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' The selection is 10 when a unit change is requested, plus iChangeFL_NS_NC (0, 1 or 2). That
    ''' gives cases 0, 1, 2, 10, 11 and 12.
    ''' </summary>
    Public Sub LDSetFibreLength()
        Dim iFibre As Integer
        Dim iSelection As Integer

        ' Do we have to do this task at all ?
        If Not m_CableDetails.bChangeLengthUnit Then
            iSelection = 0
        Else
            iSelection = 10
        End If

        iSelection += m_CableDetails.iChangeFL_NS_NC

        Try
            Select Case iSelection
                Case 0
                    'Do nothing

                Case 1 ' Set Fibre length to NS
                    For iFibre = 0 To m_CableDetails.FibreCount - 1
                        FibreLength.Range((m_Settings.NumOfWavelength * iFibre) + 1, 1).Value = FibreLengthPara.Value
                    Next

                Case 2 ' Set Fibre length to NC (no data at all)
                    For iFibre = 0 To m_CableDetails.FibreCount - 1
                        ' Fibres that already have link loss results keep their length.
                        If TestDataABExist(iFibre) Then Continue For
                        FibreLength.Range((m_Settings.NumOfWavelength * iFibre) + 1, 1).Value = FibreLengthPara.Value
                    Next

                Case 10 'Convert all values to new value unit
                    For iFibre = 0 To m_CableDetails.FibreCount - 1
                        ' Empty length cells are skipped, so only existing values are converted.
                        If FibreLengthExist(iFibre) Then
                            ConvertValueUnit(iFibre)
                        End If
                    Next

                Case 11 'Set all values with value in FibreLengthPara
                    For iFibre = 0 To m_CableDetails.FibreCount - 1
                        FibreLength.Range((m_Settings.NumOfWavelength * iFibre) + 1, 1).Value = FibreLengthPara.Value2
                    Next

                Case 12
                    For iFibre = 0 To m_CableDetails.FibreCount - 1
                        ' Fibres with link loss data keep their length, converted to the new unit.
                        ' Fibres without it take the length parameter.
                        If TestDataABExist(iFibre) Then
                            If FibreLengthExist(iFibre) Then
                                ConvertValueUnit(iFibre)
                            End If
                        Else
                            FibreLength.Range((m_Settings.NumOfWavelength * iFibre) + 1, 1).Value = FibreLengthPara.Value2
                        End If

                    Next

                Case Else
                    ' Any other combination, such as 3 or 13, changes no cells.
                    MsgBox("Unknown Set Fiber Length option, case " & m_CableDetails.iChangeFL_NS_NC, MsgBoxStyle.Exclamation)
            End Select

        Catch ex As Exception
            GerrorMessenger(ModNum, 70, ex.Message)
        End Try


        ' Runs even if the first Try failed. bdata is True when any numeric length differs from
        ' FibreLengthPara, and that result is passed to GreyOutPassFailLimit.
        Try
            Dim bdata As Boolean
            bdata = False
            For iFibre = 0 To m_CableDetails.FibreCount - 1
                If IsNumeric(FibreLength.Range((m_Settings.NumOfWavelength * iFibre) + 1, 1).Value) Then
                    If FibreLength.Range((m_Settings.NumOfWavelength * iFibre) + 1, 1).Value <> FibreLengthPara.Value2 Then
                        bdata = True
                        Exit For
                    End If
                End If
            Next
            GreyOutPassFailLimit(bdata)

        Catch ex As Exception
            GerrorMessenger(ModNum, 90, ex.Message)
        End Try
    End Sub
#End Region

End Class
End Namespace
