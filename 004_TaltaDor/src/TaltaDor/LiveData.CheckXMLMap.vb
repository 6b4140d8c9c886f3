' Checks that the worksheet in mysheet has Excel XML map bindings for every element of the KITS
' schema that the add-in needs. It works in two passes. The first checks only that each top-level
' group under /KITS is mapped, and returns False without any message if one is absent. The second
' checks each group field by field and gathers the missing labels into one readable list, which
' goes into ThisWorkbook.KitsInitErrorMsg together with localized text from KITSMsg. The number of
' pass/fail formula groups checked follows ThisWorkbook.m_Settings.NumOfWavelength, so those
' settings must be loaded before this runs.
Imports System.Xml
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop
Imports System.IO
Imports System.Text
Imports LanreLix
Imports WelsaNix
Imports WelsaNix.LazerAddin

Namespace TaltaDor
    Partial Public Class LiveData

        ''' <summary>
        ''' Returns True only when neither pass finds anything missing. KitsInitErrorMsg is written
        ''' only when the second pass reaches its end with problems, so after a first-pass failure
        ''' the caller gets False with whatever message was there before.
        ''' </summary>
        Private Function CheckXMLMap() As Boolean
            ' Cleared by any missing group or any exception in the first pass, and it gates
            ' whether the detailed field check runs at all.
            Dim bSchemaExist As Boolean
            ' Collects "Group/Field, Field, " fragments across all groups. It starts as Nothing,
            ' which VB string concatenation and comparison treat as an empty string, so the final
            ' test still works when no group adds anything.
            Dim sMapbad As String = Nothing
            ' Holds the missing labels for the group being checked. It is reset before each group,
            ' and the outer Catch appends it, so after an exception it shows what the failing
            ' group had gathered so far.
            Dim sTmp As String = Nothing
            ' Default result, so the early exit after the first pass returns False.
            CheckXMLMap = False
            Try
                bSchemaExist = True
                ' XmlMapQuery returns Nothing when no cells are mapped to the XPath. "_x0020_" is
                ' the XML name encoding of a space, so this path is the element "Project Data"
                ' under the root KITS.
                If mysheet.XmlMapQuery("/KITS/Project_x0020_Data") Is Nothing Then bSchemaExist = False
                If mysheet.XmlMapQuery("/KITS/A_x0020_Terminal") Is Nothing Then bSchemaExist = False
                If mysheet.XmlMapQuery("/KITS/B_x0020_Terminal") Is Nothing Then bSchemaExist = False
                If mysheet.XmlMapQuery("/KITS/Cable_x0020_Details") Is Nothing Then bSchemaExist = False
                If mysheet.XmlMapQuery("/KITS/PassFail_x0020_Formula1") Is Nothing Then bSchemaExist = False
                ' Formula groups after the first are required only up to the configured wavelength
                ' count. With NumOfWavelength = 2, Formula2 is checked, but Formula3 and Formula4
                ' are not.
                If ThisWorkbook.m_Settings.NumOfWavelength >= 2 Then
                    If mysheet.XmlMapQuery("/KITS/PassFail_x0020_Formula2") Is Nothing Then bSchemaExist = False
                End If
                If ThisWorkbook.m_Settings.NumOfWavelength >= 3 Then
                    If mysheet.XmlMapQuery("/KITS/PassFail_x0020_Formula3") Is Nothing Then bSchemaExist = False
                End If
                If ThisWorkbook.m_Settings.NumOfWavelength >= 4 Then
                    If mysheet.XmlMapQuery("/KITS/PassFail_x0020_Formula4") Is Nothing Then bSchemaExist = False
                End If
                If mysheet.XmlMapQuery("/KITS/Test_x0020_Data") Is Nothing Then bSchemaExist = False
            Catch ex As Exception
                ' Any exception while querying is treated the same as a missing group, so the
                ' function simply returns False.
                bSchemaExist = False
            End Try

            ' Stops before the field check, so the detailed report below is only built when every
            ' top-level group exists.
            If Not bSchemaExist Then
                Exit Function
            End If

            Try
                ' Each group has its own Try. An exception in one group records just that group's
                ' name, and checking goes on with the next group.
                Try
                    ' PROJECT DATA
                    sTmp = ""
                    If mysheet.XmlMapQuery("/KITS/Project_x0020_Data/Job_x0020_No") Is Nothing Then sTmp += "Job No, "
                    If mysheet.XmlMapQuery("/KITS/Project_x0020_Data/Project") Is Nothing Then sTmp += "Project, "
                    If mysheet.XmlMapQuery("/KITS/Project_x0020_Data/Report_x0020_Date") Is Nothing Then sTmp += "Report Date, "
                    If mysheet.XmlMapQuery("/KITS/Project_x0020_Data/Operator1_x0020_Name") Is Nothing Then sTmp += "Operator1 Name, "
                    If mysheet.XmlMapQuery("/KITS/Project_x0020_Data/Operator2_x0020_Name") Is Nothing Then sTmp += "Operator2 Name, "
                    If mysheet.XmlMapQuery("/KITS/Project_x0020_Data/Report_x0020_No") Is Nothing Then sTmp += "Report No, "
                    If mysheet.XmlMapQuery("/KITS/Project_x0020_Data/Chann_x0020_Link") Is Nothing Then sTmp += "Chann Link, "
                    ' Only groups with missing fields add text. For example, if Report No and
                    ' Chann Link are unmapped, this appends "Project Data/Report No, Chann Link,
                    ' ".
                    If sTmp <> "" Then sMapbad += "Project Data/" + sTmp
                Catch ex As Exception
                    ' On an exception the whole group is reported by name, without its field list.
                    sMapbad += "Project Data, "
                End Try
                ' A TERMINAL
                Try
                    sTmp = ""
                    If mysheet.XmlMapQuery("/KITS/A_x0020_Terminal/Terminal_x0020_ID") Is Nothing Then sTmp += "Terminal ID, "
                    If mysheet.XmlMapQuery("/KITS/A_x0020_Terminal/Source_x0020_Type") Is Nothing Then sTmp += "Source Type, "
                    If mysheet.XmlMapQuery("/KITS/A_x0020_Terminal/Source_x0020_SN") Is Nothing Then sTmp += "Source SN, "
                    If mysheet.XmlMapQuery("/KITS/A_x0020_Terminal/Meter_x0020_Type") Is Nothing Then sTmp += "Meter Type, "
                    If mysheet.XmlMapQuery("/KITS/A_x0020_Terminal/Meter_x0020_SN") Is Nothing Then sTmp += "Meter SN, "
                    If mysheet.XmlMapQuery("/KITS/A_x0020_Terminal/Cal_x0020_YN") Is Nothing Then sTmp += "Cal YN, "
                    ' Same pattern as Project Data. A and B terminals are checked separately with
                    ' identical field sets, so each one's gaps are labelled with its own terminal.
                    If sTmp <> "" Then sMapbad += "A Terminal/" + sTmp
                Catch ex As Exception
                    sMapbad += "A Terminal, "
                End Try
                ' B TERMINAL
                Try
                    sTmp = ""
                    If mysheet.XmlMapQuery("/KITS/B_x0020_Terminal/Terminal_x0020_ID") Is Nothing Then sTmp += "Terminal ID, "
                    If mysheet.XmlMapQuery("/KITS/B_x0020_Terminal/Source_x0020_Type") Is Nothing Then sTmp += "Source Type, "
                    If mysheet.XmlMapQuery("/KITS/B_x0020_Terminal/Source_x0020_SN") Is Nothing Then sTmp += "Source SN, "
                    If mysheet.XmlMapQuery("/KITS/B_x0020_Terminal/Meter_x0020_Type") Is Nothing Then sTmp += "Meter Type, "
                    If mysheet.XmlMapQuery("/KITS/B_x0020_Terminal/Meter_x0020_SN") Is Nothing Then sTmp += "Meter SN, "
                    If mysheet.XmlMapQuery("/KITS/B_x0020_Terminal/Cal_x0020_YN") Is Nothing Then sTmp += "Cal YN, "
                    If sTmp <> "" Then sMapbad += "B Terminal/" + sTmp
                Catch ex As Exception
                    sMapbad += "B Terminal, "
                End Try
                ' CABLE DETAILS
                Try
                    sTmp = ""
                    ' Reported labels are display names and need not match the element names. Here
                    ' Number_Of_Test is reported as "Fibre Count".
                    If mysheet.XmlMapQuery("/KITS/Cable_x0020_Details/Number_x0020_Of_x0020_Test") Is Nothing Then sTmp += "Fibre Count, "
                    If mysheet.XmlMapQuery("/KITS/Cable_x0020_Details/Fibre_x0020_Type") Is Nothing Then sTmp += "Fibre Type, "
                    If mysheet.XmlMapQuery("/KITS/Cable_x0020_Details/Connector_x0020_Type_x0020_A") Is Nothing Then sTmp += "Connector Type A, "
                    If mysheet.XmlMapQuery("/KITS/Cable_x0020_Details/Connector_x0020_Type_x0020_B") Is Nothing Then sTmp += "Connector Type B, "
                    If mysheet.XmlMapQuery("/KITS/Cable_x0020_Details/Reference_x0020_Cords") Is Nothing Then sTmp += "Reference Cords, "
                    If mysheet.XmlMapQuery("/KITS/Cable_x0020_Details/Reference_x0020_End") Is Nothing Then sTmp += "Reference End, "
                    If mysheet.XmlMapQuery("/KITS/Cable_x0020_Details/Fibre_x0020_Cable_x0020_Length") Is Nothing Then sTmp += "Fibre Cable Length, "
                    If mysheet.XmlMapQuery("/KITS/Cable_x0020_Details/Number_x0020_Of_x0020_Splices") Is Nothing Then sTmp += "Number Of Splices, "
                    If mysheet.XmlMapQuery("/KITS/Cable_x0020_Details/Number_x0020_Of_x0020_Connectors") Is Nothing Then sTmp += "Number Of Connectors, "
                    If mysheet.XmlMapQuery("/KITS/Cable_x0020_Details/Number_x0020_Of_x0020_Devices") Is Nothing Then sTmp += "Number Of Devices, "
                    If mysheet.XmlMapQuery("/KITS/Cable_x0020_Details/Test_x0020_Direction") Is Nothing Then sTmp += "Test Direction, "
                    If sTmp <> "" Then sMapbad += "Cable Details/" + sTmp
                Catch ex As Exception
                    sMapbad += "Cable Details, "
                End Try
                ' PASS FAIL FORMULAS
                Dim i As Integer
                ' Checks PassFail_Formula1 through PassFail_FormulaN, where N is NumOfWavelength.
                ' If N is 0 or negative, the loop body never runs and no formula fields are
                ' checked.
                For i = 1 To ThisWorkbook.m_Settings.NumOfWavelength
                    Try
                        sTmp = ""
                        ' The group index is built into the path, so with i = 3 this queries
                        ' "/KITS/PassFail_x0020_Formula3/Wavelength".
                        If mysheet.XmlMapQuery("/KITS/PassFail_x0020_Formula" & CStr(i) & "/Wavelength") Is Nothing Then sTmp += "Wavelength, "
                        If mysheet.XmlMapQuery("/KITS/PassFail_x0020_Formula" & CStr(i) & "/Fiber_x0020_Attenuation") Is Nothing Then sTmp += "Fiber Attenuation, "
                        If mysheet.XmlMapQuery("/KITS/PassFail_x0020_Formula" & CStr(i) & "/Splice_x0020_Loss") Is Nothing Then sTmp += "Splice Loss, "
                        If mysheet.XmlMapQuery("/KITS/PassFail_x0020_Formula" & CStr(i) & "/Connector_x0020_Loss") Is Nothing Then sTmp += "Connector Loss, "
                        If mysheet.XmlMapQuery("/KITS/PassFail_x0020_Formula" & CStr(i) & "/Connector_x0020_Loss_x0020_Other") Is Nothing Then sTmp += "Connector Loss Other, "
                        If mysheet.XmlMapQuery("/KITS/PassFail_x0020_Formula" & CStr(i) & "/Device_x0020_Loss") Is Nothing Then sTmp += "Device Loss, "
                        If mysheet.XmlMapQuery("/KITS/PassFail_x0020_Formula" & CStr(i) & "/Uncertainty") Is Nothing Then sTmp += "Uncertainty, "
                        If mysheet.XmlMapQuery("/KITS/PassFail_x0020_Formula" & CStr(i) & "/Limit_x0020_Formula") Is Nothing Then sTmp += "Limit Formula, "
                        If mysheet.XmlMapQuery("/KITS/PassFail_x0020_Formula" & CStr(i) & "/Max_x0020_Loss_x0020_Formula") Is Nothing Then sTmp += "Max Loss Formula, "
                        If mysheet.XmlMapQuery("/KITS/PassFail_x0020_Formula" & CStr(i) & "/ORL_x0020_Formula") Is Nothing Then sTmp += "ORL Formula, "
                        ' The index stays in the group label. A gap in formula 2 reads "PassFail
                        ' Formula2/Wavelength, ".
                        If sTmp <> "" Then sMapbad += "PassFail Formula" & CStr(i) & "/" + sTmp
                    Catch ex As Exception
                        ' Only the failing formula group is named, and the loop continues with the
                        ' next index.
                        sMapbad += "PassFail Formula" & CStr(i) & ", "
                    End Try
                Next i
                ' STAT ANALYSIS
                Try
                    ' Stat Analysis had no element-level check in the first pass, so it is checked
                    ' here only through its seven fields.
                    sTmp = ""
                    If mysheet.XmlMapQuery("/KITS/Stat_x0020_Analysis/Wavelength") Is Nothing Then sTmp += "Wavelength, "
                    If mysheet.XmlMapQuery("/KITS/Stat_x0020_Analysis/Min_x0020_Loss") Is Nothing Then sTmp += "Min Loss, "
                    If mysheet.XmlMapQuery("/KITS/Stat_x0020_Analysis/Ave_x0020_Loss") Is Nothing Then sTmp += "Ave Loss, "
                    If mysheet.XmlMapQuery("/KITS/Stat_x0020_Analysis/Max_x0020_Loss") Is Nothing Then sTmp += "Max Loss, "
                    If mysheet.XmlMapQuery("/KITS/Stat_x0020_Analysis/Min_x0020_ORL") Is Nothing Then sTmp += "Min ORL, "
                    If mysheet.XmlMapQuery("/KITS/Stat_x0020_Analysis/Ave_x0020_ORL") Is Nothing Then sTmp += "Ave ORL, "
                    If mysheet.XmlMapQuery("/KITS/Stat_x0020_Analysis/Max_x0020_ORL") Is Nothing Then sTmp += "Max ORL, "
                    If sTmp <> "" Then sMapbad += "Stat Analysis/" + sTmp
                Catch ex As Exception
                    sMapbad += "Stat Analysis, "
                End Try
                ' TEST DATA
                Try
                    ' Test Data has the largest field list: every one of its 24 child elements
                    ' must be mapped.
                    sTmp = ""
                    If mysheet.XmlMapQuery("/KITS/Test_x0020_Data/Fibre_x0020_ID1") Is Nothing Then sTmp += "Fibre ID1, "
                    If mysheet.XmlMapQuery("/KITS/Test_x0020_Data/Fibre_x0020_ID2") Is Nothing Then sTmp += "Fibre ID2, "
                    If mysheet.XmlMapQuery("/KITS/Test_x0020_Data/Fibre_x0020_Length") Is Nothing Then sTmp += "Fibre Length, "
                    If mysheet.XmlMapQuery("/KITS/Test_x0020_Data/Number_x0020_Of_x0020_Splices") Is Nothing Then sTmp += "Number Of Splices, "
                    If mysheet.XmlMapQuery("/KITS/Test_x0020_Data/Number_x0020_Of_x0020_Connectors") Is Nothing Then sTmp += "Number Of Connectors, "
                    If mysheet.XmlMapQuery("/KITS/Test_x0020_Data/Mem_x0020_Location_x0020_A") Is Nothing Then sTmp += "Mem Location A, "
                    If mysheet.XmlMapQuery("/KITS/Test_x0020_Data/Mem_x0020_Location_x0020_B") Is Nothing Then sTmp += "Mem Location B, "
                    If mysheet.XmlMapQuery("/KITS/Test_x0020_Data/ID_TAG_x0020_A") Is Nothing Then sTmp += "ID_TAG A, "
                    If mysheet.XmlMapQuery("/KITS/Test_x0020_Data/ID_TAG_x0020_B") Is Nothing Then sTmp += "ID_TAG B, "
                    If mysheet.XmlMapQuery("/KITS/Test_x0020_Data/Test_x0020_Wavelength") Is Nothing Then sTmp += "Test Wavelength, "
                    If mysheet.XmlMapQuery("/KITS/Test_x0020_Data/Fibre_x0020_Max_x0020_Loss") Is Nothing Then sTmp += "Fibre Max Loss, "
                    If mysheet.XmlMapQuery("/KITS/Test_x0020_Data/A_x0020_Ref") Is Nothing Then sTmp += "A Ref, "
                    If mysheet.XmlMapQuery("/KITS/Test_x0020_Data/B_x0020_Power") Is Nothing Then sTmp += "B Power, "
                    If mysheet.XmlMapQuery("/KITS/Test_x0020_Data/AB_x0020_Link_x0020_Loss") Is Nothing Then sTmp += "AB Link Loss, "
                    If mysheet.XmlMapQuery("/KITS/Test_x0020_Data/B_x0020_Ref") Is Nothing Then sTmp += "B Ref, "
                    If mysheet.XmlMapQuery("/KITS/Test_x0020_Data/A_x0020_Power") Is Nothing Then sTmp += "A Power, "
                    If mysheet.XmlMapQuery("/KITS/Test_x0020_Data/BA_x0020_Link_x0020_Loss") Is Nothing Then sTmp += "BA Link Loss, "
                    If mysheet.XmlMapQuery("/KITS/Test_x0020_Data/AV_x0020_Link_x0020_Loss") Is Nothing Then sTmp += "AV Link Loss, "
                    If mysheet.XmlMapQuery("/KITS/Test_x0020_Data/IL_x0020_Margin") Is Nothing Then sTmp += "IL Margin, "
                    If mysheet.XmlMapQuery("/KITS/Test_x0020_Data/A_x0020_Return_x0020_Loss") Is Nothing Then sTmp += "A Return Loss, "
                    If mysheet.XmlMapQuery("/KITS/Test_x0020_Data/B_x0020_Return_x0020_Loss") Is Nothing Then sTmp += "B Return Loss, "
                    If mysheet.XmlMapQuery("/KITS/Test_x0020_Data/ORL_x0020_Margin") Is Nothing Then sTmp += "ORL Margin, "
                    If mysheet.XmlMapQuery("/KITS/Test_x0020_Data/Pass_x0020_Fail_x0020_Test") Is Nothing Then sTmp += "Pass Fail Test, "
                    If mysheet.XmlMapQuery("/KITS/Test_x0020_Data/Test_x0020_Time") Is Nothing Then sTmp += "Test Time, "
                    ' Same reporting format as the other groups, with the group name followed by
                    ' its missing field labels.
                    If sTmp <> "" Then sMapbad += "Test Data/" + sTmp
                Catch ex As Exception
                    sMapbad += "Test Data, "
                End Try
            Catch ex As Exception
                ' Reached only for errors outside the per-group handlers, such as reading
                ' NumOfWavelength for the loop bounds. It rebuilds sMapbad as "/KITS/" plus the
                ' collected text, " - ", and the current group's partial list.
                sMapbad = "/KITS/" + sMapbad + " - " + sTmp
            End Try
            ' Any non-empty collection means at least one field or group failed, whether it was
            ' found unmapped or raised an exception.
            If sMapbad <> "" Then
                ' Error in XML Schema file
                ThisWorkbook.KitsInitErrorMsg = KITSMsg.GetString("XMLError3.Text") + " " + KITSMsg.GetString("SheetName2.Text") + " - " + sMapbad + vbLf + vbLf + KITSMsg.GetString("XMLError5.Text")
                CheckXMLMap = False
            Else
                ' Reached only when every group and field in the second pass resolved to a mapped
                ' range.
                CheckXMLMap = True
            End If
        End Function

    End Class
End Namespace
