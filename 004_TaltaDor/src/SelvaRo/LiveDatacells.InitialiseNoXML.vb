' Binds the class's cell fields to a live-data worksheet whose layout is fixed, without an XML
' map. Each cell is found from an address held in ThisWorkbook.LDSheetRegions and then stepped
' through with Offset. The blocks are job details, terminals A and B, cable details, four
' pass/fail columns, the statistics ranges, the date cells and the colours. Each block runs in its
' own Try, so one failure doesn't stop later blocks, and each failing block adds a label to a text
' that is shown once in a warning at the end. LDXmlExists is set to False first, so
' StatAnalysisRange takes its no-XML branch.
Imports Microsoft.Office.Interop
Imports LanreLix
Imports LorraTra
Imports SelvaRo.General

Namespace SelvaRo
    Partial Public Class LiveDatacells

#Region " Private Declarations "

#End Region

#Region " LiveData cells initialisation without XML"
        ''' <summary>
        ''' Runs every block in a fixed order, because later blocks read ranges set by earlier ones.
        ''' The date block needs TestDate and ReportNo, and the colour block needs TestDate and
        ''' MinMaxWavelen.Range.
        ''' </summary>
        Public Sub LDInitialiseNoXML()
            Dim i As Integer
            Dim Range1 As Excel.Range
            Dim sPageAttention As String
            Dim ErrorObj As Exception
            Dim exp1 As NullReferenceException
            Dim exp2 As NullReferenceException
            Dim exp3 As NullReferenceException
            Dim exp4 As Exception
            Dim exp5 As Exception
            Dim exp9 As Exception
            Dim exp20 As Exception

            ' Must come before the StatAnalysisRange call below, which picks its XML or no-XML
            ' variant from this flag.
            LDXmlExists = False
            ' Collects the label of each failed block, each with a trailing ", ". It stays empty
            ' only if every block succeeded, and that decides whether the warning below is shown.
            sPageAttention = ""

            Try
                ' Sits outside the inner Try blocks, so a failure here goes straight to the outer
                ' Catch and skips every block below.
                m_DataRow = ThisWorkbook.LDSheetRegions.m_MeasRow
                Try 'Job Details 1
                    ' Column 1 is five cells stacked downward from JobDetailsCol1, and each
                    ' Offset(1, 0) moves one row down. JobNo is the start cell and Route is four
                    ' rows below it.
                    Range1 = KitsApplication.Range(ThisWorkbook.LDSheetRegions.JobDetailsCol1)
                    JobDetailCells.JobNo = Range1
                    Range1 = Range1.Offset(1, 0)
                    JobDetailCells.Subject = Range1
                    Range1 = Range1.Offset(1, 0)
                    JobDetailCells.Section = Range1
                    Range1 = Range1.Offset(1, 0)
                    JobDetailCells.CircuitID = Range1
                    Range1 = Range1.Offset(1, 0)
                    JobDetailCells.Route = Range1
                    'Job Details 2
                    Range1 = KitsApplication.Range(ThisWorkbook.LDSheetRegions.JobDetailsCol2)
                    ' Column 2 restarts from its own address and uses the same five-row pattern,
                    ' with Sheath four rows below Project.
                    JobDetailCells.Project = Range1
                    Range1 = Range1.Offset(1, 0)
                    JobDetailCells.Stage = Range1
                    Range1 = Range1.Offset(1, 0)
                    JobDetailCells.Duct = Range1
                    Range1 = Range1.Offset(1, 0)
                    JobDetailCells.Cable = Range1
                    Range1 = Range1.Offset(1, 0)
                    JobDetailCells.Sheath = Range1
                    'Job Details 3
                    Range1 = KitsApplication.Range(ThisWorkbook.LDSheetRegions.JobDetailsCol3)
                    ' Column 3 follows the same pattern, with TestDate at the top and Other four
                    ' rows below.
                    JobDetailCells.TestDate = Range1
                    Range1 = Range1.Offset(1, 0)
                    JobDetailCells.ReportNo = Range1
                    Range1 = Range1.Offset(1, 0)
                    JobDetailCells.ChannLink = Range1
                    Range1 = Range1.Offset(1, 0)
                    JobDetailCells.DrawingNo = Range1
                    Range1 = Range1.Offset(1, 0)
                    JobDetailCells.Other = Range1

                    ' The two address cells are located directly from their own addresses, not by
                    ' offset.
                    Range1 = KitsApplication.Range(ThisWorkbook.LDSheetRegions.AddressCol1)
                    JobDetailCells.AddressA = Range1
                    Range1 = KitsApplication.Range(ThisWorkbook.LDSheetRegions.AddressCol2)
                    JobDetailCells.AddressB = Range1

                Catch exp1
                    ' Only a NullReferenceException is caught here. Any other exception goes to
                    ' the outer Catch, which skips every later block, although labels already
                    ' collected are still shown.
                    sPageAttention = sPageAttention & "Project Data, "
                End Try

                Try 'Terminal A
                    ' Terminal A runs across a row: eight cells from TerminalCell, each Offset(0,
                    ' 1) one column to the right, so OperatorName is seven columns right of
                    ' TerminalName.
                    Range1 = KitsApplication.Range(ThisWorkbook.LDSheetRegions.TerminalCell)
                    JobDetailCells.TerminalA.TerminalName = Range1
                    Range1 = Range1.Offset(0, 1)
                    JobDetailCells.TerminalA.SheathID = Range1
                    Range1 = Range1.Offset(0, 1)
                    JobDetailCells.TerminalA.SourceType = Range1
                    Range1 = Range1.Offset(0, 1)
                    JobDetailCells.TerminalA.SourceSN = Range1
                    Range1 = Range1.Offset(0, 1)
                    JobDetailCells.TerminalA.MeterType = Range1
                    Range1 = Range1.Offset(0, 1)
                    JobDetailCells.TerminalA.MeterSN = Range1
                    Range1 = Range1.Offset(0, 1)
                    JobDetailCells.TerminalA.CalYN = Range1
                    Range1 = Range1.Offset(0, 1)
                    JobDetailCells.TerminalA.OperatorName = Range1
                Catch exp2
                    sPageAttention = sPageAttention & "A Terminal, "
                End Try

                Try 'Terminal B
                    ' Terminal B uses the same eight-column layout, one row below Terminal A.
                    Range1 = KitsApplication.Range(ThisWorkbook.LDSheetRegions.TerminalCell).Offset(1, 0)
                    JobDetailCells.TerminalB.TerminalName = Range1
                    Range1 = Range1.Offset(0, 1)
                    JobDetailCells.TerminalB.SheathID = Range1
                    Range1 = Range1.Offset(0, 1)
                    JobDetailCells.TerminalB.SourceType = Range1
                    Range1 = Range1.Offset(0, 1)
                    JobDetailCells.TerminalB.SourceSN = Range1
                    Range1 = Range1.Offset(0, 1)
                    JobDetailCells.TerminalB.MeterType = Range1
                    Range1 = Range1.Offset(0, 1)
                    JobDetailCells.TerminalB.MeterSN = Range1
                    Range1 = Range1.Offset(0, 1)
                    JobDetailCells.TerminalB.CalYN = Range1
                    Range1 = Range1.Offset(0, 1)
                    JobDetailCells.TerminalB.OperatorName = Range1
                Catch exp3
                    sPageAttention = sPageAttention & "B Terminal, "
                End Try

                ' This block and the ones after it catch any Exception, not only a null reference.
                ' Column 1 holds six cells stacked downward and column 2 holds five.
                Try 'Cable Details Column1
                    Range1 = KitsApplication.Range(ThisWorkbook.LDSheetRegions.CableDetailsCol1)
                    FibreCount = Range1
                    Range1 = Range1.Offset(1, 0)
                    FibreType = Range1
                    Range1 = Range1.Offset(1, 0)
                    ConnectorTypeA = Range1
                    Range1 = Range1.Offset(1, 0)
                    ConnectorTypeB = Range1
                    Range1 = Range1.Offset(1, 0)
                    ReferenceMethod = Range1
                    Range1 = Range1.Offset(1, 0)
                    ReferenceType = Range1
                    'Cable Details Column2
                    Range1 = KitsApplication.Range(ThisWorkbook.LDSheetRegions.CableDetailsCol2)
                    FibreLength = Range1
                    Range1 = Range1.Offset(1, 0)
                    TotalSplices = Range1
                    Range1 = Range1.Offset(1, 0)
                    NumConnectors = Range1
                    Range1 = Range1.Offset(1, 0)
                    NumDevices = Range1
                    Range1 = Range1.Offset(1, 0)
                    TestDirection = Range1
                Catch exp4
                    sPageAttention = sPageAttention & "Cable Details, "
                End Try

                Try 'Pass Fail
                    ' PassFailFormulaCell is the top-left cell of a block ten rows high and four
                    ' columns wide, with one column per wavelength.
                    Range1 = KitsApplication.Range(ThisWorkbook.LDSheetRegions.PassFailFormulaCell)

                    ' The count of four is fixed here and doesn't follow
                    ' ThisWorkbook.m_Settings.NumOfWavelength.
                    For i = 0 To 3

                        ' Rows 0 to 9 below the column's top cell hold the ten parameters. For
                        ' example, when i = 2 the top cell is two columns right of the start, and
                        ' LimitFormula is seven rows below it.
                        PassFailParas(i).Wavelength = Range1
                        PassFailParas(i).FiberAttenuation = Range1.Offset(1, 0)
                        PassFailParas(i).SpliceLoss = Range1.Offset(2, 0)
                        PassFailParas(i).ConnectorLoss = Range1.Offset(3, 0)
                        PassFailParas(i).ConnectorLossOther = Range1.Offset(4, 0)
                        PassFailParas(i).DeviceLoss = Range1.Offset(5, 0)
                        PassFailParas(i).Uncertainty = Range1.Offset(6, 0)
                        PassFailParas(i).LimitFormula = Range1.Offset(7, 0)
                        PassFailParas(i).MaxLossFormula = Range1.Offset(8, 0)
                        PassFailParas(i).ORLFormula = Range1.Offset(9, 0)
                        ' Joins the column's ten cells into one Range so the whole column can be
                        ' handled at once.
                        PassFailParas(i).Area = KitsApplication.Union(PassFailParas(i).Wavelength, PassFailParas(i).FiberAttenuation, PassFailParas(i).SpliceLoss, PassFailParas(i).ConnectorLoss, PassFailParas(i).ConnectorLossOther, PassFailParas(i).DeviceLoss, PassFailParas(i).Uncertainty, PassFailParas(i).LimitFormula, PassFailParas(i).MaxLossFormula, PassFailParas(i).ORLFormula)

                        ' Moves to the next wavelength column. Range1 is left on the column after
                        ' the last one.
                        Range1 = Range1.Offset(0, 1)
                    Next
                Catch exp5
                    ' i still holds the index of the column that threw, so a failure in the third
                    ' column adds "Pass Fail Formila2, ".
                    sPageAttention = sPageAttention & "Pass Fail Formila" & i & ", "
                End Try

                ' StatAnalysisRange has already reported its own error through GerrorMessenger, so
                ' here it only adds a label.
                If StatAnalysisRange() = False Then
                    sPageAttention = sPageAttention & "Stat Analysis, "
                End If


                Try
                    ' Runs only for a new workbook. It writes today's date and a report number of
                    ' the form "Report-" plus the date as yyyyMMdd, then copies both cell values
                    ' into JobDetailInfo. If the job-details block failed, these ranges are
                    ' Nothing and the Catch adds "Date, ".
                    If ThisWorkbook.bIsNewKITS = True Then
                        'Populate the date and report no
                        JobDetailCells.TestDate.Value = Today
                        ThisWorkbook.JobDetailInfo.TestDate = CStr(JobDetailCells.TestDate.Value)
                        JobDetailCells.ReportNo.Value = "Report-" & Format(Today, "yyyyMMdd")
                        ThisWorkbook.JobDetailInfo.ReportNo = CStr(JobDetailCells.ReportNo.Value)
                    End If
                Catch exp9
                    sPageAttention = sPageAttention & "Date, "
                End Try

                Try 'Initialize Cell Color
                    LDTestFailColor = 3  'red
                    LDRetestedColor = conLDRetestedColor
                    ' The colours are read from existing cells, so they take whatever formatting
                    ' the sheet already has. Reading ColorKITSOutput needs MinMaxWavelen.Range
                    ' from the statistics step. If that range was never set, this throws and "Cell
                    ' Color, " is added.
                    ColorSemiAutoInput = JobDetailCells.TestDate.Interior.ColorIndex
                    ColorKITSOutput = MinMaxWavelen.Range.Item(1, 1).Interior.ColorIndex
                    ColorAMeter = m_LDSheet.Range(conFiberIDA).Interior.ColorIndex
                    ColorBMeter = m_LDSheet.Range(conFiberIDB).Interior.ColorIndex
                Catch exp20
                    sPageAttention = sPageAttention & "Cell Color, "
                End Try

            Catch ErrorObj
                ' Reports with code 44, then falls through, so the warning and UpdateSaveFileName
                ' still run.
                GerrorMessenger(ModNum, 44, ErrorObj.Message)
            End Try

            ' One warning lists every failed block, joined onto two message strings from KITSMsg.
            If sPageAttention <> "" Then
                MsgBox(KITSMsg.GetString("RangeError1.Text") & KITSMsg.GetString("SheetName2.Text") & " - " & sPageAttention, MsgBoxStyle.Exclamation)
            End If
            ' Called even after failures.
            UpdateSaveFileName()
        End Sub
#End Region

#Region " Update Save File Name "
        ''' <summary>
        ''' dummy is never assigned, so it keeps its default of zero and the guard below returns as
        ''' soon as the method is entered.
        ''' </summary>
        Private Sub UpdateSaveFileName()
            Dim dummy As Integer
            If dummy = 0 Then Exit Sub   'Leave this withOUT
            ThisWorkbook.bOpenKitsTemplate = True
            Try
                Dim szBaseName As String
                szBaseName = CStr(JobDetailCells.ReportNo.Value) & "-"

                For i As Integer = 1 To 30
                    If Dir(szBaseName & i & ".xls*") = "" Then  'If not found, assume OK to use
                        szBaseName = szBaseName & i
                        Exit For
                    End If
                Next

                KitsWorkbook.SaveAs(szBaseName) 'This creates a filename but the old name remains visible to user
            Catch ex As Exception
                GerrorMessenger(ModNum, 45, ex.Message)
            Finally
                ThisWorkbook.bOpenKitsTemplate = False  'Exit this state to allow normal code to work
            End Try
        End Sub
#End Region

#Region " LiveData cells initialisation - Stat Analysis"
        ''' <summary>
        ''' Picks the variant from LDXmlExists. Both variants return True only when every range was
        ''' set without an exception, and otherwise return False after reporting the error.
        ''' </summary>
        Private Function StatAnalysisRange() As Boolean
            If LDXmlExists = True Then
                Return StatAnalysisRangeXML()
            Else
                Return StatAnalysisRangeNoXML()
            End If
        End Function
        ''' <summary>
        ''' Finds each statistic's header cell through XmlMapQuery, using a path under
        ''' /KITS/Stat_x0020_Analysis/, where _x0020_ is the XML encoding of a space. The data range
        ''' is the NumOfWavelength cells below the header.
        ''' </summary>
        Private Function StatAnalysisRangeXML() As Boolean
            Dim xPath As String
            Dim tempr1 As Excel.Range 'temporary range
            Dim NumOfWavelength As Integer
            Dim bResult As Boolean

            bResult = False
            xPath = "/KITS/Stat_x0020_Analysis/"
            NumOfWavelength = ThisWorkbook.m_Settings.NumOfWavelength 'no of type of wavelength

            Try
                tempr1 = m_LDSheet.XmlMapQuery(xPath & "Wavelength")
                If tempr1 IsNot Nothing Then
                    ' For example, with NumOfWavelength = 2 and the header at row 10, the range
                    ' covers rows 11 to 12. If the header isn't mapped, the query gives Nothing
                    ' and the range keeps its previous value.
                    MinMaxWavelen.Range = KitsApplication.Range(tempr1.Offset(1, 0), tempr1.Offset(NumOfWavelength, 0))
                End If

                tempr1 = m_LDSheet.XmlMapQuery(xPath & "Min_x0020_Loss")
                If tempr1 IsNot Nothing Then
                    MinLoss.Range = KitsApplication.Range(tempr1.Offset(1, 0), tempr1.Offset(NumOfWavelength, 0))
                    ' The same number format is applied to every loss and ORL range but not to the
                    ' wavelength range.
                    MinLoss.Range.NumberFormat = ThisWorkbook.f.Num(0, 2)
                End If

                tempr1 = m_LDSheet.XmlMapQuery(xPath & "Ave_x0020_Loss")
                If tempr1 IsNot Nothing Then
                    AveLoss.Range = KitsApplication.Range(tempr1.Offset(1, 0), tempr1.Offset(NumOfWavelength, 0))
                    AveLoss.Range.NumberFormat = ThisWorkbook.f.Num(0, 2)
                End If

                tempr1 = m_LDSheet.XmlMapQuery(xPath & "Max_x0020_Loss")
                If tempr1 IsNot Nothing Then
                    MaxLoss.Range = KitsApplication.Range(tempr1.Offset(1, 0), tempr1.Offset(NumOfWavelength, 0))
                    MaxLoss.Range.NumberFormat = ThisWorkbook.f.Num(0, 2)
                End If

                tempr1 = m_LDSheet.XmlMapQuery(xPath & "Min_x0020_ORL")
                If tempr1 IsNot Nothing Then
                    MinORL.Range = KitsApplication.Range(tempr1.Offset(1, 0), tempr1.Offset(NumOfWavelength, 0))
                    MinORL.Range.NumberFormat = ThisWorkbook.f.Num(0, 2)
                End If

                tempr1 = m_LDSheet.XmlMapQuery(xPath & "Ave_x0020_ORL")
                If tempr1 IsNot Nothing Then
                    AveORL.Range = KitsApplication.Range(tempr1.Offset(1, 0), tempr1.Offset(NumOfWavelength, 0))
                    AveORL.Range.NumberFormat = ThisWorkbook.f.Num(0, 2)
                End If

                tempr1 = m_LDSheet.XmlMapQuery(xPath & "Max_x0020_ORL")
                If tempr1 IsNot Nothing Then
                    MaxORL.Range = KitsApplication.Range(tempr1.Offset(1, 0), tempr1.Offset(NumOfWavelength, 0))
                    MaxORL.Range.NumberFormat = ThisWorkbook.f.Num(0, 2)
                End If

                ' Reached only if no query or assignment threw. A missing mapping still counts as
                ' success.
                bResult = True
            Catch ex As Exception
                GerrorMessenger(ModNum, 46, ex.Message)
            End Try
            Return bResult
        End Function
        ''' <summary>
        ''' Seven header cells sit side by side in one row in a fixed order: wavelength, min,
        ''' average and max loss, then min, average and max ORL. Each data range is the
        ''' NumOfWavelength cells below its header.
        ''' </summary>
        Private Function StatAnalysisRangeNoXML() As Boolean
            Dim tempr1 As Excel.Range 'temporary range
            Dim NumOfWavelength As Integer      'no of type of wavelength
            Dim bResult As Boolean

            bResult = False
            NumOfWavelength = ThisWorkbook.m_Settings.NumOfWavelength
            Try
                ' The start address is the column text joined to the row value, so StatAnalysisCol
                ' must be a column reference and StatAnalysisRow a row number, which together form
                ' a single A1-style address.
                tempr1 = KitsApplication.Range(ThisWorkbook.LDSheetRegions.StatAnalysisCol & ThisWorkbook.LDSheetRegions.StatAnalysisRow)
                If tempr1 IsNot Nothing Then
                    ' Range(a, b) covers the rectangle between the two cells. With NumOfWavelength
                    ' = 0, the second cell is the header itself, so the range spans the header and
                    ' the cell below it.
                    MinMaxWavelen.Range = KitsApplication.Range(tempr1.Offset(1, 0), tempr1.Offset(NumOfWavelength, 0))
                End If
                ' Each header is one column right of the previous one, so MaxORL's header is six
                ' columns right of the wavelength header.
                tempr1 = tempr1.Offset(0, 1)
                If tempr1 IsNot Nothing Then
                    MinLoss.Range = KitsApplication.Range(tempr1.Offset(1, 0), tempr1.Offset(NumOfWavelength, 0))
                    MinLoss.Range.NumberFormat = ThisWorkbook.f.Num(0, 2)
                End If
                tempr1 = tempr1.Offset(0, 1)
                If tempr1 IsNot Nothing Then
                    AveLoss.Range = KitsApplication.Range(tempr1.Offset(1, 0), tempr1.Offset(NumOfWavelength, 0))
                    AveLoss.Range.NumberFormat = ThisWorkbook.f.Num(0, 2)
                End If
                tempr1 = tempr1.Offset(0, 1)
                If tempr1 IsNot Nothing Then
                    MaxLoss.Range = KitsApplication.Range(tempr1.Offset(1, 0), tempr1.Offset(NumOfWavelength, 0))
                    MaxLoss.Range.NumberFormat = ThisWorkbook.f.Num(0, 2)
                End If
                tempr1 = tempr1.Offset(0, 1)
                If tempr1 IsNot Nothing Then
                    MinORL.Range = KitsApplication.Range(tempr1.Offset(1, 0), tempr1.Offset(NumOfWavelength, 0))
                    MinORL.Range.NumberFormat = ThisWorkbook.f.Num(0, 2)
                End If
                tempr1 = tempr1.Offset(0, 1)
                If tempr1 IsNot Nothing Then
                    AveORL.Range = KitsApplication.Range(tempr1.Offset(1, 0), tempr1.Offset(NumOfWavelength, 0))
                    AveORL.Range.NumberFormat = ThisWorkbook.f.Num(0, 2)
                End If
                tempr1 = tempr1.Offset(0, 1)
                If tempr1 IsNot Nothing Then
                    MaxORL.Range = KitsApplication.Range(tempr1.Offset(1, 0), tempr1.Offset(NumOfWavelength, 0))
                    MaxORL.Range.NumberFormat = ThisWorkbook.f.Num(0, 2)
                End If

                ' Reached only if every assignment above ran without an exception.
                bResult = True
            Catch ex As Exception
                ' Code 47 separates this path from the XML variant's code 46.
                GerrorMessenger(ModNum, 47, ex.Message)
            End Try
            Return bResult
        End Function
#End Region

    End Class
End Namespace
