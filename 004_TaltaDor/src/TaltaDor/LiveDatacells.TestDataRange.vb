' Two routines re-anchor the live data cell objects of this partial class onto worksheet column
' ranges sized to the current cable. One routine finds each column's header cell through the live
' data sheet's XML map. The other starts from one configured header cell and steps right one
' column per field, so it relies on a fixed column order. Both routines then set number formats on
' the measured-value columns, hide the formula column, and draw double borders at the edges of
' column groups. Each finishes by calling LDSetDataColumnColor, and errors are reported through
' GerrorMessenger with distinct codes rather than rethrown.
Imports System.Windows.Forms
Imports Microsoft.Office.Interop

Namespace TaltaDor
Partial Public Class LiveDatacells


    ''' <summary>
    ''' Each XmlMapQuery returns the header cell mapped to one element under /KITS/Test_x0020_Data/,
    ''' where _x0020_ is the XML name encoding of a space. Data rows start one row below that
    ''' header, so the columns may sit in any order or position on the sheet.
    ''' </summary>
    Private Sub UpdateTestDataRangeXML()
        'updates the live data cells and their corresponding data cells when the cable is changed and data columns are positioned using XML. 
        Dim PathString = "/KITS/Test_x0020_Data/"
        ' One row per fibre per wavelength: for example, 12 fibres at 2 wavelengths gives 24 rows
        ' under every header. With a product of 0, the two corners become the row below the header
        ' and the header itself, so each range still spans two cells.
        Dim FibreCountXML = ThisWorkbook.m_CableDetails.FibreCount * ThisWorkbook.m_Settings.NumOfWavelength

        ' An exception from any query or assignment below, outside the inner border block, skips
        ' the remaining fields, the borders and the colouring, and is reported with code 4.
        Try
            Dim LDRange As Excel.Range
            LDRange = m_LDSheet.XmlMapQuery(PathString + "Fibre_x0020_ID1")
            ' Range(corner, corner) spans from one row below the header to FibreCountXML rows
            ' below it, inclusive. That gives exactly FibreCountXML cells: with 24, rows header+1
            ' through header+24.
            FibreID1.Range = General.KitsApplication.Range(LDRange.Offset(1, 0), LDRange.Offset(FibreCountXML, 0))
            LDRange = m_LDSheet.XmlMapQuery(PathString + "Fibre_x0020_ID2")
            FibreID2.Range = General.KitsApplication.Range(LDRange.Offset(1, 0), LDRange.Offset(FibreCountXML, 0))
            LDRange = m_LDSheet.XmlMapQuery(PathString + "Fibre_x0020_Length")
            FibreLength.Range = General.KitsApplication.Range(LDRange.Offset(1, 0), LDRange.Offset(FibreCountXML, 0))
            LDRange = m_LDSheet.XmlMapQuery(PathString + "Number_x0020_Of_x0020_Splices")
            NumberSplices.Range = General.KitsApplication.Range(LDRange.Offset(1, 0), LDRange.Offset(FibreCountXML, 0))
            LDRange = m_LDSheet.XmlMapQuery(PathString + "Number_x0020_Of_x0020_Connectors")
            NumberConnectors.Range = General.KitsApplication.Range(LDRange.Offset(1, 0), LDRange.Offset(FibreCountXML, 0))
            LDRange = m_LDSheet.XmlMapQuery(PathString + "Test_x0020_Wavelength")
            TestWavelength.Range = General.KitsApplication.Range(LDRange.Offset(1, 0), LDRange.Offset(FibreCountXML, 0))
            LDRange = m_LDSheet.XmlMapQuery(PathString + "Fibre_x0020_Max_x0020_Loss")
            FibreMaxLoss.Range = General.KitsApplication.Range(LDRange.Offset(1, 0), LDRange.Offset(FibreCountXML, 0))
            ' Only the measured-value columns from FibreMaxLoss through ORLMargin receive this
            ' number format.
            FibreMaxLoss.Range.NumberFormat = ThisWorkbook.f.Num(0, 2)
            LDRange = m_LDSheet.XmlMapQuery(PathString + "A_x0020_Ref")
            ReferenceA.Range = General.KitsApplication.Range(LDRange.Offset(1, 0), LDRange.Offset(FibreCountXML, 0))
            ReferenceA.Range.NumberFormat = ThisWorkbook.f.Num(0, 2)
            LDRange = m_LDSheet.XmlMapQuery(PathString + "B_x0020_Power")
            PowerB.Range = General.KitsApplication.Range(LDRange.Offset(1, 0), LDRange.Offset(FibreCountXML, 0))
            PowerB.Range.NumberFormat = ThisWorkbook.f.Num(0, 2)
            LDRange = m_LDSheet.XmlMapQuery(PathString + "AB_x0020_Link_x0020_Loss")
            LinkLossAtoB.Range = General.KitsApplication.Range(LDRange.Offset(1, 0), LDRange.Offset(FibreCountXML, 0))
            LinkLossAtoB.Range.NumberFormat = ThisWorkbook.f.Num(0, 2)
            LDRange = m_LDSheet.XmlMapQuery(PathString + "B_x0020_Ref")
            ReferenceB.Range = General.KitsApplication.Range(LDRange.Offset(1, 0), LDRange.Offset(FibreCountXML, 0))
            ReferenceB.Range.NumberFormat = ThisWorkbook.f.Num(0, 2)
            LDRange = m_LDSheet.XmlMapQuery(PathString + "A_x0020_Power")
            PowerA.Range = General.KitsApplication.Range(LDRange.Offset(1, 0), LDRange.Offset(FibreCountXML, 0))
            PowerA.Range.NumberFormat = ThisWorkbook.f.Num(0, 2)
            LDRange = m_LDSheet.XmlMapQuery(PathString + "BA_x0020_Link_x0020_Loss")
            LinkLossBtoA.Range = General.KitsApplication.Range(LDRange.Offset(1, 0), LDRange.Offset(FibreCountXML, 0))
            LinkLossBtoA.Range.NumberFormat = ThisWorkbook.f.Num(0, 2)
            LDRange = m_LDSheet.XmlMapQuery(PathString + "AV_x0020_Link_x0020_Loss")
            LinkLossAverage.Range = General.KitsApplication.Range(LDRange.Offset(1, 0), LDRange.Offset(FibreCountXML, 0))
            LinkLossAverage.Range.NumberFormat = ThisWorkbook.f.Num(0, 2)
            LDRange = m_LDSheet.XmlMapQuery(PathString + "IL_x0020_Margin")
            ILMargin.Range = General.KitsApplication.Range(LDRange.Offset(1, 0), LDRange.Offset(FibreCountXML, 0))
            ILMargin.Range.NumberFormat = ThisWorkbook.f.Num(0, 2)
            LDRange = m_LDSheet.XmlMapQuery(PathString + "A_x0020_Return_x0020_Loss")
            ReturnLossA.Range = General.KitsApplication.Range(LDRange.Offset(1, 0), LDRange.Offset(FibreCountXML, 0))
            ReturnLossA.Range.NumberFormat = ThisWorkbook.f.Num(0, 2)
            LDRange = m_LDSheet.XmlMapQuery(PathString + "B_x0020_Return_x0020_Loss")
            ReturnLossB.Range = General.KitsApplication.Range(LDRange.Offset(1, 0), LDRange.Offset(FibreCountXML, 0))
            ReturnLossB.Range.NumberFormat = ThisWorkbook.f.Num(0, 2)
            LDRange = m_LDSheet.XmlMapQuery(PathString + "ORL_x0020_Margin")
            ORLMargin.Range = General.KitsApplication.Range(LDRange.Offset(1, 0), LDRange.Offset(FibreCountXML, 0))
            ORLMargin.Range.NumberFormat = ThisWorkbook.f.Num(0, 2)
            ' PassFailTest, TestTime, the memory location and tag columns, and the ID, length,
            ' splice, connector and wavelength columns above get no NumberFormat assignment here,
            ' so they keep whatever format their cells already carry.
            LDRange = m_LDSheet.XmlMapQuery(PathString + "Pass_x0020_Fail_x0020_Test")
            PassFailTest.Range = General.KitsApplication.Range(LDRange.Offset(1, 0), LDRange.Offset(FibreCountXML, 0))
            LDRange = m_LDSheet.XmlMapQuery(PathString + "Test_x0020_Time")
            TestTime.Range = General.KitsApplication.Range(LDRange.Offset(1, 0), LDRange.Offset(FibreCountXML, 0))
            LDRange = m_LDSheet.XmlMapQuery(PathString + "Mem_x0020_Location_x0020_A")
            MemLocationA.Range = General.KitsApplication.Range(LDRange.Offset(1, 0), LDRange.Offset(FibreCountXML, 0))
            LDRange = m_LDSheet.XmlMapQuery(PathString + "Mem_x0020_Location_x0020_B")
            MemLocationB.Range = General.KitsApplication.Range(LDRange.Offset(1, 0), LDRange.Offset(FibreCountXML, 0))
            LDRange = m_LDSheet.XmlMapQuery(PathString + "ID_TAG_x0020_A")
            ID_TagA.Range = General.KitsApplication.Range(LDRange.Offset(1, 0), LDRange.Offset(FibreCountXML, 0))
            LDRange = m_LDSheet.XmlMapQuery(PathString + "ID_TAG_x0020_B")
            ID_TagB.Range = General.KitsApplication.Range(LDRange.Offset(1, 0), LDRange.Offset(FibreCountXML, 0))
            ' LDRange still holds the ID_TagB header here, so the formula column is taken as the
            ' column immediately right of ID_TagB rather than through the XML map. Moving that
            ' column on the sheet would detach FormulaPart from it.
            FormulaPart.Range = General.KitsApplication.Range(LDRange.Offset(1, 1), LDRange.Offset(FibreCountXML, 1))
            ' A width of zero hides the formula column while its cells remain part of the range.
            FormulaPart.Range.ColumnWidth = 0.0

            'set borders that start table intervals
            Try
                ' This inner block reports a failure with code 3 and lets execution continue to
                ' the right-edge borders and colouring. The right-edge borders below sit outside
                ' it, so their failures fall to the outer handler. Weight 2 is xlThin in Excel's
                ' border weight enumeration.
                FibreID1.Range.Borders(Excel.XlBordersIndex.xlEdgeLeft).LineStyle = Excel.XlLineStyle.xlDouble
                FibreID1.Range.Borders(Excel.XlBordersIndex.xlEdgeLeft).Weight = 2
                MemLocationA.Range.Borders(Excel.XlBordersIndex.xlEdgeLeft).LineStyle = Excel.XlLineStyle.xlDouble
                MemLocationA.Range.Borders(Excel.XlBordersIndex.xlEdgeLeft).Weight = 2
                ' The left edges of FibreID1, TestWavelength and MemLocationA open the three
                ' column groups that the right edges below close.
                TestWavelength.Range.Borders(Excel.XlBordersIndex.xlEdgeLeft).LineStyle = Excel.XlLineStyle.xlDouble
                TestWavelength.Range.Borders(Excel.XlBordersIndex.xlEdgeLeft).Weight = 2
            Catch ex As Exception
                WelsaNix.General.GerrorMessenger(ModNum, 3, ex.Message)
            End Try

            ' Right edges close the groups at FibreMaxLoss, ILMargin, ORLMargin and TestTime. The
            ' last border falls on the hidden formula column, so it marks the table's outer right
            ' edge.
            FibreMaxLoss.Range.Borders(Excel.XlBordersIndex.xlEdgeRight).LineStyle = Excel.XlLineStyle.xlDouble
            FibreMaxLoss.Range.Borders(Excel.XlBordersIndex.xlEdgeRight).Weight = 2
            ILMargin.Range.Borders(Excel.XlBordersIndex.xlEdgeRight).LineStyle = Excel.XlLineStyle.xlDouble
            ILMargin.Range.Borders(Excel.XlBordersIndex.xlEdgeRight).Weight = 2
            ORLMargin.Range.Borders(Excel.XlBordersIndex.xlEdgeRight).LineStyle = Excel.XlLineStyle.xlDouble
            ORLMargin.Range.Borders(Excel.XlBordersIndex.xlEdgeRight).Weight = 2
            TestTime.Range.Borders(Excel.XlBordersIndex.xlEdgeRight).LineStyle = Excel.XlLineStyle.xlDouble
            TestTime.Range.Borders(Excel.XlBordersIndex.xlEdgeRight).Weight = 2
            FormulaPart.Range.Borders(Excel.XlBordersIndex.xlEdgeRight).LineStyle = Excel.XlLineStyle.xlDouble
            FormulaPart.Range.Borders(Excel.XlBordersIndex.xlEdgeRight).Weight = 2

            ' Called only after every range and border above is in place. It is skipped whenever
            ' an error outside the inner border block reaches the outer handler.
            LDSetDataColumnColor()
        Catch ex As Exception
            ' The report joins the exception text, two line feeds and localised resource strings
            ' from KITSMsg that name the sheet, so the user sees both the technical cause and the
            ' XML-mapping guidance.
            WelsaNix.General.GerrorMessenger(ModNum, 4, ex.Message & ControlChars.Lf & ControlChars.Lf & WelsaNix.General.KITSMsg.GetString("XMLError3.Text") & " " & WelsaNix.General.KITSMsg.GetString("SheetName2.Text") & ". " & WelsaNix.General.KITSMsg.GetString("XMLError2.Text"))
        End Try
    End Sub
    ''' <summary>
    ''' The manual layout treats ThisWorkbook.LDSheetRegions.TestDataCell as the FibreID1 header and
    ''' moves LDRange one column right for each later field. The sheet must therefore hold the
    ''' fields contiguously in exactly this order, which matches the order of the XML routine.
    ''' Inserting or reordering a column shifts every field after it.
    ''' </summary>
    Private Sub UpdateTestDataRangeNoXML()
        'updates the live data cells and their corresponding data cells when the cable is changed and data columns are positioned manually. 
        Dim FibreCountNoXML = ThisWorkbook.m_CableDetails.FibreCount * ThisWorkbook.m_Settings.NumOfWavelength
        ' Any failure here, outside the inner border block, is reported with code 6 and the range
        ' error text, and it skips the rest of the setup.
        Try
            ' This cell is the FibreID1 header; data rows start one row below it, using the same
            ' inclusive span as the XML path.
            Dim LDRange As Excel.Range = General.KitsApplication.Range(ThisWorkbook.LDSheetRegions.TestDataCell)
            FibreID1.Range = General.KitsApplication.Range(LDRange.Offset(1, 0), LDRange.Offset(FibreCountNoXML, 0))
            ' Each step moves the header pointer one column right. Counting from FibreID1 at
            ' offset 0, TestWavelength is at 5, FibreMaxLoss at 6, ILMargin at 14, ORLMargin at
            ' 17, TestTime at 19, MemLocationA at 20 and ID_TagB at 23. If the start cell is in
            ' column A, ID_TagB falls in column X and the formula column in Y.
            LDRange = LDRange.Offset(0, 1)
            FibreID2.Range = General.KitsApplication.Range(LDRange.Offset(1, 0), LDRange.Offset(FibreCountNoXML, 0))
            LDRange = LDRange.Offset(0, 1)
            FibreLength.Range = General.KitsApplication.Range(LDRange.Offset(1, 0), LDRange.Offset(FibreCountNoXML, 0))
            LDRange = LDRange.Offset(0, 1)
            NumberSplices.Range = General.KitsApplication.Range(LDRange.Offset(1, 0), LDRange.Offset(FibreCountNoXML, 0))
            LDRange = LDRange.Offset(0, 1)
            NumberConnectors.Range = General.KitsApplication.Range(LDRange.Offset(1, 0), LDRange.Offset(FibreCountNoXML, 0))
            LDRange = LDRange.Offset(0, 1)
            TestWavelength.Range = General.KitsApplication.Range(LDRange.Offset(1, 0), LDRange.Offset(FibreCountNoXML, 0))
            LDRange = LDRange.Offset(0, 1)
            FibreMaxLoss.Range = General.KitsApplication.Range(LDRange.Offset(1, 0), LDRange.Offset(FibreCountNoXML, 0))
            FibreMaxLoss.Range.NumberFormat = ThisWorkbook.f.Num(0, 2)
            LDRange = LDRange.Offset(0, 1)
            ReferenceA.Range = General.KitsApplication.Range(LDRange.Offset(1, 0), LDRange.Offset(FibreCountNoXML, 0))
            ReferenceA.Range.NumberFormat = ThisWorkbook.f.Num(0, 2)
            LDRange = LDRange.Offset(0, 1)
            PowerB.Range = General.KitsApplication.Range(LDRange.Offset(1, 0), LDRange.Offset(FibreCountNoXML, 0))
            PowerB.Range.NumberFormat = ThisWorkbook.f.Num(0, 2)
            LDRange = LDRange.Offset(0, 1)
            LinkLossAtoB.Range = General.KitsApplication.Range(LDRange.Offset(1, 0), LDRange.Offset(FibreCountNoXML, 0))
            LinkLossAtoB.Range.NumberFormat = ThisWorkbook.f.Num(0, 2)
            LDRange = LDRange.Offset(0, 1)
            ReferenceB.Range = General.KitsApplication.Range(LDRange.Offset(1, 0), LDRange.Offset(FibreCountNoXML, 0))
            ReferenceB.Range.NumberFormat = ThisWorkbook.f.Num(0, 2)
            LDRange = LDRange.Offset(0, 1)
            PowerA.Range = General.KitsApplication.Range(LDRange.Offset(1, 0), LDRange.Offset(FibreCountNoXML, 0))
            PowerA.Range.NumberFormat = ThisWorkbook.f.Num(0, 2)
            LDRange = LDRange.Offset(0, 1)
            LinkLossBtoA.Range = General.KitsApplication.Range(LDRange.Offset(1, 0), LDRange.Offset(FibreCountNoXML, 0))
            LinkLossBtoA.Range.NumberFormat = ThisWorkbook.f.Num(0, 2)
            LDRange = LDRange.Offset(0, 1)
            LinkLossAverage.Range = General.KitsApplication.Range(LDRange.Offset(1, 0), LDRange.Offset(FibreCountNoXML, 0))
            LinkLossAverage.Range.NumberFormat = ThisWorkbook.f.Num(0, 2)
            LDRange = LDRange.Offset(0, 1)
            ILMargin.Range = General.KitsApplication.Range(LDRange.Offset(1, 0), LDRange.Offset(FibreCountNoXML, 0))
            ILMargin.Range.NumberFormat = ThisWorkbook.f.Num(0, 2)
            LDRange = LDRange.Offset(0, 1)
            ReturnLossA.Range = General.KitsApplication.Range(LDRange.Offset(1, 0), LDRange.Offset(FibreCountNoXML, 0))
            ReturnLossA.Range.NumberFormat = ThisWorkbook.f.Num(0, 2)
            LDRange = LDRange.Offset(0, 1)
            ReturnLossB.Range = General.KitsApplication.Range(LDRange.Offset(1, 0), LDRange.Offset(FibreCountNoXML, 0))
            ReturnLossB.Range.NumberFormat = ThisWorkbook.f.Num(0, 2)
            LDRange = LDRange.Offset(0, 1)
            ORLMargin.Range = General.KitsApplication.Range(LDRange.Offset(1, 0), LDRange.Offset(FibreCountNoXML, 0))
            ORLMargin.Range.NumberFormat = ThisWorkbook.f.Num(0, 2)
            LDRange = LDRange.Offset(0, 1)
            PassFailTest.Range = General.KitsApplication.Range(LDRange.Offset(1, 0), LDRange.Offset(FibreCountNoXML, 0))
            LDRange = LDRange.Offset(0, 1)
            TestTime.Range = General.KitsApplication.Range(LDRange.Offset(1, 0), LDRange.Offset(FibreCountNoXML, 0))
            LDRange = LDRange.Offset(0, 1)
            MemLocationA.Range = General.KitsApplication.Range(LDRange.Offset(1, 0), LDRange.Offset(FibreCountNoXML, 0))
            LDRange = LDRange.Offset(0, 1)
            MemLocationB.Range = General.KitsApplication.Range(LDRange.Offset(1, 0), LDRange.Offset(FibreCountNoXML, 0))
            LDRange = LDRange.Offset(0, 1)
            ID_TagA.Range = General.KitsApplication.Range(LDRange.Offset(1, 0), LDRange.Offset(FibreCountNoXML, 0))
            LDRange = LDRange.Offset(0, 1)
            ID_TagB.Range = General.KitsApplication.Range(LDRange.Offset(1, 0), LDRange.Offset(FibreCountNoXML, 0))
            ' The formula column sits one column right of ID_TagB and spans the same rows, as in
            ' the XML path.
            FormulaPart.Range = General.KitsApplication.Range(LDRange.Offset(1, 1), LDRange.Offset(FibreCountNoXML, 1))
            ' A zero width hides the formula column, as in the XML path.
            FormulaPart.Range.ColumnWidth = 0.0

            'set borders that start table intervals
            Try
                ' Border failures in this block are reported with code 5 and do not stop the
                ' right-edge borders or the colouring. With the offsets above, the left edges fall
                ' at columns 0, 5 and 20 from the start cell.
                FibreID1.Range.Borders(Excel.XlBordersIndex.xlEdgeLeft).LineStyle = Excel.XlLineStyle.xlDouble
                FibreID1.Range.Borders(Excel.XlBordersIndex.xlEdgeLeft).Weight = 2
                MemLocationA.Range.Borders(Excel.XlBordersIndex.xlEdgeLeft).LineStyle = Excel.XlLineStyle.xlDouble
                MemLocationA.Range.Borders(Excel.XlBordersIndex.xlEdgeLeft).Weight = 2
                TestWavelength.Range.Borders(Excel.XlBordersIndex.xlEdgeLeft).LineStyle = Excel.XlLineStyle.xlDouble
                TestWavelength.Range.Borders(Excel.XlBordersIndex.xlEdgeLeft).Weight = 2
            Catch ex As Exception
                WelsaNix.General.GerrorMessenger(ModNum, 5, ex.Message)
            End Try

            ' The right edges fall at offsets 6, 14, 17, 19 and 24, closing the groups opened
            ' above, with the last border on the hidden formula column.
            FibreMaxLoss.Range.Borders(Excel.XlBordersIndex.xlEdgeRight).LineStyle = Excel.XlLineStyle.xlDouble
            FibreMaxLoss.Range.Borders(Excel.XlBordersIndex.xlEdgeRight).Weight = 2
            ILMargin.Range.Borders(Excel.XlBordersIndex.xlEdgeRight).LineStyle = Excel.XlLineStyle.xlDouble
            ILMargin.Range.Borders(Excel.XlBordersIndex.xlEdgeRight).Weight = 2
            ORLMargin.Range.Borders(Excel.XlBordersIndex.xlEdgeRight).LineStyle = Excel.XlLineStyle.xlDouble
            ORLMargin.Range.Borders(Excel.XlBordersIndex.xlEdgeRight).Weight = 2
            TestTime.Range.Borders(Excel.XlBordersIndex.xlEdgeRight).LineStyle = Excel.XlLineStyle.xlDouble
            TestTime.Range.Borders(Excel.XlBordersIndex.xlEdgeRight).Weight = 2
            FormulaPart.Range.Borders(Excel.XlBordersIndex.xlEdgeRight).LineStyle = Excel.XlLineStyle.xlDouble
            FormulaPart.Range.Borders(Excel.XlBordersIndex.xlEdgeRight).Weight = 2

            ' Colouring runs last, after all ranges have been reassigned for the new fibre count.
            LDSetDataColumnColor()
        Catch ex As Exception
            ' Unlike the XML report, this message carries the range error text followed directly
            ' by the sheet name, with no separator or extra guidance string.
            WelsaNix.General.GerrorMessenger(ModNum, 6, ex.Message & ControlChars.Lf & ControlChars.Lf & WelsaNix.General.KITSMsg.GetString("RangeError1.Text") & WelsaNix.General.KITSMsg.GetString("SheetName2.Text"))
        End Try
    End Sub

End Class
End Namespace
