' Describes the live-data worksheet by fixed cell addresses and column wrappers, locks and
' protects it, and fills the per-wavelength pass/fail parameter block and the max-loss limit
' formulas. FillPassFailMinMaxRange reads the shared ThisWorkbook settings and cable details for
' each configured wavelength. For standard-based limits it calls BuildOptParaMaxLoss, which calls
' BuildKFactor for the connector allowance. Both protection methods first unlock every cell, then
' lock chosen columns, then protect with UserInterfaceOnly, so code can still write to cells the
' user cannot edit. Workbook events are switched off while cells are written and switched back on
' in Finally blocks.
Imports System.Resources
Imports Excel = Microsoft.Office.Interop.Excel
Imports WelsaNix

Namespace TaltaDor
Partial Public Class LiveDatacells

#Region " Variable Declarations "

    ''' <summary>
    ''' Passed as the first argument to GerrorMessenger in every handler here, together with a
    ''' per-site number (63, 1, 2, 60, 93), so a reported error can be traced back to this module
    ''' and the step that failed.
    ''' </summary>
    Private Const ModNum As Integer = 59
    'Live Data sheet limit parameters
    ' Cable information
    Private Const MaxLengthLimit As String = "H11"
    ''' <summary>
    ''' Fixed A1-style addresses into the live-data template; if a cell moves on the sheet, only its
    ''' constant here needs to change.
    ''' </summary>
    Private Const conStandard As String = "T12"

    'Fibre Start Cell constants
    Private Const conFibreCount As String = "S13"
    Private Const conFibreType As String = "U13"

    'Meter info cells
    Private Const conMeterAtA As String = "Q14"
    Private Const conMeterAtB As String = "W14"
    Private Const conMeterLink As String = "R15"
    Private Const conTerminalNameA As String = "Q15"
    Private Const conTerminalNameB As String = "W15"
    Private Const conConnectorTypeA As String = "Q17"
    Private Const conConnectorTypeB As String = "W17"
    Private Const conReferenceEndA As String = "Q18"
    Private Const conReferenceEndB As String = "W18"

    ' Cable information
    ' Measured Paramters
    Private Const conCableLength As String = "T18"
    Private Const conPropDelay As String = "T19"

    Private Const conTestDataHead As String = "A28"
    ''' <summary>
    ''' The whole header row from column A to Y; SetProtectSheet locks it as a single block.
    ''' </summary>
    Private Const conTestDataHeadRange As String = "A28:Y28"
    Private Const conFiberIDA As String = "A31"
    Private Const conFiberIDB As String = "B31"

    'Test/Messages of fibre link
    Private Const conLDTestFailColor As Long = 3
    ''' <summary>
    ''' These are Excel ColorIndex palette indices, not RGB values.
    ''' </summary>
    Private Const conLDRetestedColor As Long = 19
    Private Const conLDTestGainerColor As Long = 30
    ' Fiber Meter Unlinked
    Private Const conMeterUnlinkColor As Long = 15
    ' Input used for retested values

    Private LDTestFailColor As Long
    Private LDRetestedColor As Long
    Private LDTestGainerColor As Long
    ''' <summary>
    ''' ColorSemiAutoInput fills each active pass/fail parameter area. ColorKITSOutput fills the
    ''' statistics columns, but only when StatAnalysisRange returns True.
    ''' </summary>
    Private ColorSemiAutoInput As Excel.XlColorIndex
    Private ColorKITSOutput As Excel.XlColorIndex
    ' Meter color linked
    Private ColorAMeter As Excel.XlColorIndex
    Private ColorBMeter As Excel.XlColorIndex

    ''' <summary>
    ''' Target of every Locked, Protect and Unprotect call in this file. If it is not set, the
    ''' protection methods throw, and the Catch reports the error with the last check point reached.
    ''' </summary>
    Private m_LDSheet As Excel.Worksheet
    Private m_DataRow As Integer
    Private m_LDctlToolbar As ResourceManager
    ''' <summary>
    ''' Chooses which of the two update routines UpdateTestDataRange calls.
    ''' </summary>
    Private LDXmlExists As Boolean

    ''' <summary>
    ''' Holds the requested protection flag as set at the end of either protection method.
    ''' </summary>
    Private bSheetIsProtected As Boolean

    ''' <summary>
    ''' Supplies the meter and source serial-number cell addresses for terminals A and B, so those
    ''' locks follow the job-detail layout rather than constants in this file.
    ''' </summary>
    Private JobDetailCells As General.JobDetailCellData

    Private FibreCount As Excel.Range
    Private FibreType As Excel.Range
    Private ConnectorTypeA As Excel.Range
    Private ConnectorTypeB As Excel.Range
    Private ReferenceCords As Excel.Range
    Private FibreLengthPara As Excel.Range
    Private TotalSplicesPara As Excel.Range
    Private NumConnectorsPara As Excel.Range
    Private NumDevices As Excel.Range
    Private PropagationDelay As Excel.Range
    Private ReferenceEnd As Excel.Range
    Private TestDirection As Excel.Range

    ''' <summary>
    ''' These seven statistics columns form the block that FillPassFailMinMaxRange clears: from
    ''' MinMaxWavelen's first cell to row 4 of StatMaxORL.
    ''' </summary>
    Private MinMaxWavelen As LiveDataDataColumn
    Private StatMinLoss As LiveDataDataColumn
    Private StatAveLoss As LiveDataDataColumn
    Private StatMaxLoss As LiveDataDataColumn
    Private StatMinORL As LiveDataDataColumn
    Private StatAveORL As LiveDataDataColumn
    Private StatMaxORL As LiveDataDataColumn

    ''' <summary>
    ''' Each wrapper exposes a Range; the protection methods lock different subsets of these
    ''' columns.
    ''' </summary>
    Private FibreID1 As LiveDataDataColumn
    Private FibreID2 As LiveDataDataColumn
    Private FibreLength As LiveDataDataColumn
    Private NumberSplices As LiveDataDataColumn
    Private NumberConnectors As LiveDataDataColumn
    Private MemLocationA As LiveDataDataColumn
    Private MemLocationB As LiveDataDataColumn
    Private ID_TagA As LiveDataDataColumn
    Private ID_TagB As LiveDataDataColumn
    Private TestWavelength As LiveDataDataColumn
    Private FibreMaxLoss As LiveDataDataColumn
    Private ReferenceA As LiveDataDataColumn
    Private PowerB As LiveDataDataColumn
    Private LinkLossAtoB As LiveDataDataColumn
    Private ReferenceB As LiveDataDataColumn
    Private PowerA As LiveDataDataColumn
    Private LinkLossBtoA As LiveDataDataColumn
    Private LinkLossAverage As LiveDataDataColumn
    Private ILMargin As LiveDataDataColumn
    Private ReturnLossA As LiveDataDataColumn
    Private ReturnLossB As LiveDataDataColumn
    Private ORLMargin As LiveDataDataColumn
    Private PassFailTest As LiveDataDataColumn
    Private TestTime As LiveDataDataColumn
    Private FormulaPart As LiveDataDataColumn
    Private LocalReference As LiveDataDataColumn
    Private LocalPower As LiveDataDataColumn
    Private LocalReturnLoss As LiveDataDataColumn

    Private Power1 As LiveDataDataColumn
    Private Reference1 As LiveDataDataColumn
    Private Power2 As LiveDataDataColumn
    Private Reference2 As LiveDataDataColumn
    Private ReturnLoss1 As LiveDataDataColumn
    Private ReturnLoss2 As LiveDataDataColumn

    ''' <summary>
    ''' The password must match the one used by the Protect calls below, or Excel raises an error on
    ''' Unprotect.
    ''' </summary>
    Public Sub UnProtectSheet()
        m_LDSheet.Unprotect(Password:="<sheet-password>")
    End Sub

    ''' <summary>
    ''' A lighter form of SetProtectSheet. It locks the computed columns, and locks the reference,
    ''' power and return-loss input columns only when bProtect is True. It leaves the header row,
    ''' the serial-number cells and the light-blue columns unlocked.
    ''' </summary>
    Public Sub SetProtectDateTime(ByVal bProtect As Boolean)
        Dim str As String = ""

        Try

            ' Unlocking everything first resets the previous call's locks. A call with False
            ' therefore reopens input columns that an earlier call with True had locked.
            m_LDSheet.Cells.Locked = False

            If bProtect Then
                Me.ReferenceA.Range.Locked = True
                Me.PowerB.Range.Locked = True
                Me.ReferenceB.Range.Locked = True
                Me.PowerA.Range.Locked = True
                Me.ReturnLossA.Range.Locked = True
                Me.ReturnLossB.Range.Locked = True
            End If
            ' Each str check point records the last group reached; it is appended to the error
            ' text so a failure shows where it stopped.
            str = "Check point 5"

            Me.LinkLossAtoB.Range.Locked = True
            Me.LinkLossBtoA.Range.Locked = True
            Me.LinkLossAverage.Range.Locked = True

            Me.ILMargin.Range.Locked = True
            Me.ORLMargin.Range.Locked = True

            Me.PassFailTest.Range.Locked = True

            Me.TestTime.Range.Locked = True
            str = "Check point 6"

            Me.FormulaPart.Range.Locked = True
            str = "Check point 7"

            ' Protect runs whatever bProtect is, so the sheet always ends protected; bProtect only
            ' decides whether the six input columns are locked. UserInterfaceOnly is not kept when
            ' the workbook is reopened, so protection has to be applied again after opening.
            m_LDSheet.Protect(Password:="<sheet-password>", DrawingObjects:=True, Contents:=True, Scenarios:=True, UserInterfaceOnly:=True)

        Catch ex As Exception
            WelsaNix.General.GerrorMessenger(ModNum, 63, ex.Message & vbCrLf & str)
        End Try

        ' Assigned after the Try, so the flag takes the requested value even when an exception
        ' stopped the locking partway.
        bSheetIsProtected = bProtect

    End Sub

    ''' <summary>
    ''' The full locking pass: header row, serial-number cells and light-blue columns are always
    ''' locked, the input columns depend on bProtect, and the computed columns are always locked.
    ''' </summary>
    Public Sub SetProtectSheet(ByVal bProtect As Boolean)
        Dim str As String = ""

        Try

            m_LDSheet.Cells.Locked = False
            str = "Check point 1"

            m_LDSheet.Range(conTestDataHeadRange).Locked = True
            str = "Check point 2"

            'Cable information test data values columns
            'Fibre ID (fibre number) is row 29; end A and end B
            'locations are columns B, C
            With JobDetailCells

                'meter details cells
                m_LDSheet.Range(.TerminalA1.MeterSN.Address).Locked = True
                ' Addresses are read from JobDetailCells; if it is not populated, the With block
                ' throws and the error shows Check point 2.
                m_LDSheet.Range(.TerminalB1.MeterSN.Address).Locked = True

                'source details cells
                m_LDSheet.Range(.TerminalA1.SourceSN.Address).Locked = True
                m_LDSheet.Range(.TerminalB1.SourceSN.Address).Locked = True

            End With
            str = "Check point 3"

            ' light blue cells
            With Me
                ' The memory-location, ID-tag, wavelength and max-loss columns are locked in this
                ' method whatever bProtect is.
                .MemLocationA.Range.Locked = True
                .MemLocationB.Range.Locked = True

                .ID_TagA.Range.Locked = True
                .ID_TagB.Range.Locked = True

                .TestWavelength.Range.Locked = True
                .FibreMaxLoss.Range.Locked = True
            End With
            str = "Check point 4"

            ' The same bProtect-dependent group as in SetProtectDateTime.
            If bProtect Then
                Me.ReferenceA.Range.Locked = True
                Me.PowerB.Range.Locked = True
                Me.ReferenceB.Range.Locked = True
                Me.PowerA.Range.Locked = True
                Me.ReturnLossA.Range.Locked = True
                Me.ReturnLossB.Range.Locked = True
            End If
            str = "Check point 5"

            Me.LinkLossAtoB.Range.Locked = True
            Me.LinkLossBtoA.Range.Locked = True
            Me.LinkLossAverage.Range.Locked = True

            Me.ILMargin.Range.Locked = True
            Me.ORLMargin.Range.Locked = True

            Me.PassFailTest.Range.Locked = True

            Me.TestTime.Range.Locked = True
            str = "Check point 6"

            Me.FormulaPart.Range.Locked = True
            str = "Check point 7"

            m_LDSheet.Protect(Password:="<sheet-password>", DrawingObjects:=True, Contents:=True, Scenarios:=True, UserInterfaceOnly:=True)

        Catch ex As Exception
            WelsaNix.General.GerrorMessenger(ModNum, 63, ex.Message & vbCrLf & str)
        End Try

        bSheetIsProtected = bProtect

    End Sub

    'filling now part of analysis
    Public Sub FillPassFailMinMaxRange()
        ' Works in two separately guarded phases. The first fills the parameter slots for each
        ' configured wavelength and blanks the rest. The second clears the statistics block and
        ' refills it when analysis applies. A failure in the first phase does not stop the second.
        Dim i As Integer
        Dim iCurRow As Integer

        Dim rLDMinMaxLocal As Excel.Range

        Dim strCalled As String = ""
        With General.KitsApplication
            .EnableEvents = False
            Try

                ' PassFailParas is used with slots 0 to 3. With 2 wavelengths, slots 0 and 1 are
                ' filled here and the loop below blanks slots 2 and 3.
                For i = 0 To ThisWorkbook.m_Settings.NumOfWavelength - 1

                    PassFailParas(i).Wavelength.Value = ThisWorkbook.m_Settings.Wavelength(i)

                    ' In simple-limit mode the component loss cells are blanked. The limit cell
                    ' becomes just the per-wavelength SimpleLimit constant, and the ORL cell takes
                    ' SimpleLimitR.
                    If ThisWorkbook.m_Settings.PassFail.PassFailFormula = 2 Then 'KITS
                        strCalled = "Standard: Simple Limit - " & i

                        PassFailParas(i).FiberAttenuation.Value = ""
                        PassFailParas(i).SpliceLoss.Value = ""
                        PassFailParas(i).ConnectorLoss.Value = ""
                        PassFailParas(i).ConnectorLossOther.Value = ""
                        PassFailParas(i).DeviceLoss.Value = ""
                        PassFailParas(i).Uncertainty.Value = ""
                        PassFailParas(i).MaxLossFormula.Value = ""

                        PassFailParas(i).ORLFormula.Value = ThisWorkbook.m_Settings.PassFail.WL(i).SimpleLimitR
                        PassFailParas(i).LimitFormula.Formula = ThisWorkbook.f.Num(ThisWorkbook.m_Settings.PassFail.WL(i).SimpleLimit)

                    Else

                        ' Records the formula type and standard index so an error message
                        ' identifies the configuration being applied.
                        strCalled = "Standard: (" & ThisWorkbook.m_Settings.PassFail.PassFailFormula & ", " & _
                                            ThisWorkbook.m_Settings.PassFail.iStandardIndex & ") - " & i

                        PassFailParas(i).FiberAttenuation.Value = ThisWorkbook.m_Settings.PassFail.WL(i).FA
                        PassFailParas(i).SpliceLoss.Value = ThisWorkbook.m_Settings.PassFail.SL
                        PassFailParas(i).ConnectorLoss.Value = ThisWorkbook.m_Settings.PassFail.CT
                        PassFailParas(i).ConnectorLossOther.Value = ThisWorkbook.m_Settings.PassFail.CL
                        PassFailParas(i).DeviceLoss.Value = ThisWorkbook.m_Settings.PassFail.DL
                        PassFailParas(i).Uncertainty.Value = ThisWorkbook.m_Settings.PassFail.UA

                        ' The customer max loss is shown only for channel tests; link tests leave
                        ' that cell blank.
                        If ThisWorkbook.m_Settings.PassFail.ChanLinkTest = LossTestType.Channel Then
                            PassFailParas(i).MaxLossFormula.Value = ThisWorkbook.m_Settings.PassFail.WL(i).ML
                        Else
                            PassFailParas(i).MaxLossFormula.Value = ""
                        End If

                        PassFailParas(i).ORLFormula.Value = ThisWorkbook.m_Settings.PassFail.WL(i).OL
                        ' BuildOptParaMaxLoss reads FiberAttenuation back from this slot, so the
                        ' attenuation must be written (as above) before the formula is built.
                        PassFailParas(i).LimitFormula.Formula = BuildOptParaMaxLoss(i)

                    End If

                    strCalled = "PassFail Parameters: formatting - " & i
                    ' The same two-decimal format applies in both modes.
                    PassFailParas(i).LimitFormula.NumberFormat = ThisWorkbook.f.Num(0, 2)

                    'colour in cell box
                    PassFailParas(i).Area.Interior.ColorIndex = ColorSemiAutoInput

                    ' Update the special border
                    PassFailParas(i).FiberAttenuation.Borders(Excel.XlBordersIndex.xlEdgeBottom).Weight = 3
                    PassFailParas(i).FiberAttenuation.Borders(Excel.XlBordersIndex.xlEdgeBottom).ColorIndex = Excel.XlColorIndex.xlColorIndexAutomatic

                    PassFailParas(i).LimitFormula.Borders(Excel.XlBordersIndex.xlEdgeTop).Weight = 3
                    PassFailParas(i).LimitFormula.Borders(Excel.XlBordersIndex.xlEdgeTop).ColorIndex = Excel.XlColorIndex.xlColorIndexAutomatic
                Next

                strCalled = "Clear extra parameters"
                ' This loop clears the slots left over when fewer than four wavelengths are
                ' configured. With NumOfWavelength = 4 it runs zero times; with 1 it clears slots
                ' 1 to 3.
                For iCurRow = ThisWorkbook.m_Settings.NumOfWavelength To 3
                    'blank out formulae parameters
                    PassFailParas(iCurRow).Wavelength.Value = ""
                    PassFailParas(iCurRow).FiberAttenuation.Value = ""
                    PassFailParas(iCurRow).SpliceLoss.Value = ""
                    PassFailParas(iCurRow).ConnectorLoss.Value = ""
                    PassFailParas(iCurRow).ConnectorLossOther.Value = ""
                    PassFailParas(iCurRow).DeviceLoss.Value = ""
                    PassFailParas(iCurRow).Uncertainty.Value = ""

                    PassFailParas(iCurRow).LimitFormula.Value = ""

                    PassFailParas(iCurRow).MaxLossFormula.Value = ""
                    PassFailParas(iCurRow).ORLFormula.Value = ""

                    'colour in cell box
                    PassFailParas(iCurRow).Area.Interior.ColorIndex = Excel.XlColorIndex.xlColorIndexNone

                    ' Update the special border
                    PassFailParas(iCurRow).FiberAttenuation.Borders(Excel.XlBordersIndex.xlEdgeBottom).LineStyle = 0

                    PassFailParas(iCurRow).LimitFormula.Borders(Excel.XlBordersIndex.xlEdgeTop).LineStyle = 0
                Next
            Catch e As Exception
                WelsaNix.General.GerrorMessenger(ModNum, 1, e.Message & vbLf & vbLf & strCalled)
            Finally
                ' Events are re-enabled even after a failure, so the workbook is not left with
                ' events off.
                .EnableEvents = True
            End Try

            Try

                'LiveData wavelength output
                rLDMinMaxLocal = .Range(MinMaxWavelen.Range(1, 1).Address, StatMaxORL.Range(4, 1).Address)
                'clear up range
                rLDMinMaxLocal.Value = ""
                ' The block is cleared and uncoloured on every call before the optional refill, so
                ' wavelength labels left over from an earlier, larger wavelength count disappear.
                rLDMinMaxLocal.Interior.ColorIndex = Excel.XlColorIndex.xlColorIndexNone

                strCalled = "ColorIndex = Excel.XlColorIndex.xlColorIndexNone"

                ' Only when StatAnalysisRange returns True are the statistics columns coloured and
                ' the wavelength labels written; otherwise the block stays blank.
                If StatAnalysisRange() = True Then

                    MinMaxWavelen.Range.Interior.ColorIndex = ColorKITSOutput
                    StatMinLoss.Range.Interior.ColorIndex = ColorKITSOutput
                    StatAveLoss.Range.Interior.ColorIndex = ColorKITSOutput
                    StatMaxLoss.Range.Interior.ColorIndex = ColorKITSOutput
                    StatMinORL.Range.Interior.ColorIndex = ColorKITSOutput
                    StatAveORL.Range.Interior.ColorIndex = ColorKITSOutput
                    StatMaxORL.Range.Interior.ColorIndex = ColorKITSOutput

                    strCalled = "ColorIndex = ColorKITSOutput"

                    For i = 0 To ThisWorkbook.m_Settings.NumOfWavelength - 1
                        ' Range(row, column) on a column range is 1-based, so wavelength index i
                        ' goes to row i + 1.
                        MinMaxWavelen.Range(i + 1, 1).Value = ThisWorkbook.m_Settings.Wavelength(i)
                    Next

                    strCalled = "ColorIndex = Ok"
                End If

            Catch e As Exception
                WelsaNix.General.GerrorMessenger(ModNum, 2, e.Message & vbLf & vbLf & strCalled)
            Finally
                .EnableEvents = True
            End Try
        End With

    End Sub


#Region "Build/modify pass/fail formulae"

    'New method of 'K' Factor calculation, bug fix 8661
    Private Function BuildKFactor(ByRef bIECStandard As Boolean, ByRef bChannel As Boolean) As Double
        ' Returns the connector allowance added to the max-loss formula, and reports through ByRef
        ' flags whether the standard is IEC and whether the test is a channel test. It only ever
        ' sets bIECStandard to True, so callers must pass False. Example, non-IEC: 2 connectors,
        ' NumFilter of the cords = 2, CT 0.75 gives (2 - 1) * 0.75 = 0.75.
        Dim standard As WelsaNix.LTStandards

        Dim dRes As Double
        Dim numConnectors As Integer

        dRes = 0
        Try
            With ThisWorkbook.m_Settings
                ' A negative index skips the IEC branch entirely. bIECStandard stays False and
                ' bChannel is left untouched, so the non-IEC rule below applies.
                If .PassFail.iStandardIndex >= 0 Then
                    standard = ThisWorkbook.m_uimanager.GetStandard(.PassFail.iStandardIndex)

                    bChannel = (.PassFail.ChanLinkTest = LossTestType.Channel)

                    ' InStr returns 0 when the text is absent, so a positive result means the
                    ' standard name contains "IEC".
                    If InStr(standard.StandardName, "IEC") > 0 Then
                        bIECStandard = True
                        ' The tests run in order: numeric result 1, then the text "e3", then
                        ' numeric result 3, and anything else gives 0. A cords value matching an
                        ' earlier test never reaches the later ones.
                        If WelsaNix.General.NumFilter(ThisWorkbook.m_CableDetails.ReferenceCords) = 1 Then
                            ' Start end reference
                            dRes = 2 * .PassFail.CT
                        ElseIf InStr(ThisWorkbook.m_CableDetails.ReferenceCords, "e3") > 0 Then
                            If bChannel Then
                                dRes = 0
                            Else
                                dRes = 2 * .PassFail.CT
                            End If
                        ElseIf WelsaNix.General.NumFilter(ThisWorkbook.m_CableDetails.ReferenceCords) = 3 Then
                            ' Example: CT 0.75 and ReferenceLoss 0.3 give 2 * 0.45 = 0.9. If
                            ' ReferenceLoss exceeds CT the result is negative; the IEC path does
                            ' not clamp it, but BuildOptParaMaxLoss adds K only when it is
                            ' positive.
                            dRes = 2 * (.PassFail.CT - standard.ReferenceLoss)
                        Else
                            dRes = 0
                        End If
                    End If
                End If

                If bIECStandard = False Then
                    numConnectors = ThisWorkbook.m_CableDetails.NumberOfConnectors
                    ' The allowance is capped at two connectors, so 5 connectors with cords result
                    ' 1 still gives 2 * CT.
                    If numConnectors > 2 Then numConnectors = 2

                    If InStr(ThisWorkbook.m_CableDetails.ReferenceCords, "e3") > 0 Then
                        dRes = numConnectors * .PassFail.CT
                    Else
                        Select Case WelsaNix.General.NumFilter(ThisWorkbook.m_CableDetails.ReferenceCords)
                            Case 1
                                dRes = numConnectors * .PassFail.CT
                            Case 2
                                dRes = (numConnectors - 1) * .PassFail.CT
                            Case 3
                                dRes = 0
                            Case Else
                                dRes = 0
                        End Select
                    End If

                    ' Clamps the non-IEC result at zero. For example, 0 connectors with cords
                    ' result 2 gives -CT, which becomes 0.
                    If dRes < 0 Then dRes = 0
                End If

            End With

            Return dRes
        Catch ex As Exception
            WelsaNix.General.GerrorMessenger(ModNum, 60, ex.Message)
            ' On error the K factor is 0, so the formula is built without a K term.
            Return 0
        End Try
    End Function

    ', Total New formula will look as follows :Loss = all loss out of limit (S17), 'average loss above kfactor' 
    '(K17)[excluding any loss that blongs to Kfactor], and then checks whether: Min(loss “ Kfactor ,0)

    ' Max loss = Fibre attenuation x length of connection + (number of splice x loss per splice)+ Kfactor, if Kfactor >0
    ' = Fibre attenuation x length of connection + (number of splice x loss per splice), if Kfactor <0
    Private Function BuildOptParaMaxLoss(ByVal i As Integer) As String
        ' Builds Excel formula text of the form "=K+FA·unit*length+SL*splices+CL*n+DL*devices".
        ' Example, non-IEC: K 0.75, 4 connectors (n = 2), 3 splices, 1 device gives "=0.75+" then
        ' the attenuation term, then "SL*3+CL*2+DL*1", with each rate formatted by f.Num.
        Dim strRes As String
        Dim strFAttn As String

        Dim bIECStandard As Boolean ' IEC Standard

        Dim sK As String
        Dim kFactor As Double
        Dim bChannelTest As Boolean

        strRes = ""
        strFAttn = ""
        sK = ""

        Try
            kFactor = BuildKFactor(bIECStandard, bChannelTest)  ' Step1
            ' The K term is added only when positive; a zero or negative K is left out rather than
            ' subtracted.
            If kFactor > 0 Then
                strRes = strRes & ThisWorkbook.f.Num(kFactor) & "+"
            End If

            'Fibre Attenuation x Cable Length
            strFAttn = ThisWorkbook.f.Num(PassFailParas(i).FiberAttenuation.Value)
            ' UnitConvert's text is concatenated directly between the attenuation number and
            ' "*length", so it must form valid formula syntax in that position.
            strFAttn = strFAttn & ThisWorkbook.f.UnitConvert
            strRes = strRes & strFAttn & "*" & ThisWorkbook.f.Num(ThisWorkbook.m_CableDetails.FibreCableLength) & "+"

            'Number of Splices Loss
            strRes = strRes & ThisWorkbook.f.Num(ThisWorkbook.m_Settings.PassFail.SL) & "*" & _
                                      ThisWorkbook.m_CableDetails.TotalSplices & "+"


            ' Add 'CL * number of connectors' to the formula. One exception is ref e3 channel test
            If bIECStandard And bChannelTest Then
                ' CL * number of connectors
                strRes = strRes & ThisWorkbook.f.Num(ThisWorkbook.m_Settings.PassFail.CL) & "*" & _
                                   ThisWorkbook.m_CableDetails.NumberOfConnectors & "+"
            Else
                ' ' Leave one connector loss out : note, by default, NumberOfConnectors=2
                Dim nConn As Integer ' number of connectors left after subtracting 2
                ' Outside an IEC channel test, two connectors are left out of the CL term.
                ' Example: 3 connectors gives CL * 1, and 1 connector is clamped to CL * 0.
                nConn = ThisWorkbook.m_CableDetails.NumberOfConnectors - 2
                If nConn < 0 Then nConn = 0
                strRes = strRes & ThisWorkbook.f.Num(ThisWorkbook.m_Settings.PassFail.CL) & "*" & _
                                  nConn & "+"
            End If

            '"K Factor"
            'Device loss (that does not include anything for calibration)
            sK = ThisWorkbook.f.Num(ThisWorkbook.m_Settings.PassFail.DL) & "*" & ThisWorkbook.m_CableDetails.NumberOfDevices
            'Customer Max Loss
            strRes = strRes & sK
            ' The leading "=" makes Excel treat the string as a formula when it is assigned to
            ' LimitFormula.Formula. The empty string returned on error clears that cell instead.
            Return "=" & strRes

        Catch ex As Exception
            WelsaNix.General.GerrorMessenger(ModNum, 93, ex.Message)
            Return ""
        End Try

    End Function

#End Region


#End Region

    ''' <summary>
    ''' Dispatches on LDXmlExists, so the flag must be set before this is called.
    ''' </summary>
    Public Sub UpdateTestDataRange()

        If LDXmlExists Then
            UpdateTestDataRangeXML()
        Else
            UpdateTestDataRangeNoXML()
        End If

    End Sub


End Class
End Namespace
