' Fills a live-data worksheet from the workbook's settings and cable details.
' FillPassFailMinMaxRange writes one row of pass/fail parameters per configured wavelength and
' builds a loss-limit formula for each from the loss coefficients, cable length, splice, connector
' and device counts. It then blanks the rows left over for unused wavelengths and resets the
' min/max/average statistics block. UpdateTestDataRange rebinds each test-data column to the cells
' under its XML-mapped header, sizes them to one row per fibre per wavelength, then draws
' separator borders and applies column colours. Each failure point reports to GerrorMessenger with
' its own code, 1 to 4.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports LorraTra
Imports LanreLix.KIDotNetDriverDB
Imports System.Runtime.InteropServices
Imports LanreLix.KIDotNetDriverDB.KIDotNetLDCom
Imports LorraTra.General

Namespace SelvaRo
Partial Public Class LiveDatacells
    Const MaxLengthLimit As String = "G14"
    'Rev 1.0

    Private LDTestFailColor As Long
    Private LDRetestedColor As Long
    'Rev 2.0 change 3
    Private Const conLDTestFailColor As Long = 3
    Private Const conLDRetestedColor As Long = 19
    'Rev 2.0 change 4
    Private Const conMeterUnlinkColor As Long = 15
    ''' <summary>
    ''' Fill colour for the statistics block; FillPassFailMinMaxRange applies it only when
    ''' StatAnalysisRange returns True.
    ''' </summary>
    Private ColorKITSOutput As Excel.XlColorIndex
    Private ColorAMeter As Excel.XlColorIndex
    Private ColorBMeter As Excel.XlColorIndex

    Dim m_DataRow As Integer
    'define a new resource manager
    Private LDXmlExists As Boolean

    Private ReferenceMethod As Excel.Range
    Private FibreLength As Excel.Range
    Private TotalSplices As Excel.Range
    Private NumConnectors As Excel.Range
    Private NumDevices As Excel.Range

    Private PropagationDelay As Excel.Range
    Private ReferenceType As Excel.Range
    Private TestDirection As Excel.Range

    Private LocalReference As LiveDataDataColumn
    Private LocalPower As LiveDataDataColumn
    Private LocalReturnLoss As LiveDataDataColumn

#Region "Called by TestData"

    ''' <summary>
    ''' Runs two independent stages: the per-wavelength parameter rows, then the statistics block,
    ''' so a failure in the first still lets the second run.
    ''' </summary>
    Public Sub FillPassFailMinMaxRange()
        Dim counter As Integer

        Dim lDatabaseSel As String = ""
        ' Excel event handlers are switched off while many cells are written, so sheet change
        ' handlers do not fire for each write; both Finally blocks turn them back on.
        KitsApplication.EnableEvents = False
        Try
            ' Row index matches the wavelength index, so PassFailParas(0) holds the first
            ' configured wavelength.
            For counter = 0 To ThisWorkbook.m_Settings.NumOfWavelength - 1 'show the tab for the # of sets
                PassFailParas(counter).Wavelength.Value = ThisWorkbook.m_Settings.Wavelength(counter)
                ' 12/22
                'Check if Simple Limit is being used
                If ThisWorkbook.m_Settings.PassFail.PassFailFormula = LorraTra.LossTestType.lttSimpleLimit Then
                    'Set the FA,SL...UA's to blank
                    PassFailParas(counter).FiberAttenuation.Value = ""
                    PassFailParas(counter).SpliceLoss.Value = ""
                    PassFailParas(counter).ConnectorLoss.Value = ""
                    PassFailParas(counter).ConnectorLossOther.Value = ""
                    PassFailParas(counter).DeviceLoss.Value = ""
                    PassFailParas(counter).Uncertainty.Value = ""
                    PassFailParas(counter).MaxLossFormula.Value = ""
                    ' Even in simple-limit mode the ORL column keeps a value, taken from the
                    ' per-wavelength SimpleLimitR setting.
                    PassFailParas(counter).ORLFormula.Value = ThisWorkbook.m_Settings.PassFail.WL(counter).SimpleLimitR

                    ' No leading "=" here, so the limit cell receives a plain value rather than a
                    ' formula.
                    lDatabaseSel = ThisWorkbook.f.get_Num(ThisWorkbook.m_Settings.PassFail.WL(counter).SimpleLimit)
                Else
                    PassFailParas(counter).FiberAttenuation.Value = ThisWorkbook.m_Settings.PassFail.WL(counter).FA
                    PassFailParas(counter).SpliceLoss.Value = ThisWorkbook.m_Settings.PassFail.SL
                    PassFailParas(counter).ConnectorLoss.Value = ThisWorkbook.m_Settings.PassFail.CT
                    PassFailParas(counter).ConnectorLossOther.Value = ThisWorkbook.m_Settings.PassFail.CL
                    PassFailParas(counter).DeviceLoss.Value = ThisWorkbook.m_Settings.PassFail.DL
                    PassFailParas(counter).Uncertainty.Value = ThisWorkbook.m_Settings.PassFail.UA
                    ' Max loss is only filled for a channel/link test; any other mode leaves it
                    ' blank.
                    If ThisWorkbook.m_Settings.PassFail.ChanLinkTest = LorraTra.LossTestType.lttChanlinkTest Then
                        PassFailParas(counter).MaxLossFormula.Value = ThisWorkbook.m_Settings.PassFail.WL(counter).ML
                    Else
                        PassFailParas(counter).MaxLossFormula.Value = ""
                    End If
                    PassFailParas(counter).ORLFormula.Value = ThisWorkbook.m_Settings.PassFail.WL(counter).OL

                    ' FA is read back from the cell just written, so a value CDbl cannot convert
                    ' throws, and the catch shows the formula built so far.
                    lDatabaseSel = "=" & ThisWorkbook.f.get_Num(CDbl(PassFailParas(counter).FiberAttenuation.Value))
                    ' The FA term gets one of three multipliers chosen by LengthUnit and Excel's
                    ' xlMetric setting; with LengthUnit True on a metric system no multiplier is
                    ' added.
                    If ThisWorkbook.m_CableDetails.LengthUnit Then
                        If Not KitsApplication.International(Excel.XlApplicationInternational.xlMetric) Then
                            lDatabaseSel = lDatabaseSel & "*" & ThisWorkbook.f.get_Num(1.60934)
                        End If
                    Else
                        If KitsApplication.International(Excel.XlApplicationInternational.xlMetric) Then
                            lDatabaseSel = lDatabaseSel & "*" & ThisWorkbook.f.get_Num(0.001) '1.000 'could change
                        Else
                            lDatabaseSel = lDatabaseSel & "*" & ThisWorkbook.f.get_Num(0.000305) '0.0003048 'could change
                        End If
                    End If
                    ' Each term ends with "+", so the formula always closes with the UA term
                    ' appended at the end.
                    lDatabaseSel = lDatabaseSel & "*" & ThisWorkbook.f.get_Num(ThisWorkbook.m_CableDetails.FibreCableLength) & "+"
                    lDatabaseSel = lDatabaseSel & ThisWorkbook.f.get_Num(ThisWorkbook.m_Settings.PassFail.SL) & "*" & ThisWorkbook.m_CableDetails.TotalSplices & "+"

                    Dim lreferencedigit As Integer = 0

                    ' The first character of ReferenceMethod, if it is a digit, sets how many end
                    ' connectors are left out of the count: "1" gives 0 and "3" gives 2; an empty
                    ' or non-digit method gives 0.
                    If Len(ThisWorkbook.m_CableDetails.ReferenceMethod) > 0 Then
                        If IsNumeric(Left(ThisWorkbook.m_CableDetails.ReferenceMethod, 1)) Then
                            lreferencedigit = CInt(Left(ThisWorkbook.m_CableDetails.ReferenceMethod, 1)) - 1
                        End If
                    End If
                    ' Caps the offset at 2, so a leading "5" is treated like "3" and never removes
                    ' more than the two end connectors.
                    If lreferencedigit > 2 Then
                        lreferencedigit = 2
                    End If
                    ' The subtraction is evaluated before the "&" joins, so the count itself goes
                    ' into the text: 2 connectors with offset 1 gives CT*1.
                    If ThisWorkbook.m_CableDetails.NumberOfConnectors <= 2 Then
                        lDatabaseSel = lDatabaseSel & ThisWorkbook.f.get_Num(ThisWorkbook.m_Settings.PassFail.CT) & "*" & ThisWorkbook.m_CableDetails.NumberOfConnectors - lreferencedigit & "+"
                    Else
                        ' Above two connectors, the two end ones use CT and the rest use CL; with
                        ' 4 connectors and offset 1 this gives CT*1 + CL*2.
                        lDatabaseSel = lDatabaseSel & ThisWorkbook.f.get_Num(ThisWorkbook.m_Settings.PassFail.CT) & "*" & 2 - lreferencedigit & " + " & ThisWorkbook.f.get_Num(ThisWorkbook.m_Settings.PassFail.CL) & "*" & ThisWorkbook.m_CableDetails.NumberOfConnectors - 2 & "+"
                    End If

                    ' Example: FA 0.35, length 2 with no multiplier, SL 0.1 with 1 splice, CT 0.75
                    ' with 2 connectors and offset 0, DL 0.3 with 0 devices and UA 0 yields
                    ' =0.35*2+0.1*1+0.75*2+0.3*0+0, which evaluates to 2.3.
                    lDatabaseSel = lDatabaseSel & ThisWorkbook.f.get_Num(ThisWorkbook.m_Settings.PassFail.DL) & "*" & ThisWorkbook.m_CableDetails.NumberOfDevices & "+"
                    lDatabaseSel = lDatabaseSel & ThisWorkbook.f.get_Num(ThisWorkbook.m_Settings.PassFail.UA)

                End If

                ' The number format is set before the formula, so the computed limit shows with
                ' the chosen decimal format.
                PassFailParas(counter).LimitFormula.NumberFormat = ThisWorkbook.f.get_Num(0, 2)
                PassFailParas(counter).LimitFormula.Formula = lDatabaseSel
                ' Cleared so an error on a later wavelength reports only that wavelength's partial
                ' formula.
                lDatabaseSel = ""
                'don't let the user change the color 12/22/2003
                'Rev 1.1
                PassFailParas(counter).Area.Interior.ColorIndex = ColorSemiAutoInput
                'Rev 1.1
                'there is a bug in 8.0 where the color is lost when changing tabs
                PassFailParas(counter).LimitFormula.Borders(Excel.XlBordersIndex.xlEdgeTop).Weight = 3
                PassFailParas(counter).LimitFormula.Borders(Excel.XlBordersIndex.xlEdgeTop).ColorIndex = Excel.XlColorIndex.xlColorIndexAutomatic
            Next

            ' Blanks the leftover rows up to index 3: with 2 wavelengths rows 2 and 3 are cleared;
            ' with 4 the loop does not run.
            For counter = ThisWorkbook.m_Settings.NumOfWavelength To 3
                PassFailParas(counter).Wavelength.Value = ""
                PassFailParas(counter).FiberAttenuation.Value = ""
                PassFailParas(counter).SpliceLoss.Value = ""
                PassFailParas(counter).ConnectorLoss.Value = ""
                PassFailParas(counter).ConnectorLossOther.Value = ""
                PassFailParas(counter).DeviceLoss.Value = ""
                PassFailParas(counter).Uncertainty.Value = ""
                PassFailParas(counter).LimitFormula.Value = ""
                PassFailParas(counter).MaxLossFormula.Value = ""
                PassFailParas(counter).ORLFormula.Value = ""
                ' Unused rows lose both the fill colour and the heavy top border set for active
                ' rows.
                PassFailParas(counter).Area.Interior.ColorIndex = Excel.XlColorIndex.xlColorIndexNone
                PassFailParas(counter).LimitFormula.Borders(Excel.XlBordersIndex.xlEdgeTop).Weight = Excel.XlBorderWeight.xlThin
            Next

        Catch ex As Exception
            ' Code 1; the partial formula text is appended to help find the term that failed.
            GerrorMessenger(ModNum, 1, ex.Message & vbLf & vbLf & lDatabaseSel)
        Finally
            KitsApplication.EnableEvents = True
        End Try

        ' The statistics block is always cleared first, then refilled only if StatAnalysisRange
        ' returns True.
        Try
            Dim InsertRange As Excel.Range
            ' Builds one rectangle from the first cell of MinMaxWavelen to the fourth row of
            ' MaxORL, covering the four wavelength rows of every statistics column.
            InsertRange = KitsApplication.Range(MinMaxWavelen.Range.Item(1, 1).Address, MaxORL.Range.Item(4, 1).Address)
            InsertRange.Value = ""
            'Rev 2.0 change 4
            InsertRange.Interior.ColorIndex = Excel.XlColorIndex.xlColorIndexNone
            ' lDatabaseSel now serves as a progress marker, so the error message shows the last
            ' colouring step reached.
            lDatabaseSel = "ColorIndex = Excel.XlColorIndex.xlColorIndexNone"
            'End Rev 2.0 change
            If StatAnalysisRange() Then
                'Rev 1.0
                MinMaxWavelen.Range.Interior.ColorIndex = ColorKITSOutput
                MinLoss.Range.Interior.ColorIndex = ColorKITSOutput
                AveLoss.Range.Interior.ColorIndex = ColorKITSOutput
                MaxLoss.Range.Interior.ColorIndex = ColorKITSOutput
                MinORL.Range.Interior.ColorIndex = ColorKITSOutput
                AveORL.Range.Interior.ColorIndex = ColorKITSOutput
                MaxORL.Range.Interior.ColorIndex = ColorKITSOutput
                lDatabaseSel = "ColorIndex = ColorKITSOutput"
                ' Only the wavelength labels are written here; cells for unused wavelengths stay
                ' blank from the clear above.
                For counter = 0 To ThisWorkbook.m_Settings.NumOfWavelength - 1
                    MinMaxWavelen.Range(counter + 1, 1).Value = ThisWorkbook.m_Settings.Wavelength(counter)
                Next
                'rev 1.0
                lDatabaseSel = "ColorIndex = Ok"
            End If
        Catch ex As Exception
            ' Code 2 marks a failure in the statistics block stage.
            GerrorMessenger(ModNum, 2, ex.Message & vbLf & vbLf & lDatabaseSel)
        Finally
            KitsApplication.EnableEvents = True
        End Try

    End Sub
    ''' <summary>
    ''' LDXmlExists selects between binding to the XML map and the other layout.
    ''' </summary>
    Public Sub UpdateTestDataRange()
        If LDXmlExists Then
            UpdateTestDataRangeXML()
        Else
            UpdateTestDataRangeNoXML()
        End If
    End Sub
    Private Sub UpdateTestDataRangeXML()
        ' Element names use _x0020_, the XML name encoding of a space.
        Const lXMLPath As String = "/KITS/Test_x0020_Data/"
        Dim lTestData As Excel.Range
        ' One data row per fibre per wavelength: 12 fibres with 2 wavelengths give 24 rows.
        Dim lRowCount As Integer = ThisWorkbook.m_CableDetails.FibreCount * ThisWorkbook.m_Settings.NumOfWavelength

        Try
            ' XmlMapQuery returns the mapped header cell; the column range runs from the cell
            ' below it down lRowCount rows, so with a header in row 5 and 24 rows it spans rows 6
            ' to 29. A count of 0 makes the range cover the header and the cell below it.
            lTestData = m_LDSheet.XmlMapQuery(lXMLPath & "Fibre_x0020_Index1")
            FibreIndex1.Range = KitsApplication.Range(lTestData.Offset(1, 0), lTestData.Offset(lRowCount, 0))
            lTestData = m_LDSheet.XmlMapQuery(lXMLPath & "Fibre_x0020_Index2")
            FibreIndex2.Range = KitsApplication.Range(lTestData.Offset(1, 0), lTestData.Offset(lRowCount, 0))
            lTestData = m_LDSheet.XmlMapQuery(lXMLPath & "Test_x0020_Wavelength")
            TestWavelength.Range = KitsApplication.Range(lTestData.Offset(1, 0), lTestData.Offset(lRowCount, 0))
            lTestData = m_LDSheet.XmlMapQuery(lXMLPath & "A_x0020_Ref")
            ReferenceA.Range = KitsApplication.Range(lTestData.Offset(1, 0), lTestData.Offset(lRowCount, 0))
            ' Every numeric measurement column gets the same two-decimal format; index,
            ' wavelength, pass/fail and time columns keep their own.
            ReferenceA.Range.NumberFormat = ThisWorkbook.f.get_Num(0, 2)
            lTestData = m_LDSheet.XmlMapQuery(lXMLPath & "B_x0020_Power")
            PowerB.Range = KitsApplication.Range(lTestData.Offset(1, 0), lTestData.Offset(lRowCount, 0))
            PowerB.Range.NumberFormat = ThisWorkbook.f.get_Num(0, 2)
            lTestData = m_LDSheet.XmlMapQuery(lXMLPath & "AB_x0020_Link_x0020_Loss")
            LinkLossAtoB.Range = KitsApplication.Range(lTestData.Offset(1, 0), lTestData.Offset(lRowCount, 0))
            LinkLossAtoB.Range.NumberFormat = ThisWorkbook.f.get_Num(0, 2)
            lTestData = m_LDSheet.XmlMapQuery(lXMLPath & "B_x0020_Ref")
            ReferenceB.Range = KitsApplication.Range(lTestData.Offset(1, 0), lTestData.Offset(lRowCount, 0))
            ReferenceB.Range.NumberFormat = ThisWorkbook.f.get_Num(0, 2)
            lTestData = m_LDSheet.XmlMapQuery(lXMLPath & "A_x0020_Power")
            PowerA.Range = KitsApplication.Range(lTestData.Offset(1, 0), lTestData.Offset(lRowCount, 0))
            PowerA.Range.NumberFormat = ThisWorkbook.f.get_Num(0, 2)
            lTestData = m_LDSheet.XmlMapQuery(lXMLPath & "BA_x0020_Link_x0020_Loss")
            LinkLossBtoA.Range = KitsApplication.Range(lTestData.Offset(1, 0), lTestData.Offset(lRowCount, 0))
            LinkLossBtoA.Range.NumberFormat = ThisWorkbook.f.get_Num(0, 2)
            lTestData = m_LDSheet.XmlMapQuery(lXMLPath & "AV_x0020_Link_x0020_Loss")
            LinkLossAverage.Range = KitsApplication.Range(lTestData.Offset(1, 0), lTestData.Offset(lRowCount, 0))
            LinkLossAverage.Range.NumberFormat = ThisWorkbook.f.get_Num(0, 2)
            lTestData = m_LDSheet.XmlMapQuery(lXMLPath & "IL_x0020_Margin")
            ILMargin.Range = KitsApplication.Range(lTestData.Offset(1, 0), lTestData.Offset(lRowCount, 0))
            ILMargin.Range.NumberFormat = ThisWorkbook.f.get_Num(0, 2)
            lTestData = m_LDSheet.XmlMapQuery(lXMLPath & "A_x0020_Return_x0020_Loss")
            ReturnLossA.Range = KitsApplication.Range(lTestData.Offset(1, 0), lTestData.Offset(lRowCount, 0))
            ReturnLossA.Range.NumberFormat = ThisWorkbook.f.get_Num(0, 2)
            lTestData = m_LDSheet.XmlMapQuery(lXMLPath & "B_x0020_Return_x0020_Loss")
            ReturnLossB.Range = KitsApplication.Range(lTestData.Offset(1, 0), lTestData.Offset(lRowCount, 0))
            ReturnLossB.Range.NumberFormat = ThisWorkbook.f.get_Num(0, 2)
            lTestData = m_LDSheet.XmlMapQuery(lXMLPath & "ORL_x0020_Margin")
            ORLMargin.Range = KitsApplication.Range(lTestData.Offset(1, 0), lTestData.Offset(lRowCount, 0))
            ORLMargin.Range.NumberFormat = ThisWorkbook.f.get_Num(0, 2)
            lTestData = m_LDSheet.XmlMapQuery(lXMLPath & "Pass_x0020_Fail_x0020_Test")
            PassFailTest.Range = KitsApplication.Range(lTestData.Offset(1, 0), lTestData.Offset(lRowCount, 0))
            lTestData = m_LDSheet.XmlMapQuery(lXMLPath & "Test_x0020_Time")
            TestTime.Range = KitsApplication.Range(lTestData.Offset(1, 0), lTestData.Offset(lRowCount, 0))
            ' A border failure on the first column is reported as code 3 and does not stop the
            ' other borders or the colouring.
            Try
                FibreIndex1.Range.Borders(Excel.XlBordersIndex.xlEdgeLeft).LineStyle = Excel.XlLineStyle.xlDouble
                FibreIndex1.Range.Borders(Excel.XlBordersIndex.xlEdgeLeft).Weight = Excel.XlBorderWeight.xlThin
            Catch ex As Exception
                General.GerrorMessenger(ModNum, 3, ex.Message)
            End Try
            ' Double right edges split the columns into groups: identification, insertion-loss
            ' results, return-loss results and test time.
            TestWavelength.Range.Borders(Excel.XlBordersIndex.xlEdgeRight).LineStyle = Excel.XlLineStyle.xlDouble
            TestWavelength.Range.Borders(Excel.XlBordersIndex.xlEdgeRight).Weight = Excel.XlBorderWeight.xlThin
            ILMargin.Range.Borders(Excel.XlBordersIndex.xlEdgeRight).LineStyle = Excel.XlLineStyle.xlDouble
            ILMargin.Range.Borders(Excel.XlBordersIndex.xlEdgeRight).Weight = Excel.XlBorderWeight.xlThin
            ORLMargin.Range.Borders(Excel.XlBordersIndex.xlEdgeRight).LineStyle = Excel.XlLineStyle.xlDouble
            ORLMargin.Range.Borders(Excel.XlBordersIndex.xlEdgeRight).Weight = Excel.XlBorderWeight.xlThin
            TestTime.Range.Borders(Excel.XlBordersIndex.xlEdgeRight).LineStyle = Excel.XlLineStyle.xlDouble
            TestTime.Range.Borders(Excel.XlBordersIndex.xlEdgeRight).Weight = Excel.XlBorderWeight.xlThin

            ' Reached only after every column is rebound; any earlier failure skips the colouring.
            LDSetDataColumnColor()
        Catch ex As Exception
            ' Code 4; an unmapped element or a failed Range call ends up here with the localized
            ' XML error text.
            General.GerrorMessenger(ModNum, 4, ex.Message & vbLf & vbLf & General.KITSMsg.GetString("XMLError3.Text") & " " & General.KITSMsg.GetString("SheetName2.Text") & ". " & General.KITSMsg.GetString("XMLError2.Text"))
        End Try

    End Sub
#End Region

End Class
End Namespace
