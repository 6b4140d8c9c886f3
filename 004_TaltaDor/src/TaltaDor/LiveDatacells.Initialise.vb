' Binds the live data sheet's cells to the Range fields of LiveDatacells. These cover job details,
' the A and B terminal details, cable parameters, four pass/fail formula blocks and the highlight
' colours. LDInitialiseXML finds each cell through the workbook's XML map, while LDInitialiseNoXML
' walks fixed offsets from addresses held in ThisWorkbook.LDSheetRegions. Both run the same steps
' in the same order, so later steps can read cells bound by earlier ones. Each step has its own
' Try and appends a label to errpart on failure, so one bad section does not stop the others, and
' the labels are shown together at the end. Both end with UpdateSaveFileName.
Imports Microsoft.Office.Interop.Excel
Imports WelsaNix.General
Imports TaltaDor.General
Imports Microsoft.Office.Interop

Namespace TaltaDor
Partial Public Class LiveDatacells



    '****************************************************************************************************************************
    'Single Cells
    '****************************************************************************************************************************
    '****************************************************************************************************************************
    'Pass Fail Formula cells
    '****************************************************************************************************************************

    '****************************************************************************************************************************
    'Column cells
    '****************************************************************************************************************************

    Public Sub LDInitialiseXML()

        ' Declared outside the Try blocks so the pass/fail catch can still read it and report
        ' which of the four blocks was being read when it failed.
        Dim ColCount As Integer

        Dim xmlString As String

        'When first loading XML some XML could be unavailable
        'Therefore use try to stop problems occurring

        Dim errpart As String = ""

        ' Assumed True at the start; it is set False only by the outer catch or when any section
        ' label has been collected in errpart.
        LDXmlExists = True

        Try

            Try

                ' XmlMapQuery returns Nothing when the element is not mapped, and reading .Row on
                ' Nothing throws into the catch below. Otherwise data starts on the row after the
                ' first row of the mapped Test Data range.
                m_DataRow = m_LDSheet.XmlMapQuery( _
                                "/KITS/Test_x0020_Data").Row + 1

            Catch ex As Exception
                ' Plain assignment rather than append, because this is the first label that can be
                ' recorded.
                errpart = "Data Row, "
            End Try
            '-------------------------------------------------------------------------------
            '---       Loop through the project details cells
            '-------------------------------------------------------------------------------
            xmlString = "/KITS/Project_x0020_Data/"
            Try
                ' Each query returns the mapped cell or Nothing without throwing, so an unmapped
                ' element is caught by the Nothing check below rather than by the catch.
                JobDetailCells.JobNo = m_LDSheet.XmlMapQuery( _
                                    xmlString & "Job_x0020_No")

                JobDetailCells.Project = m_LDSheet.XmlMapQuery( _
                                    xmlString & "Project")

                JobDetailCells.Operator1 = m_LDSheet.XmlMapQuery( _
                                    xmlString & "Operator1_x0020_Name")

                JobDetailCells.Operator2 = m_LDSheet.XmlMapQuery( _
                                    xmlString & "Operator2_x0020_Name")

                JobDetailCells.TestDate = m_LDSheet.XmlMapQuery( _
                                    xmlString & "Report_x0020_Date")

                JobDetailCells.ReportNo = m_LDSheet.XmlMapQuery( _
                                    xmlString & "Report_x0020_No")

                JobDetailCells.ChannLink = m_LDSheet.XmlMapQuery( _
                                    xmlString & "Chann_x0020_Link")

                ' All seven project cells are needed; any number of missing ones records the
                ' section label once.
                If JobDetailCells.JobNo Is Nothing OrElse JobDetailCells.Project Is Nothing OrElse _
                        JobDetailCells.Operator1 Is Nothing OrElse JobDetailCells.Operator2 Is Nothing OrElse _
                        JobDetailCells.TestDate Is Nothing OrElse JobDetailCells.ReportNo Is Nothing OrElse _
                        JobDetailCells.ChannLink Is Nothing Then
                    errpart = errpart + "Project Data, "
                End If

            Catch ex As NullReferenceException
                ' Only NullReferenceException is handled here; any other exception skips every
                ' later section and goes straight to the outer catch.
                errpart = errpart + "Project Data, "
            End Try
            '-------------------------------------------------------------------------------
            '---     Loop through the terminal location cells loop for A and B
            '-------------------------------------------------------------------------------
            Try
                ' Each terminal has six cells, and the A and B blocks query the same six element
                ' names under different parents, so the two lists must be changed together.
                xmlString = "/KITS/A_x0020_Terminal/"
                JobDetailCells.TerminalA1.TerminalName = m_LDSheet.XmlMapQuery( _
                                    xmlString & "Terminal_x0020_ID")
                JobDetailCells.TerminalA1.SourceType = m_LDSheet.XmlMapQuery( _
                                    xmlString & "Source_x0020_Type")
                JobDetailCells.TerminalA1.SourceSN = m_LDSheet.XmlMapQuery( _
                                    xmlString & "Source_x0020_SN")
                JobDetailCells.TerminalA1.MeterType = m_LDSheet.XmlMapQuery( _
                                    xmlString & "Meter_x0020_Type")
                JobDetailCells.TerminalA1.MeterSN = m_LDSheet.XmlMapQuery( _
                                    xmlString & "Meter_x0020_SN")
                JobDetailCells.TerminalA1.CalYN = m_LDSheet.XmlMapQuery( _
                                    xmlString & "Cal_x0020_YN")
                If JobDetailCells.TerminalA1.TerminalName Is Nothing OrElse JobDetailCells.TerminalA1.SourceType Is Nothing OrElse _
                        JobDetailCells.TerminalA1.SourceSN Is Nothing OrElse JobDetailCells.TerminalA1.MeterType Is Nothing OrElse _
                        JobDetailCells.TerminalA1.MeterSN Is Nothing OrElse JobDetailCells.TerminalA1.CalYN Is Nothing Then
                    errpart = errpart + "A Terminal, "
                End If

            Catch ex As NullReferenceException
                errpart = errpart + "A Terminal, "
            End Try
            Try
                ' Same six elements as the A terminal, read from the B_x0020_Terminal parent.
                xmlString = "/KITS/B_x0020_Terminal/"
                JobDetailCells.TerminalB1.TerminalName = m_LDSheet.XmlMapQuery( _
                                    xmlString & "Terminal_x0020_ID")
                JobDetailCells.TerminalB1.SourceType = m_LDSheet.XmlMapQuery( _
                                    xmlString & "Source_x0020_Type")
                JobDetailCells.TerminalB1.SourceSN = m_LDSheet.XmlMapQuery( _
                                    xmlString & "Source_x0020_SN")
                JobDetailCells.TerminalB1.MeterType = m_LDSheet.XmlMapQuery( _
                                    xmlString & "Meter_x0020_Type")
                JobDetailCells.TerminalB1.MeterSN = m_LDSheet.XmlMapQuery( _
                                    xmlString & "Meter_x0020_SN")
                JobDetailCells.TerminalB1.CalYN = m_LDSheet.XmlMapQuery( _
                                    xmlString & "Cal_x0020_YN")
                If JobDetailCells.TerminalB1.TerminalName Is Nothing OrElse JobDetailCells.TerminalB1.SourceType Is Nothing OrElse _
                        JobDetailCells.TerminalB1.SourceSN Is Nothing OrElse JobDetailCells.TerminalB1.MeterType Is Nothing OrElse _
                        JobDetailCells.TerminalB1.MeterSN Is Nothing OrElse JobDetailCells.TerminalB1.CalYN Is Nothing Then
                    errpart = errpart + "B Terminal, "
                End If
            Catch ex As NullReferenceException
                errpart = errpart + "B Terminal, "
            End Try
            '-------------------------------------------------------------------------------
            '---       Loop through the cable details cells
            '-------------------------------------------------------------------------------
            xmlString = "/KITS/Cable_x0020_Details/"
            Try
                ' Unlike the project and terminal sections, this catch takes any exception type,
                ' so a failure here does not abort the later sections.
                FibreCount = m_LDSheet.XmlMapQuery(xmlString & "Number_x0020_Of_x0020_Test")
                FibreType = m_LDSheet.XmlMapQuery(xmlString & "Fibre_x0020_Type")
                ConnectorTypeA = m_LDSheet.XmlMapQuery(xmlString & "Connector_x0020_Type_x0020_A")
                ConnectorTypeB = m_LDSheet.XmlMapQuery(xmlString & "Connector_x0020_Type_x0020_B")
                ReferenceCords = m_LDSheet.XmlMapQuery(xmlString & "Reference_x0020_Cords")
                ReferenceEnd = m_LDSheet.XmlMapQuery(xmlString & "Reference_x0020_End")
                FibreLengthPara = m_LDSheet.XmlMapQuery(xmlString & "Fibre_x0020_Cable_x0020_Length")
                TotalSplicesPara = m_LDSheet.XmlMapQuery(xmlString & "Number_x0020_Of_x0020_Splices")
                NumConnectorsPara = m_LDSheet.XmlMapQuery(xmlString & "Number_x0020_Of_x0020_Connectors")
                NumDevices = m_LDSheet.XmlMapQuery(xmlString & "Number_x0020_Of_x0020_Devices")
                TestDirection = m_LDSheet.XmlMapQuery(xmlString & "Test_x0020_Direction")
                ' All eleven cable fields are required; one label is added however many are
                ' missing.
                If FibreCount Is Nothing OrElse FibreType Is Nothing OrElse ConnectorTypeA Is Nothing OrElse _
                        ConnectorTypeB Is Nothing OrElse ReferenceCords Is Nothing OrElse ReferenceEnd Is Nothing OrElse _
                        FibreLengthPara Is Nothing OrElse TotalSplicesPara Is Nothing OrElse _
                        NumConnectorsPara Is Nothing OrElse NumDevices Is Nothing OrElse TestDirection Is Nothing Then
                    errpart = errpart + "Cable Details, "
                End If
            Catch ex As Exception
                errpart = errpart + "Cable Details, "
            End Try

            '-------------------------------------------------------------------------------
            '---       Loop through the Pass Fail parameter cells and create pass fail array
            '-------------------------------------------------------------------------------
            Try
                ' ColCount 0 to 3 reads PassFail_x0020_Formula1 to PassFail_x0020_Formula4, so
                ' PassFailParas(0) holds Formula1 and PassFailParas(3) holds Formula4.
                For ColCount = 0 To 3
                    xmlString = "/KITS/PassFail_x0020_Formula" & (ColCount + 1) & "/"
                    With PassFailParas(ColCount)
                        .Wavelength = m_LDSheet.XmlMapQuery(xmlString & "Wavelength")
                        .FiberAttenuation = m_LDSheet.XmlMapQuery(xmlString & "Fiber_x0020_Attenuation")
                        .SpliceLoss = m_LDSheet.XmlMapQuery(xmlString & "Splice_x0020_Loss")
                        .ConnectorLoss = m_LDSheet.XmlMapQuery(xmlString & "Connector_x0020_Loss")
                        .ConnectorLossOther = m_LDSheet.XmlMapQuery(xmlString & "Connector_x0020_Loss_x0020_Other")
                        .DeviceLoss = m_LDSheet.XmlMapQuery(xmlString & "Device_x0020_Loss")
                        .Uncertainty = m_LDSheet.XmlMapQuery(xmlString & "Uncertainty")
                        .LimitFormula = m_LDSheet.XmlMapQuery(xmlString & "Limit_x0020_Formula")
                        .MaxLossFormula = m_LDSheet.XmlMapQuery(xmlString & "Max_x0020_Loss_x0020_Formula")
                        .ORLFormula = m_LDSheet.XmlMapQuery(xmlString & "ORL_x0020_Formula")
                        ' Union fails if any of the ten cells is Nothing, so an unmapped field
                        ' surfaces through the catch below. Blocks after the failing one are left
                        ' unbound because the loop is abandoned.
                        .Area = KitsApplication.Union( _
                             .Wavelength, .FiberAttenuation, .SpliceLoss, .ConnectorLoss, .ConnectorLossOther, .DeviceLoss, .Uncertainty, _
                           .LimitFormula, .MaxLossFormula, .ORLFormula)

                    End With
                Next

            Catch ex As Exception
                ' ColCount is zero-based here, so a failure while reading PassFail_x0020_Formula3
                ' is reported with ColCount + 1, which is 3.
                errpart = errpart & "Pass Fail Formila" & (ColCount + 1) & _
                                                ", "
            End Try

            '-------------------------------------------------------------------------------
            '---       Loop through the stat analysis columns and create min max array
            '-------------------------------------------------------------------------------
            If Not StatAnalysisRange() Then
                ' StatAnalysisRange reports its own success as a Boolean; a False result is only
                ' recorded here and does not stop the remaining steps.
                errpart = errpart + "Stat Analysis, "
            End If


            '-------------------------------------------------------------------------------
            '---       Loop through the date and report no cell
            '-------------------------------------------------------------------------------
            Try
                ' For a new workbook the date and report number are seeded: TestDate gets today
                ' and ReportNo gets Report- followed by today's year, month and day as eight
                ' digits. If either cell is Nothing the write throws and Date is recorded.
                If ThisWorkbook.bIsNewKITS Then
                    JobDetailCells.TestDate.Value = Today
                    JobDetailCells.ReportNo.Value = "Report-" & Format(Today, "yyyyMMdd")
                End If
            Catch ex As Exception
                errpart = errpart + "Date, "
            End Try

            Try
                ' Colour Codes for ckecking and highlighting of fields in Dataview 
                LDTestFailColor = 3
                LDRetestedColor = conLDRetestedColor
                LDTestGainerColor = conLDTestGainerColor

                ' These colour indexes are sampled from existing sheet cells, so they follow the
                ' workbook's formatting. TestDate and MinMaxWavelen must already be bound, and
                ' conFiberIDA and conFiberIDB must be valid addresses on m_LDSheet; otherwise the
                ' step records Cell Color.
                ColorSemiAutoInput = JobDetailCells.TestDate.Interior.ColorIndex
                ColorKITSOutput = MinMaxWavelen.Range(1, 1).Interior.ColorIndex
                ColorAMeter = m_LDSheet.Range(conFiberIDA).Interior.ColorIndex
                ColorBMeter = m_LDSheet.Range(conFiberIDB).Interior.ColorIndex

            Catch ex As Exception
                errpart = errpart + "Cell Color, "
            End Try

     
        Catch ex As Exception
            ' Reached only by exceptions the sections do not handle. The labels collected so far
            ' are added to the report, then errpart is cleared so the message below is not shown
            ' as well.
            GerrorMessenger(ModNum, 43, ex.Message & _
                                                    vbLf & vbLf & errpart)
            errpart = ""
            LDXmlExists = False
        End Try

        ' Any collected label leaves LDXmlExists False, even though the cells that did map stay
        ' bound in their fields.
        If errpart <> "" Then

            MsgBox(KITSMsg.GetString("XMLError3.Text") & " " & KITSMsg.GetString("SheetName2.Text") & " - " & _
                    errpart & vbLf & vbLf & _
                    KITSMsg.GetString("XMLError2.Text"), vbExclamation)
            LDXmlExists = False
        End If


        ' Runs whether or not any of the steps above failed.
        UpdateSaveFileName()

    End Sub

    ''' <summary>
    ''' Used when there is no XML map: every cell is found by a fixed offset from a start address in
    ''' ThisWorkbook.LDSheetRegions, so the sheet's layout must match these offsets exactly.
    ''' </summary>
    Public Sub LDInitialiseNoXML()

        ' Kept outside the Try blocks so the pass/fail catch can report the failing block number.
        Dim ColCount As Integer

        ' Single cursor range, moved with Offset to reach each cell in turn.
        Dim lpRange As Excel.Range

        'When first loading XML some XML could be unavailable
        'Therefore use try to stop problems occurring

        LDXmlExists = False

        Dim errpart As String = ""


        ' The first data row is taken directly from LDSheetRegions, with no lookup that could
        ' fail.
        Try

            '-------------------------------------------------------------------------------
            '---       Associate the first data row
            '-------------------------------------------------------------------------------
            m_DataRow = ThisWorkbook.LDSheetRegions.m_MeasRow
            '-------------------------------------------------------------------------------
            '---       Loop through the project details cells
            '-------------------------------------------------------------------------------
            Try
                ' Column 1 holds JobNo with Operator1 one row below. Column 2 holds Project and
                ' Operator2, and column 3 holds TestDate, ReportNo and ChannLink stacked downward.
                lpRange = KitsApplication.Range( _
                        ThisWorkbook.LDSheetRegions.JobDetailsCol1)
                JobDetailCells.JobNo = lpRange
                lpRange = lpRange.Offset(1, 0)
                JobDetailCells.Operator1 = lpRange

                lpRange = KitsApplication.Range( _
                      ThisWorkbook.LDSheetRegions.JobDetailsCol2)
                JobDetailCells.Project = lpRange
                lpRange = lpRange.Offset(1, 0)
                JobDetailCells.Operator2 = lpRange

                lpRange = KitsApplication.Range( _
                      ThisWorkbook.LDSheetRegions.JobDetailsCol3)
                JobDetailCells.TestDate = lpRange
                lpRange = lpRange.Offset(1, 0)
                JobDetailCells.ReportNo = lpRange
                lpRange = lpRange.Offset(1, 0)
                JobDetailCells.ChannLink = lpRange

            Catch ex As NullReferenceException
                ' Only NullReferenceException is handled; any other exception from resolving an
                ' address goes to the outer catch and leaves the later sections unbound.
                errpart = errpart + "Project Data, "
            End Try
            '-------------------------------------------------------------------------------
            '---     Loop through the terminal location cells loop for A and B
            '-------------------------------------------------------------------------------
            Try
                ' The A terminal fills six cells across one row starting at TerminalCell; for
                ' example, TerminalCell at B10 puts TerminalName in B10 and CalYN in G10.
                lpRange = KitsApplication.Range( _
                        ThisWorkbook.LDSheetRegions.TerminalCell)
                JobDetailCells.TerminalA1.TerminalName = lpRange

                lpRange = lpRange.Offset(0, 1)
                JobDetailCells.TerminalA1.SourceType = lpRange

                lpRange = lpRange.Offset(0, 1)
                JobDetailCells.TerminalA1.SourceSN = lpRange

                lpRange = lpRange.Offset(0, 1)
                JobDetailCells.TerminalA1.MeterType = lpRange

                lpRange = lpRange.Offset(0, 1)
                JobDetailCells.TerminalA1.MeterSN = lpRange

                lpRange = lpRange.Offset(0, 1)
                JobDetailCells.TerminalA1.CalYN = lpRange

            Catch ex As NullReferenceException
                errpart = errpart + "A Terminal, "
            End Try
            Try
                ' The B terminal uses the same six columns, one row below the A terminal.
                lpRange = KitsApplication.Range(ThisWorkbook.LDSheetRegions.TerminalCell).Offset(1, 0)
                JobDetailCells.TerminalB1.TerminalName = lpRange

                lpRange = lpRange.Offset(0, 1)
                JobDetailCells.TerminalB1.SourceType = lpRange

                lpRange = lpRange.Offset(0, 1)
                JobDetailCells.TerminalB1.SourceSN = lpRange

                lpRange = lpRange.Offset(0, 1)
                JobDetailCells.TerminalB1.MeterType = lpRange

                lpRange = lpRange.Offset(0, 1)
                JobDetailCells.TerminalB1.MeterSN = lpRange

                lpRange = lpRange.Offset(0, 1)
                JobDetailCells.TerminalB1.CalYN = lpRange

            Catch ex As NullReferenceException
                errpart = errpart + "B Terminal, "
            End Try
            '-------------------------------------------------------------------------------
            '---       Loop through the cable details cells
            '-------------------------------------------------------------------------------
            Try

                ' First cable column: six cells downward from CableDetailsCol1, from FibreCount to
                ' ReferenceEnd.
                lpRange = KitsApplication.Range( _
                        ThisWorkbook.LDSheetRegions.CableDetailsCol1)

                FibreCount = lpRange

                lpRange = lpRange.Offset(1, 0)
                FibreType = lpRange

                lpRange = lpRange.Offset(1, 0)
                ConnectorTypeA = lpRange
                lpRange = lpRange.Offset(1, 0)

                ConnectorTypeB = lpRange
                lpRange = lpRange.Offset(1, 0)
                ReferenceCords = lpRange
                lpRange = lpRange.Offset(1, 0)

                ReferenceEnd = lpRange

                ' Second cable column: five cells downward from CableDetailsCol2, from
                ' FibreLengthPara to TestDirection.
                lpRange = KitsApplication.Range( _
                        ThisWorkbook.LDSheetRegions.CableDetailsCol2)

                FibreLengthPara = lpRange


                lpRange = lpRange.Offset(1, 0)
                TotalSplicesPara = lpRange
                lpRange = lpRange.Offset(1, 0)
                NumConnectorsPara = lpRange
                lpRange = lpRange.Offset(1, 0)
                NumDevices = lpRange
                lpRange = lpRange.Offset(1, 0)
                TestDirection = lpRange


            Catch ex As Exception
                errpart = errpart + "Cable Details, "
            End Try
            '-------------------------------------------------------------------------------
            '---       Loop through the Pass Fail parameter cells and create pass fail array
            '-------------------------------------------------------------------------------
            Try

                ' The four blocks sit side by side, ten rows each, starting at
                ' PassFailFormulaCell. For example, a start of C20 gives block 1 in C20:C29 and
                ' block 4 in F20:F29.
                lpRange = KitsApplication.Range( _
                        ThisWorkbook.LDSheetRegions.PassFailFormulaCell)

                For ColCount = 0 To 3

                    With PassFailParas(ColCount)
                        .Wavelength = lpRange
                        .FiberAttenuation = lpRange.Offset(1, 0)
                        .SpliceLoss = lpRange.Offset(2, 0)
                        .ConnectorLoss = lpRange.Offset(3, 0)
                        .ConnectorLossOther = lpRange.Offset(4, 0)
                        .DeviceLoss = lpRange.Offset(5, 0)
                        .Uncertainty = lpRange.Offset(6, 0)
                        .LimitFormula = lpRange.Offset(7, 0)
                        .MaxLossFormula = lpRange.Offset(8, 0)
                        .ORLFormula = lpRange.Offset(9, 0)
                        ' All ten cells here lie in one column, so Area is that contiguous ten-row
                        ' range.
                        .Area = KitsApplication.Union( _
                             .Wavelength, .FiberAttenuation, .SpliceLoss, .ConnectorLoss, .ConnectorLossOther, .DeviceLoss, .Uncertainty, .LimitFormula, .MaxLossFormula, .ORLFormula)
                    End With
                    ' Moves the cursor one column right for the next block; the offsets inside the
                    ' With are all taken from lpRange, so this must come after them.
                    lpRange = lpRange.Offset(0, 1)
                Next

            Catch ex As Exception
                ' ColCount is zero-based and reported from 1, the same as in the XML mode message.
                errpart = errpart & "Pass Fail Formila" & (ColCount + 1) & _
                                                ", "
            End Try

            '-------------------------------------------------------------------------------
            '---       Loop through the stat analysis columns and create min max array
            '-------------------------------------------------------------------------------
            If Not StatAnalysisRange() Then
                ' A False result is recorded and the remaining steps still run.
                errpart = errpart + "Stat Analysis, "
            End If
            '-------------------------------------------------------------------------------
            '---                             New Kits
            '-------------------------------------------------------------------------------

            Try

                ' Same seeding as in the XML mode: today's date and a Report- number built from
                ' it, for new workbooks only.
                If ThisWorkbook.bIsNewKITS Then

                    JobDetailCells.TestDate.Value = Today
                    JobDetailCells.ReportNo.Value = "Report-" & Format(Today, "yyyyMMdd")

                End If


            Catch ex As Exception
                errpart = errpart + "Date, "
            End Try

            Try
                ' Colour Codes for ckecking and highlighting of fields in Dataview 
                LDTestFailColor = 3
                LDRetestedColor = conLDRetestedColor
                LDTestGainerColor = conLDTestGainerColor

                ' Needs TestDate bound by the project section above and MinMaxWavelen already set;
                ' if either is Nothing, Cell Color is recorded.
                ColorSemiAutoInput = JobDetailCells.TestDate.Interior.ColorIndex
                ColorKITSOutput = MinMaxWavelen.Range(1, 1).Interior.ColorIndex
                ColorAMeter = m_LDSheet.Range(conFiberIDA).Interior.ColorIndex
                ColorBMeter = m_LDSheet.Range(conFiberIDB).Interior.ColorIndex

            Catch ex As Exception
                errpart = errpart + "Cell Color, "
            End Try

        Catch ex As Exception
            ' Unlike the XML mode, errpart is not cleared here, so labels collected before the
            ' failure still appear in the message below. LDXmlExists stays False for the whole
            ' method.
            GerrorMessenger(ModNum, 44, _
                    ex.Message)

        End Try

        If errpart <> "" Then

            ' Shown only when a section failed, listing every label collected in order.
            MsgBox(KITSMsg.GetString("RangeError1.Text") _
                & KITSMsg.GetString("SheetName2.Text") & " - " _
                & errpart, Microsoft.VisualBasic.MsgBoxStyle.Exclamation)
        End If


        ' Runs whatever the outcome of the steps above.
        UpdateSaveFileName()


    End Sub


End Class
End Namespace
