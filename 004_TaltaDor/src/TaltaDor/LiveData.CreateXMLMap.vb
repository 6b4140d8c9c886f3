' Binds cells on mysheet to XPath elements of the workbook's LDxmlMap so the sheet can be read and
' written as XML under a /KITS root. Nothing is bound unless the Excel application reports that
' arbitrary XML support is available. Each block of the sheet is bound in its own Try. A failure
' appends that block's name to ErrorReturn and lets the later blocks continue. At the end the
' collected names are reported through GerrorMessenger, and the function returns True only when
' every block was bound cleanly.
Imports Microsoft.Office.Interop
Imports LanreLix
Imports WelsaNix

Namespace TaltaDor
Partial Public Class LiveData
    'Module arias (const) for Modules defined in each WorkBook (Userform)
    ' This value must be unique amongst all UserForms
    ' XML definitions
    '*******************************

    Private Const DataIDCell As String = "U31"

    ''' <summary>
    ''' Returns False when XML support is missing, when an exception escapes to the outer Catch, or
    ''' when any block failed. It returns True only when all of them succeeded.
    ''' </summary>
    Private Function CreateXMLMap() As Boolean
        Dim ret As Boolean = False
        Dim XMLSupported As Boolean = False
        ' Reading ArbitraryXMLSupportAvailable can throw, so an exception here is treated the same
        ' as "not supported".
        Try
            XMLSupported = KitsApplication.ArbitraryXMLSupportAvailable
        Catch ex As Exception
            XMLSupported = False
        End Try
        ' When XML is unsupported the whole mapping is skipped and ret stays False.
        If XMLSupported = True Then
            'Try to create the xml map
            Dim ErrorList As ArrayList
            Dim MyPath As String
            Dim InputRange As Excel.Range
            Dim DataID As String
            Dim ErrorReturn As String
            Try
                ErrorList = New ArrayList
                ErrorReturn = ""
                'Find Each individual column and make xml for it
                MyPath = "/KITS/Project_x0020_Data/"
                ' Project Data uses three anchor cells and steps down rows from each. For example,
                ' if JobDetailsCol3 were E5, then Report_Date goes to E5, Report_No to E6 and
                ' Chann_Link to E7. Because the block shares one Try, the first failing cell stops
                ' every binding after it in this block.
                Try
                    InputRange = mysheet.Range(JobDetailsCol1)
                    InputRange.XPath.SetValue(ThisWorkbook.LDxmlMap, MyPath & "Job_x0020_No")
                    InputRange = InputRange.Offset(1, 0)
                    InputRange.XPath.SetValue(ThisWorkbook.LDxmlMap, MyPath & "Operator1_x0020_Name")

                    InputRange = mysheet.Range(JobDetailsCol2)
                    InputRange.XPath.SetValue(ThisWorkbook.LDxmlMap, MyPath & "Project")
                    InputRange = InputRange.Offset(1, 0)
                    InputRange.XPath.SetValue(ThisWorkbook.LDxmlMap, MyPath & "Operator2_x0020_Name")

                    InputRange = mysheet.Range(JobDetailsCol3)
                    InputRange.XPath.SetValue(ThisWorkbook.LDxmlMap, MyPath & "Report_x0020_Date")
                    InputRange = InputRange.Offset(1, 0)
                    InputRange.XPath.SetValue(ThisWorkbook.LDxmlMap, MyPath & "Report_x0020_No")
                    InputRange = InputRange.Offset(1, 0)
                    InputRange.XPath.SetValue(ThisWorkbook.LDxmlMap, MyPath & "Chann_x0020_Link")

                Catch ex As Exception
                    ' This first block assigns with = and the later ones append with &=, so
                    ' ErrorReturn starts as a list of failed block names, each followed by ", ".
                    ErrorReturn = "Project Data, "
                End Try

                MyPath = "/KITS/A_x0020_Terminal/"
                ' The range is looked up outside the inner Try. A bad TerminalCell address
                ' therefore falls through to the outer Catch and abandons all the remaining
                ' blocks.
                InputRange = mysheet.Range(TerminalCell)
                Try
                    InputRange.XPath.SetValue(ThisWorkbook.LDxmlMap, MyPath & "Terminal_x0020_ID")
                    ' Terminal fields run across one row. With TerminalCell at C10, Terminal_ID is
                    ' C10, Source_Type D10, Source_SN E10, Meter_Type F10, Meter_SN G10 and Cal_YN
                    ' H10.
                    InputRange = InputRange.Offset(0, 1)
                    InputRange.XPath.SetValue(ThisWorkbook.LDxmlMap, MyPath & "Source_x0020_Type")
                    InputRange = InputRange.Offset(0, 1)
                    InputRange.XPath.SetValue(ThisWorkbook.LDxmlMap, MyPath & "Source_x0020_SN")
                    InputRange = InputRange.Offset(0, 1)
                    InputRange.XPath.SetValue(ThisWorkbook.LDxmlMap, MyPath & "Meter_x0020_Type")
                    InputRange = InputRange.Offset(0, 1)
                    InputRange.XPath.SetValue(ThisWorkbook.LDxmlMap, MyPath & "Meter_x0020_SN")
                    InputRange = InputRange.Offset(0, 1)
                    InputRange.XPath.SetValue(ThisWorkbook.LDxmlMap, MyPath & "Cal_x0020_YN")
                Catch ex As Exception
                    ErrorReturn &= "A Terminal, "
                End Try

                MyPath = "/KITS/B_x0020_Terminal/"

                ' The B terminal is the row directly below the A terminal and uses the same
                ' six-column layout.
                InputRange = mysheet.Range(TerminalCell).Offset(1, 0)
                Try
                    InputRange.XPath.SetValue(ThisWorkbook.LDxmlMap, MyPath & "Terminal_x0020_ID")
                    InputRange = InputRange.Offset(0, 1)
                    InputRange.XPath.SetValue(ThisWorkbook.LDxmlMap, MyPath & "Source_x0020_Type")
                    InputRange = InputRange.Offset(0, 1)
                    InputRange.XPath.SetValue(ThisWorkbook.LDxmlMap, MyPath & "Source_x0020_SN")
                    InputRange = InputRange.Offset(0, 1)
                    InputRange.XPath.SetValue(ThisWorkbook.LDxmlMap, MyPath & "Meter_x0020_Type")
                    InputRange = InputRange.Offset(0, 1)
                    InputRange.XPath.SetValue(ThisWorkbook.LDxmlMap, MyPath & "Meter_x0020_SN")
                    InputRange = InputRange.Offset(0, 1)
                    InputRange.XPath.SetValue(ThisWorkbook.LDxmlMap, MyPath & "Cal_x0020_YN")
                Catch ex As Exception
                    ErrorReturn &= "B Terminal, "
                End Try

                MyPath = "/KITS/Cable_x0020_Details/"
                Try
                    ' Cable Details fills six rows down the first column and five rows down the
                    ' second, all under the same element prefix.
                    InputRange = mysheet.Range(CableDetailsCol1)
                    InputRange.XPath.SetValue(ThisWorkbook.LDxmlMap, MyPath & "Number_x0020_Of_x0020_Test")
                    InputRange = InputRange.Offset(1, 0)
                    InputRange.XPath.SetValue(ThisWorkbook.LDxmlMap, MyPath & "Fibre_x0020_Type")
                    InputRange = InputRange.Offset(1, 0)
                    InputRange.XPath.SetValue(ThisWorkbook.LDxmlMap, MyPath & "Connector_x0020_Type_x0020_A")
                    InputRange = InputRange.Offset(1, 0)
                    InputRange.XPath.SetValue(ThisWorkbook.LDxmlMap, MyPath & "Connector_x0020_Type_x0020_B")
                    InputRange = InputRange.Offset(1, 0)
                    InputRange.XPath.SetValue(ThisWorkbook.LDxmlMap, MyPath & "Reference_x0020_Cords")
                    InputRange = InputRange.Offset(1, 0)
                    InputRange.XPath.SetValue(ThisWorkbook.LDxmlMap, MyPath & "Reference_x0020_End")


                    InputRange = mysheet.Range(CableDetailsCol2)
                    InputRange.XPath.SetValue(ThisWorkbook.LDxmlMap, MyPath & "Fibre_x0020_Cable_x0020_Length")
                    InputRange = InputRange.Offset(1, 0)
                    InputRange.XPath.SetValue(ThisWorkbook.LDxmlMap, MyPath & "Number_x0020_Of_x0020_Splices")
                    InputRange = InputRange.Offset(1, 0)
                    InputRange.XPath.SetValue(ThisWorkbook.LDxmlMap, MyPath & "Number_x0020_Of_x0020_Connectors")
                    InputRange = InputRange.Offset(1, 0)
                    InputRange.XPath.SetValue(ThisWorkbook.LDxmlMap, MyPath & "Number_x0020_Of_x0020_Devices")
                    InputRange = InputRange.Offset(1, 0)
                    InputRange.XPath.SetValue(ThisWorkbook.LDxmlMap, MyPath & "Test_x0020_Direction")
                Catch ex As Exception
                    ErrorReturn &= "Cable Details, "
                End Try

                ' ErrorList is reused here as a list of element names, not errors. These ten names
                ' are applied unchanged to each of the four pass/fail formula columns.
                ErrorList.Clear()
                ErrorList.Add("Wavelength")
                ErrorList.Add("Fiber_x0020_Attenuation")
                ErrorList.Add("Splice_x0020_Loss")
                ErrorList.Add("Connector_x0020_Loss")
                ErrorList.Add("Connector_x0020_Loss_x0020_Other")
                ErrorList.Add("Device_x0020_Loss")
                ErrorList.Add("Uncertainty")
                ErrorList.Add("Limit_x0020_Formula")
                ErrorList.Add("Max_x0020_Loss_x0020_Formula")
                ErrorList.Add("ORL_x0020_Formula")

                MyPath = "/KITS/PassFail_x0020_Formula1/"
                InputRange = mysheet.Range(PassFailFormulaCell)
                Try
                    ' Each name takes the next row down. Formula1 therefore covers ten rows
                    ' starting at PassFailFormulaCell, and a failure leaves the rows below it
                    ' unbound.
                    For Each DataID In ErrorList
                        InputRange.XPath.SetValue(ThisWorkbook.LDxmlMap, MyPath & DataID)
                        InputRange = InputRange.Offset(1, 0)
                    Next
                Catch ex As Exception
                    ErrorReturn &= "Fass Fail Formula1, "
                End Try

                MyPath = "/KITS/PassFail_x0020_Formula2/"
                ' Formula N sits N-1 columns to the right of PassFailFormulaCell, with the same
                ' ten rows.
                InputRange = mysheet.Range(PassFailFormulaCell).Offset(0, 1)
                Try
                    For Each DataID In ErrorList
                        InputRange.XPath.SetValue(ThisWorkbook.LDxmlMap, MyPath & DataID)
                        InputRange = InputRange.Offset(1, 0)
                    Next
                Catch ex As Exception
                    ErrorReturn &= "Fass Fail Formula2, "
                End Try

                MyPath = "/KITS/PassFail_x0020_Formula3/"
                InputRange = mysheet.Range(PassFailFormulaCell).Offset(0, 2)
                Try
                    For Each DataID In ErrorList
                        InputRange.XPath.SetValue(ThisWorkbook.LDxmlMap, MyPath & DataID)
                        InputRange = InputRange.Offset(1, 0)
                    Next
                Catch ex As Exception
                    ErrorReturn &= "Fass Fail Formula3, "
                End Try

                MyPath = "/KITS/PassFail_x0020_Formula4/"
                InputRange = mysheet.Range(PassFailFormulaCell).Offset(0, 3)
                Try
                    For Each DataID In ErrorList
                        InputRange.XPath.SetValue(ThisWorkbook.LDxmlMap, MyPath & DataID)
                        InputRange = InputRange.Offset(1, 0)
                    Next
                Catch ex As Exception
                    ErrorReturn &= "Fass Fail Formula4, "
                End Try

                ErrorList.Clear()
                ErrorList.Add("Wavelength")
                ErrorList.Add("Min_x0020_Loss")
                ErrorList.Add("Ave_x0020_Loss")
                ErrorList.Add("Max_x0020_Loss")
                ErrorList.Add("Min_x0020_ORL")
                ErrorList.Add("Ave_x0020_ORL")
                ErrorList.Add("Max_x0020_ORL")
                MyPath = "/KITS/Stat_x0020_Analysis/"
                ' DataID is reused as a column letter here, starting at column I.
                DataID = "I"

                Try
                    For Each InputVal As String In ErrorList
                        InputRange = mysheet.Range(DataID & StatAnalysisRow)
                        InputRange.XPath.SetValue(ThisWorkbook.LDxmlMap, MyPath & InputVal)
                        ' Advancing the character code walks the columns I, J, K, L, M, N and O
                        ' for the seven names on StatAnalysisRow. This only works for
                        ' single-letter columns, which holds because there are just seven names
                        ' starting at I.
                        DataID = ChrW(AscW(DataID) + 1)
                    Next
                Catch ex As Exception
                    ErrorReturn &= "Stat Analysis, "
                End Try

                'Test Data
                ErrorList.Clear()
                ErrorList.Add("Test_x0020_Wavelength")
                ErrorList.Add("Fibre_x0020_Max_x0020_Loss")
                ErrorList.Add("A_x0020_Ref")
                ErrorList.Add("B_x0020_Power")
                ErrorList.Add("AB_x0020_Link_x0020_Loss")
                ErrorList.Add("B_x0020_Ref")
                ErrorList.Add("A_x0020_Power")
                ErrorList.Add("BA_x0020_Link_x0020_Loss")
                ErrorList.Add("AV_x0020_Link_x0020_Loss")
                ErrorList.Add("IL_x0020_Margin")
                ErrorList.Add("A_x0020_Return_x0020_Loss")
                ErrorList.Add("B_x0020_Return_x0020_Loss")
                ErrorList.Add("ORL_x0020_Margin")
                ErrorList.Add("Pass_x0020_Fail_x0020_Test")
                ErrorList.Add("Test_x0020_Time")

                MyPath = "/KITS/Test_x0020_Data/"
                ' Fibre_ID1 and Fibre_ID2 are bound side by side starting at TestDataCell. The
                ' cell below each one is written directly with the text "1" rather than being
                ' bound.
                InputRange = mysheet.Range(TestDataCell)
                Try
                    InputRange.XPath.SetValue(ThisWorkbook.LDxmlMap, MyPath & "Fibre_x0020_ID1")
                    InputRange.Offset(1, 0).Value = CStr(1)
                    InputRange = InputRange.Offset(0, 1)
                    InputRange.XPath.SetValue(ThisWorkbook.LDxmlMap, MyPath & "Fibre_x0020_ID2")
                    InputRange.Offset(1, 0).Value = CStr(1)
                    InputRange = InputRange.Offset(0, 1)
                    InputRange.XPath.SetValue(ThisWorkbook.LDxmlMap, MyPath & "Fibre_x0020_Length")
                    InputRange = InputRange.Offset(0, 1)
                    InputRange.XPath.SetValue(ThisWorkbook.LDxmlMap, MyPath & "Number_x0020_Of_x0020_Splices")
                    InputRange = InputRange.Offset(0, 1)
                    InputRange.XPath.SetValue(ThisWorkbook.LDxmlMap, MyPath & "Number_x0020_Of_x0020_Connectors")
                    ' This final step leaves InputRange five columns right of TestDataCell, so the
                    ' Test Data loop continues from there. If the Try above fails partway,
                    ' InputRange stays on the failing cell and the loop starts from that cell
                    ' instead.
                    InputRange = InputRange.Offset(0, 1)

                Catch ex As Exception
                    ErrorReturn &= "Fiber Index, "
                End Try
                Try
                    ' The fifteen test element names go into consecutive columns on the same row,
                    ' continuing after Number_Of_Connectors.
                    For Each MyEntry As String In ErrorList
                        InputRange.XPath.SetValue(ThisWorkbook.LDxmlMap, MyPath & MyEntry)
                        InputRange = InputRange.Offset(0, 1)
                    Next
                Catch ex As Exception
                    ErrorReturn &= "Test Data, "
                End Try

                ' MyPath still holds the Test_Data prefix, so the four identification cells from
                ' DataIDCell (U31 through X31) become further Test_Data elements.
                InputRange = mysheet.Range(DataIDCell)
                Try
                    InputRange.XPath.SetValue(ThisWorkbook.LDxmlMap, MyPath & "Mem_x0020_Location_x0020_A")
                    InputRange = InputRange.Offset(0, 1)
                    InputRange.XPath.SetValue(ThisWorkbook.LDxmlMap, MyPath & "Mem_x0020_Location_x0020_B")
                    InputRange = InputRange.Offset(0, 1)
                    InputRange.XPath.SetValue(ThisWorkbook.LDxmlMap, MyPath & "ID_TAG_x0020_A")
                    InputRange = InputRange.Offset(0, 1)
                    InputRange.XPath.SetValue(ThisWorkbook.LDxmlMap, MyPath & "ID_TAG_x0020_B")
                Catch ex As Exception
                    ErrorReturn &= "Data Identification, "
                End Try

            Catch ex As Exception
                ' An exception outside the per-block Trys is reported as message 27, with its text
                ' followed by whichever block names had already failed. The function then returns
                ' False.
                GerrorMessenger(ModNum, 27, ex.Message & vbLf & vbLf & ErrorReturn)
                ErrorReturn = ""
                Return ret
            End Try
            ' A non-empty ErrorReturn means at least one block failed. Those names, still with
            ' their trailing comma, are placed between the localized XMLError1/SheetName2 text and
            ' the XMLError2 text.
            If ErrorReturn <> "" Then
                'Error Has Occured, either all throughout, or for one or more items
                GerrorMessenger(ModNum, 41, KitsMsg.GetString("XMLError1.Text") & KitsMsg.GetString("SheetName2.Text") & " - " & ErrorReturn & vbLf & KitsMsg.GetString("XMLError2.Text"))
            Else
                ' ret becomes True only when every block finished without an exception.
                ret = True
            End If
        End If
        ' Reached with False when XML support is unavailable or a block failed, and with True
        ' otherwise.
        Return ret

    End Function
End Class
End Namespace
