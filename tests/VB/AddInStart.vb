Imports System.Windows.Forms
Imports Excel = Microsoft.Office.Interop.Excel
Imports Xunit

' The forms and the add-in share one message loop and the add-in's state: one test at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' The add-in as the host example starts it: made by its ProgId, connected to the stand-in Excel,
' and handed the workbooks Excel opens.
Public Class AddInStart
    ' A saved workbook, with a Hidden sheet holding the version when one is given.
    Private Shared Function Book(ByVal app As Excel.Application, ByVal version As String) As String
        Dim wb As Excel.Workbook = app.Workbooks.Add()
        If version IsNot Nothing Then
            Dim ws As Excel.Worksheet = wb.Worksheets.Add()
            ws.Name = "Hidden"
            ws.Range("A2").Value = "Version"
            ws.Range("B2").Value = version
        End If
        Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xlsx")
        wb.SaveAs(file)
        wb.Close(False)
        Return file
    End Function

    <Fact>
    Public Sub AnotherVersionIsRefusedAndAPlainWorkbookLeftAlone()
        Dim app As New Excel.Application
        Dim older As String = Book(app, "V3.00"), plain As String = Book(app, Nothing)
        Dim addIn = CType(CreateObject("TaltaDor.Connect"), Extensibility.IDTExtensibility2)
        addIn.OnConnection(app, Extensibility.ext_ConnectMode.ext_cm_Startup, Nothing, New Object() {})
        Dim boxes = WelsaNixForms.Answer(DialogResult.OK)
        app.Workbooks.Open(older)
        app.Workbooks.Open(plain)
        Assert.Equal({"This is KITS workbook version V3.00, which is not supported by this release."}, boxes)
        ' No report was made, and no bar or menu of the add-in came up.
        Assert.Equal(2, app.Workbooks.Count)
        Assert.Equal(0, app.CommandBars("Worksheet Menu Bar").Controls.Count)
        Assert.Equal(1, app.CommandBars.Count)
    End Sub
End Class
