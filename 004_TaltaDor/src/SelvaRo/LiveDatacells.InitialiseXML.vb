' Locates the worksheet cells that the workbook's XML map binds to report fields, and keeps them
' as Range references for the rest of the class to read and write. The work runs in independent
' sections: data row, project data, A and B terminals, cable details, pass/fail formulas,
' statistics range, new-report defaults and colours. Each section that fails adds its label to a
' running list instead of stopping the load. The list then decides whether LDXmlExists stays True,
' and whether the user is warned.
Imports System.Reflection
Imports System.Windows.Forms
Imports LanreLix.Terminal
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel
Imports Microsoft.VisualBasic
Imports System

Namespace SelvaRo
Partial Public Class LiveDatacells
#Region " Member Definitions "
#Region " Module Numbers "
#End Region

#Region " User Defined Cell References "
    ''' <summary>
    ''' Fixed cell whose interior colour is copied into ColorAMeter. It is a plain address, not an
    ''' XML mapping, so it keeps working when the map changes.
    ''' </summary>
    Private Const conFiberIDA As String = "A33"
    ''' <summary>
    ''' Fixed cell whose interior colour is copied into ColorBMeter.
    ''' </summary>
    Private Const conFiberIDB As String = "B33"
#End Region
#Region " Member Variables "

#End Region
#Region " XML Referenced Cell Definitions "

#End Region
#End Region

#Region " Constructors "
    ''' <summary>
    ''' Must run after m_LDSheet is set, because every lookup goes through it. strCell collects
    ''' labels such as "Cable Details, " so that one message can list every failed section, with a
    ''' trailing comma and space.
    ''' </summary>
    Public Sub LDInitialiseXML()
        Dim strPath As String
        Dim strCell As String = ""
        ' Starts optimistic and is cleared on any reported failure, so callers can test it once
        ' after this returns.
        LDXmlExists = True ' set to false if loading fails

        Try
            Try
                ' XmlMapQuery gives Nothing for an unmapped path, so reading .Row then throws and
                ' the data row is reported missing. Otherwise test data begins on the row after
                ' the first row of the mapped range.
                m_DataRow = m_LDSheet.XmlMapQuery("/KITS/Test_x0020_Data").Row + 1
            Catch ex As Exception
                strCell = "Data Row, "
            End Try

            strPath = "/KITS/Project_x0020_Data/"

            Try ' read Xml project data
                ' Assigning Nothing to these fields does not throw. This catch only reacts to a
                ' NullReferenceException raised inside the block.
                With JobDetailCells
                    .JobNo = m_LDSheet.XmlMapQuery(strPath & "Job_x0020_No")
                    .Project = m_LDSheet.XmlMapQuery(strPath & "Project")
                    .TestDate = m_LDSheet.XmlMapQuery(strPath & "Date")
                    .Subject = m_LDSheet.XmlMapQuery(strPath & "Subject")
                    .Stage = m_LDSheet.XmlMapQuery(strPath & "Stage")
                    .ReportNo = m_LDSheet.XmlMapQuery(strPath & "Report_x0020_No")
                    .Section = m_LDSheet.XmlMapQuery(strPath & "Section")
                    .Duct = m_LDSheet.XmlMapQuery(strPath & "Duct")
                    .ChannLink = m_LDSheet.XmlMapQuery(strPath & "Chann_x0020_Link")
                    .CircuitID = m_LDSheet.XmlMapQuery(strPath & "Circuit_x0020_ID")
                    .Cable = m_LDSheet.XmlMapQuery(strPath & "Cable")
                    .DrawingNo = m_LDSheet.XmlMapQuery(strPath & "Drawing_x0020_No")
                    .Route = m_LDSheet.XmlMapQuery(strPath & "Route")
                    .Sheath = m_LDSheet.XmlMapQuery(strPath & "Sheath")
                    .Other = m_LDSheet.XmlMapQuery(strPath & "Other")
                    .AddressA = m_LDSheet.XmlMapQuery(strPath & "Address_x0020_A")
                    .AddressB = m_LDSheet.XmlMapQuery(strPath & "Address_x0020_B")
                End With
            Catch ex As NullReferenceException
                strCell += "Project Data, "
            End Try

            Try ' read A terminal data
                strPath = "/KITS/A_x0020_Terminal/"
                ' The terminal paths are shared between A and B, and only the root element in
                ' strPath differs.
                With JobDetailCells.TerminalA
                    .TerminalName = m_LDSheet.XmlMapQuery(strPath & "Terminal_x0020_ID")
                    .SheathID = m_LDSheet.XmlMapQuery(strPath & "Sheath_x0020_ID")
                    .SourceType = m_LDSheet.XmlMapQuery(strPath & "Source_x0020_Type")
                    .SourceSN = m_LDSheet.XmlMapQuery(strPath & "Source_x0020_SN")
                    .MeterType = m_LDSheet.XmlMapQuery(strPath & "Meter_x0020_Type")
                    .MeterSN = m_LDSheet.XmlMapQuery(strPath & "Meter_x0020_SN")
                    .CalYN = m_LDSheet.XmlMapQuery(strPath & "Cal_x0020_YN")
                    .OperatorName = m_LDSheet.XmlMapQuery(strPath & "Operator_x0020_Name")
                    ' Assigning an unmapped result just stores Nothing, so this explicit check is
                    ' what flags a terminal whose elements are not all mapped.
                    If .TerminalName Is Nothing OrElse .SheathID Is Nothing OrElse .SourceType Is Nothing OrElse _
                        .SourceSN Is Nothing OrElse .MeterType Is Nothing OrElse .MeterSN Is Nothing OrElse _
                        .CalYN Is Nothing OrElse .OperatorName Is Nothing Then strCell += "A Terminal, "
                End With
            Catch ex As NullReferenceException
                strCell += "A Terminal, "
            End Try

            Try ' read B terminal data
                strPath = "/KITS/B_x0020_Terminal/"
                With JobDetailCells.TerminalB
                    .TerminalName = m_LDSheet.XmlMapQuery(strPath & "Terminal_x0020_ID")
                    .SheathID = m_LDSheet.XmlMapQuery(strPath & "Sheath_x0020_ID")
                    .SourceType = m_LDSheet.XmlMapQuery(strPath & "Source_x0020_Type")
                    .SourceSN = m_LDSheet.XmlMapQuery(strPath & "Source_x0020_SN")
                    .MeterType = m_LDSheet.XmlMapQuery(strPath & "Meter_x0020_Type")
                    .MeterSN = m_LDSheet.XmlMapQuery(strPath & "Meter_x0020_SN")
                    .CalYN = m_LDSheet.XmlMapQuery(strPath & "Cal_x0020_YN")
                    .OperatorName = m_LDSheet.XmlMapQuery(strPath & "Operator_x0020_Name")
                    If .TerminalName Is Nothing OrElse .SheathID Is Nothing OrElse .SourceType Is Nothing OrElse _
                        .SourceSN Is Nothing OrElse .MeterType Is Nothing OrElse .MeterSN Is Nothing OrElse _
                        .CalYN Is Nothing OrElse .OperatorName Is Nothing Then strCell += "B Terminal, "
                End With
            Catch ex As NullReferenceException
                strCell += "B Terminal, "
            End Try

            ' These values are read with no Nothing check, so a failure shows up only if one of
            ' the assignments throws.
            strPath = "/KITS/Cable_x0020_Details/"
            Try
                FibreCount = m_LDSheet.XmlMapQuery(strPath & "Fibre_x0020_Count")
                FibreType = m_LDSheet.XmlMapQuery(strPath & "Fibre_x0020_Type")
                ConnectorTypeA = m_LDSheet.XmlMapQuery(strPath & "Connector_x0020_Type_x0020_A")
                ConnectorTypeB = m_LDSheet.XmlMapQuery(strPath & "Connector_x0020_Type_x0020_B")
                ReferenceMethod = m_LDSheet.XmlMapQuery(strPath & "Reference_x0020_Method")
                ReferenceType = m_LDSheet.XmlMapQuery(strPath & "Reference_x0020_Type")
                FibreLength = m_LDSheet.XmlMapQuery(strPath & "Fibre_x0020_Cable_x0020_Length")
                TotalSplices = m_LDSheet.XmlMapQuery(strPath & "Number_x0020_Of_x0020_Splices")
                NumConnectors = m_LDSheet.XmlMapQuery(strPath & "Number_x0020_Of_x0020_Connectors")
                NumDevices = m_LDSheet.XmlMapQuery(strPath & "Number_x0020_Of_x0020_Devices")
                TestDirection = m_LDSheet.XmlMapQuery(strPath & "Test_x0020_Direction")
            Catch ex As Exception
                strCell += "Cable Details, "
            End Try

            Dim indx As Integer
            Try
                ' indx runs from 0 to 3 into PassFailParas, while the XML blocks are numbered 1 to
                ' 4.
                For indx = 0 To 3
                    strPath = "/KITS/PassFail_x0020_Formula" & indx + 1 & "/"
                    With PassFailParas(indx)
                        .Wavelength = m_LDSheet.XmlMapQuery(strPath & "Wavelength")
                        .FiberAttenuation = m_LDSheet.XmlMapQuery(strPath & "Fiber_x0020_Attenuation")
                        .SpliceLoss = m_LDSheet.XmlMapQuery(strPath & "Splice_x0020_Loss")
                        .ConnectorLoss = m_LDSheet.XmlMapQuery(strPath & "Connector_x0020_Loss")
                        .ConnectorLossOther = m_LDSheet.XmlMapQuery(strPath & "Connector_x0020_Loss_x0020_Other")
                        .DeviceLoss = m_LDSheet.XmlMapQuery(strPath & "Device_x0020_Loss")
                        .Uncertainty = m_LDSheet.XmlMapQuery(strPath & "Uncertainty")
                        .LimitFormula = m_LDSheet.XmlMapQuery(strPath & "Limit_x0020_Formula")
                        .MaxLossFormula = m_LDSheet.XmlMapQuery(strPath & "Max_x0020_Loss_x0020_Formula")
                        .ORLFormula = m_LDSheet.XmlMapQuery(strPath & "ORL_x0020_Formula")

                        ' Union needs real ranges, so one unmapped element in a formula block
                        ' makes this call fail, and the catch below names that block. Area lets
                        ' later code treat all ten cells of one formula as a single range.
                        .Area = General.KitsApplication.Union(.Wavelength, .FiberAttenuation, .SpliceLoss, .ConnectorLoss, _
                            .ConnectorLossOther, .DeviceLoss, .Uncertainty, .LimitFormula, .MaxLossFormula, .ORLFormula)
                    End With
                Next
            Catch ex As Exception
                ' indx is zero-based while the XML paths count from 1, so a failure reading
                ' PassFail_x0020_Formula3 is reported with indx + 1, which is 3. Formulas before the failing one keep
                ' their new cells, and the rest are not read.
                strCell &= "Pass Fail Formila" & CStr(indx + 1) & ", "
            End Try

            ' StatAnalysisRange reports its own success, and only a False result is added to the
            ' list.
            If Not StatAnalysisRange() Then strCell &= "Stat Analysis, "

            Try
                ' Only a newly created report gets today's date and a report number of the form
                ' Report- followed by the eight-digit year, month and day. The same values are
                ' mirrored into ThisWorkbook.JobDetailInfo as text.
                If ThisWorkbook.bIsNewKITS Then
                    JobDetailCells.TestDate.Value = Today
                    ThisWorkbook.JobDetailInfo.TestDate = CStr(JobDetailCells.TestDate.Value)
                    JobDetailCells.ReportNo.Value = "Report-" & Format(Today, "yyyyMMdd")
                    ThisWorkbook.JobDetailInfo.ReportNo = CStr(JobDetailCells.ReportNo.Value)
                End If

            Catch ex As Exception
                strCell += "Date, "
            End Try

            Try
                ' Fail colour is a fixed palette index. The other colours are read from existing
                ' cells so they follow the sheet's formatting. This needs TestDate and
                ' MinMaxWavelen to have been resolved.
                LDTestFailColor = 3
                LDRetestedColor = conLDRetestedColor
                ColorSemiAutoInput = JobDetailCells.TestDate.Interior.ColorIndex
                ColorKITSOutput = MinMaxWavelen.Range(1, 1).Interior.ColorIndex
                ColorAMeter = m_LDSheet.Range(conFiberIDA).Interior.ColorIndex
                ColorBMeter = m_LDSheet.Range(conFiberIDB).Interior.ColorIndex
            Catch ex As Exception
                strCell += "Cell Color, "
            End Try

        Catch ex As Exception
            ' Only exceptions that escape the inner handlers land here. The message already
            ' carries the partial list, so clearing strCell keeps the second message box from
            ' repeating it.
            LorraTra.General.GerrorMessenger(ModNum, 43, ex.Message & vbLf & vbLf & strCell)
            strCell = ""
            LDXmlExists = False
        End Try

        ' Any non-empty list means at least one section failed, so the user sees every failed
        ' label at once and the XML load is marked as failed.
        If strCell <> "" Then
            MsgBox(LorraTra.General.KITSMsg.GetString("XMLError3.Text") & " " & LorraTra.General.KITSMsg.GetString("SheetName2.Text") & " - " & strCell & vbLf & vbLf & LorraTra.General.KITSMsg.GetString("XMLError2.Text"), MsgBoxStyle.Exclamation)
            LDXmlExists = False
        End If

        ' Runs whether or not loading succeeded, so the save name is refreshed even after a
        ' partial load.
        UpdateSaveFileName()

    End Sub
#End Region

End Class
End Namespace
