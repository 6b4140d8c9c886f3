' Connects the add-in to Excel through IDTExtensibility2 and routes Excel's application-level
' workbook events into the ThisWorkbook module. Only workbooks that contain a sheet named "Hidden"
' are treated as program workbooks, and all others pass through untouched. On connection the Excel
' instance goes into a WithEvents field and into General.Application, which is what makes the
' handlers fire. Opening a program workbook either converts and closes a prior version or makes
' sure the Kiforms add-in workbook is loaded before the open logic runs.
Imports System.Diagnostics
Imports Extensibility
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Core
Imports VBIDE

Namespace RendaLio
<GuidAttribute("AA5DFE31-9549-46D4-A6F4-36BAA4D09A01")> _
<ProgId("MyAddin1.Connect")> _
Public Class Connect
    Implements Extensibility.IDTExtensibility2

    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below bind to it; the handlers stay silent until
    ''' OnConnection assigns it.
    ''' </summary>
    Private WithEvents app As Excel.Application '<-- holds the reference to the application instance.
    Dim applicationObject As Object
    Dim addInInstance As Object


    Public Sub OnBeginShutdown(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnBeginShutdown

    End Sub

    Public Sub OnAddInsUpdate(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnAddInsUpdate

    End Sub

    Public Sub OnStartupComplete(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnStartupComplete

    End Sub

    Public Sub OnDisconnection(ByVal RemoveMode As Extensibility.ext_DisconnectMode, ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnDisconnection

    End Sub

    Public Sub OnConnection(ByVal application As Object, ByVal connectMode As Extensibility.ext_ConnectMode, ByVal addInInst As Object, ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnConnection
        Try


            applicationObject = application
            addInInstance = addInInst

            ' Hosts other than Excel are stored but get no event wiring and no globals.
            If TypeOf application Is Excel.Application Then
                Dim tbmanager As New ToolbarManager
                app = CType(application, Excel.Application)
                General.Application = app

                ' When the Kiforms add-in is not marked installed, a GlobalRunOnce object is
                ' constructed and then dropped.
                If app.AddIns.Item("Kiforms").Installed = False Then

                    Dim o As New GlobalRunOnce

                End If
            End If
        Catch ex As Exception
            MsgBox("Connection " & ex.Message)
        End Try

    End Sub
    Private Sub app_WorkbookActivate(ByVal Wb As Excel.Workbook) Handles app.WorkbookActivate
        If IsKits(Wb) Then
            ThisWorkbook.Workbook_Activate()
        End If
    End Sub
    Private Sub app_WorkbookBeforeClose(ByVal Wb As Excel.Workbook, ByRef Cancel As Boolean) Handles app.WorkbookBeforeClose
        If IsKits(Wb) Then
            ' Prior-version workbooks skip the close logic; WorkbookOpen converts and closes them.
            If Not IsPriorVersion(Wb) Then
                ThisWorkbook.Workbook_BeforeClose(Cancel)
            End If
        End If
    End Sub

    Private Sub app_WorkbookBeforePrint(ByVal Wb As Excel.Workbook, ByRef Cancel As Boolean) Handles app.WorkbookBeforePrint
        If IsKits(Wb) Then
            ThisWorkbook.Workbook_BeforePrint(Cancel)
        End If
    End Sub
    Private Sub app_WorkbookBeforeSave(ByVal Wb As Excel.Workbook, ByVal SaveAsUI As Boolean, ByRef Cancel As Boolean) Handles app.WorkbookBeforeSave
        If IsKits(Wb) Then
            ThisWorkbook.Workbook_BeforeSave(SaveAsUI, Cancel)
        End If
    End Sub

    Private Sub app_WorkbookOpen(ByVal Wb As Excel.Workbook) Handles app.WorkbookOpen
        Try

            If IsKits(Wb) Then
                If IsPriorVersion(Wb) Then
                    ' Events are disabled so the conversion and the Close do not re-enter these
                    ' handlers; Finally restores them even if conversion throws.
                    app.EnableEvents = False
                    Try
                        ThisWorkbook.Workbook_Convert(Wb)
                        Wb.Close(False)
                    Finally
                        app.EnableEvents = True
                    End Try
                    Exit Sub
                End If
                ' InStr compares case-sensitively here, so only names containing "KIForms" in
                ' exactly that case are skipped.
                If InStr(Wb.Name, "KIForms") > 0 Then
                    Exit Sub
                End If
                General.workbook = Wb
                Dim wb2 As Excel.Workbook
                Try
                    ' Looks up the add-in's workbook by its file name; when it is not open,
                    ' Workbooks() raises a COMException and the handler opens kiforms.xla from the
                    ' Library folder under Excel's path.
                    wb2 = app.Workbooks(app.AddIns.Item("Kiforms").Name)
                    Debug.WriteLine("kiforms wb " & wb2.Name)
                    Dim executing As Reflection.Assembly = Reflection.Assembly.GetExecutingAssembly
                    Debug.WriteLine("at " & executing.Location)
                Catch ex As COMException
                    app.Workbooks.Open(app.Path & "\Library\kiforms.xla")
                End Try
                ThisWorkbook.Workbook_Open()
            End If
        Catch ex As Exception
            MsgBox("Open " & ex.Message)
        End Try
    End Sub


    Private Sub app_WindowActivate(ByVal Wb As Excel.Workbook, ByVal Wn As Excel.Window) Handles app.WindowActivate
        Try

            If IsKits(Wb) Then
                ThisWorkbook.Workbook_WindowActivate(Wn)
            End If
        Catch ex As Exception
            MsgBox("Activate " & ex.Message)
        End Try
    End Sub

    Private Function IsKits(ByVal Wb As Excel.Workbook) As Boolean
        Try
            ' A missing sheet raises a COMException rather than returning Nothing, so the catch
            ' supplies the False result.
            If Wb.Sheets("Hidden") Is Nothing Then
                Return False
            Else
                Return True
            End If
        Catch ex As System.Runtime.InteropServices.COMException
            Return False
        End Try
    End Function

    Private Function IsPriorVersion(ByVal Wb As Excel.Workbook) As Boolean
        Try

            ' Runs the workbook macro IsDevelopment, and True marks a prior version. A False
            ' result reaches the end and returns the default False, as does a COMException when
            ' the macro is not found. Any other exception is shown and also yields False.
            If CBool(app.Run("IsDevelopment")) = False Then
                ' the app calls are not found by Connect even though the kits code module is loaded


            Else
                Return True

            End If

        Catch ex As System.Runtime.InteropServices.COMException
            Return False
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function

End Class
End Namespace
