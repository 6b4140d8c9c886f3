Imports System.Windows.Forms
Imports Microsoft.Office.Interop.Excel
Imports LanreLix
Imports System.Reflection
Imports WelsaNix
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports TaltaDor.General
Imports System.Runtime.InteropServices
Imports System.IO

Namespace TaltaDor
 ''' <summary>
 ''' COM registers the add-in under this Guid and ProgId, so changing either one requires
 ''' registering it again.
 ''' </summary>
 <Guid("DF46A851-0539-437B-8A04-3F26FB5F7B44"), _
 ProgId("TaltaDor.Connect")> Public Class Connect
#Region "Implements"
    Implements Extensibility.IDTExtensibility2
#End Region

    'Data fields;
    Private Const ModNum As Integer = 51
    Private Close2ndKITSBook As Boolean = False

    Private WithEvents app As Microsoft.Office.Interop.Excel.Application

    Public Sub New()
        Try

        Catch ex As Exception

        End Try
    End Sub

    Public Sub OnBeginShutdown(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnBeginShutdown
        ' is supposed to be called when host (Excel) application is about to shutdown
        Try
            ' Before releasing meter reader
            If (m_tester IsNot Nothing) Then
                ' The meter is released first, before the workbook and application objects it may
                ' use are released.
                m_tester.DisposenetMeter()
            End If
            DisposeOfCEvents()

            WelsaNix.General.UIFormProgress = Nothing

            ' Release com object; without COM (as under Mono) there is none to release.
            If Marshal.IsComObject(General.KitsWorkbook) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(CType(General.KitsWorkbook, Object))
            General.KitsWorkbook = Nothing
            General.KitsApplication.Quit()
            If Marshal.IsComObject(General.KitsApplication) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(CType(General.KitsApplication, Object))
            General.KitsApplication = Nothing
            GC.Collect()
        Catch ex As Exception
        End Try
    End Sub

    Public Sub OnAddInsUpdate(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnAddInsUpdate
        'is supposed to be called when the set of addins has changed.

    End Sub

    Public Sub OnStartupComplete(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnStartupComplete
        'is supposed to be called when host (Excel) application has completed loading.

    End Sub

    Public Sub OnDisconnection(ByVal RemoveMode As Extensibility.ext_DisconnectMode, ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnDisconnection
        'is supposed to be called when add-in becomes unloaded. e.g. free memory or release COM objects at this point.
        Try

        Catch ex As Exception

        End Try

    End Sub

    'Sub routines or functions:

    Public Sub OnConnection(ByVal application As Object, ByVal connectMode As Extensibility.ext_ConnectMode, _
    ByVal addInInst As Object, ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnConnection
        'is supposed to be called when add-in is loaded

        If TypeOf application Is Microsoft.Office.Interop.Excel.Application Then
            'Looks like we made sure here that this add in is for Excel only!
            Try
                ' Events are handled only after this assignment, and only for an Excel host.
                app = CType(application, Microsoft.Office.Interop.Excel.Application)
            Catch ex As Exception
                ConnectError(ModNum, 8, ex.Message)
            End Try
        End If

    End Sub
    Private Sub app_WorkbookActivate(ByVal Wb As Microsoft.Office.Interop.Excel.Workbook) Handles app.WorkbookActivate
        ' This is skipped while a duplicate KITS workbook is being closed.
        If bOpenKitsTemplate Then Exit Sub
        If m_hidden Is Nothing Then Exit Sub
        If m_hidden.CheckWorkbookVersion() = False Then Exit Sub

        If IsKits(Wb) = True Then
            ReloadKitsMenu()
        Else
            Dim wbName As String = CType(Wb, Microsoft.Office.Interop.Excel._Workbook).Name
            ' Switching to a non-KITS workbook finalizes only when no KITS workbook remains open.
            If KITSWorkbookIsOpen(wbName) = False Then
                KITSFinalize()
            End If
        End If
    End Sub


    Private Sub app_WorkbookBeforeClose(ByVal Wb As Microsoft.Office.Interop.Excel.Workbook, ByRef Cancel As Boolean) Handles app.WorkbookBeforeClose
        If m_hidden Is Nothing Then Exit Sub
        If m_hidden.CheckWorkbookVersion() = False Then Exit Sub

    End Sub


    Private Sub app_WorkbookBeforePrint(ByVal Wb As Microsoft.Office.Interop.Excel.Workbook, ByRef Cancel As Boolean) Handles app.WorkbookBeforePrint
        If IsKits(Wb) = True Then
            Workbook_BeforePrint(Cancel)
        End If
    End Sub

    Private Sub app_WorkbookBeforeSave(ByVal Wb As Microsoft.Office.Interop.Excel.Workbook, ByVal SaveAsUI As Boolean, ByRef Cancel As Boolean) Handles app.WorkbookBeforeSave
        If bOpenKitsTemplate Then Exit Sub
        If m_hidden.CheckWorkbookVersion() = False Then Exit Sub

        If IsKits(Wb) = True Then
            Workbook_BeforeSave(SaveAsUI, Cancel)
        End If
    End Sub


    Private Function KITSWorkbookIsOpen(ByVal wbName As String) As Boolean

        Dim bOpen As Boolean = False

        Try
            For Each wb As Workbook In General.KitsApplication.Workbooks
                ' The workbook named wbName is excluded, so this is True only when some other KITS
                ' workbook is open. Any COM error ends the scan with the result found so far.
                ' IsKits may also remove the toolbars for each non-KITS workbook it sees.
                If IsKits(wb) And Not wb.Name = wbName Then
                    bOpen = True
                End If
            Next
        Catch ex As Exception

        End Try

        Return bOpen

    End Function


    Private Function CheckVersionInHidden(ByVal Wb As Workbook) As String

        CheckVersionInHidden = ""
        Try
            For Each ws As Worksheet In Wb.Sheets
                'another way to read the Hidden sheet version
                If ws.Name = "Hidden" Then
                    Dim row As Integer = -1
                    ' Column A of rows 2 to 4000 is searched for "Version", and the value is read
                    ' from column B of that row. The result stays "" when there is no Hidden
                    ' sheet, no Version row, an empty cell or any error.
                    For i As Integer = 2 To 4000
                        If CStr(ws.Range("A" & i).Value) = "Version" Then
                            row = i
                            Exit For
                        End If
                    Next

                    If row < 1 Then
                        Exit Function
                    End If

                    If ws.Range("B" & row).Value IsNot Nothing Then
                        CheckVersionInHidden = CStr(ws.Range("B" & row).Value)
                    End If
                    Exit For

                End If
            Next
        Catch ex As Exception

        End Try
    End Function



    'app.WorkbookOpen (Workbook)
    'Occurs when a workbook is opened.
    'Wb: the opened workbook.
    Private Sub app_WorkbookOpen(ByVal Wb As Microsoft.Office.Interop.Excel.Workbook) Handles app.WorkbookOpen
        ' check if it's KITS4+ workbook
        '---------------------------------------------------
        'how to tell if a Workbook is a KITS Workbook?
        '   We check for a "Hidden" sheet in the target workbook.  If "Hidden"
        '   is there, the target workbook is a KITS workbook.
        '---------------------------------------------------
        Const CheckedVersion As String = "V4.15"
        Dim VersionNum As String = ""
        Dim User As String = ""
        Dim UserAppDataDir As String = ""
        Dim AssemblyFullName As String = ""
        Dim UserAppEnvDir As String = ""

        If bIsKITSSupport Then Exit Sub

        ' The name test is case-insensitive and runs before IsKits, so any name containing
        ' KITSBLANK is treated as a new report.
        If InStr(UCase(Wb.Name), "KITSBLANK") > 0 Then        'if it's KITSBLANK do NOT load menu
            bIsNewKITS = True
        ElseIf IsKits(Wb) Then
            VersionNum = CheckVersionInHidden(Wb)
            ' This is an exact, case-sensitive string match. A missing version gives "", which is
            ' also rejected and shown as blank in the message.
            If VersionNum <> CheckedVersion Then
                MsgBox("This is KITS workbook version " & VersionNum & ", which is not supported by this release.", MsgBoxStyle.OkOnly)
                Exit Sub
            End If

            bIsNewKITS = False
            bIsLoadKITS = True
        Else
            Exit Sub             'if it's another workbook do NOT load menu
        End If

        ' if a kiss workbook is already open at startup, close the duplicated one down and don't do anything
        If KITSWorkbookIsOpen(Wb.Name) Then
            ' Another KITS workbook is already open, so this one is closed unsaved and nothing
            ' else is loaded. General.KitsApplication is only assigned further down, so this check
            ' depends on an earlier open having set it.
            ConnectError(ModNum, 7, "")
            ' While the duplicate closes, bOpenKitsTemplate makes the activate, deactivate and
            ' save handlers exit early, and Close2ndKITSBook makes the next WindowDeactivate skip
            ' once. The flag is cleared right after, so Close must not be moved outside this pair.
            bOpenKitsTemplate = True
            Close2ndKITSBook = True
            Wb.Close(False)
            bOpenKitsTemplate = False

            Exit Sub
        End If
        'bypass push XML to web 22-06-2017
        bKITSUnlinked = False

        Try
            General.KitsApplication = app
            Try
                Dim oClass As [Object]
                oClass = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Control\Session Manager\Environment", "KitsEnvVar", Nothing)
                UserAppEnvDir = oClass.ToString()
            Catch pEx As Exception

            End Try


            ' If the registry value is missing, ToString on Nothing throws inside the inner Try.
            ' UserAppEnvDir then stays "" and the per-user folder is used.
            If UserAppEnvDir = "KITS_All_Users" Then
                WelsaNix.General.KITSAppPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Fabrikam\")
                WelsaNix.General.KITSAppDocPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Fabrikam\KITS4\")
                WelsaNix.General.KITSAppKI2000Path = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Fabrikam\KI2000 USB Driver Installer\")
                UserAppDataDir = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
            Else
                WelsaNix.General.KITSAppPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "Fabrikam\")
                WelsaNix.General.KITSAppDocPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "Fabrikam\KITS4\")
                WelsaNix.General.KITSAppKI2000Path = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "Fabrikam\KI2000 USB Driver Installer\")
                UserAppDataDir = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)
            End If

            ' Missing required files are collected in User and reported once in Finally. The user
            ' standards file is not checked.
            sKitsBlankFile = WelsaNix.General.KITSAppDocPath & "KITSBLANK.xlsx"
            If Dir(sKitsBlankFile) = "" Then
                User &= sKitsBlankFile & vbLf
            End If

            sStyleFile = WelsaNix.General.KITSAppDocPath & "KitsXls 4.15.xlsx"
            If Dir(sStyleFile) = "" Then
                User &= sStyleFile & vbLf
            End If

            sIntStandardFile = WelsaNix.General.KITSAppDocPath & "Int-LossTest-Standards.xls"
            If Dir(sIntStandardFile) = "" Then
                User &= sIntStandardFile & vbLf
            End If
            sUserStandardFile = WelsaNix.General.KITSAppDocPath & "User-LossTest-Standards.xls"


        Catch ex As Exception
            ' An exception message is put ahead of any file list already collected.
            User = ex.Message & vbLf & vbLf & User
        Finally
            If User <> "" Then
                ConnectError(ModNum, 1, UserAppDataDir & vbLf & User)
            End If
        End Try

        Try
            app.ScreenUpdating = True

        Catch ex As Exception
            ConnectError(ModNum, 2, ex.Message)
            Exit Sub
        End Try

        If WelsaNix.General.UIFormProgress Is Nothing Then
            WelsaNix.General.UIFormProgress = New MIVETORFormProgress
        End If


        KITSFinalize()

        Try
            Dim assembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
            AssemblyFullName = assembly.FullName
        Catch e As System.Runtime.InteropServices.COMException
            ConnectError(ModNum, 3, e.Message)
        End Try

        Try
            General.SetAppDirInfo()
        Catch ex As Exception
            ConnectError(ModNum, 6, ex.Message)
        End Try


        'Read all workbook settings/states for kits workbook
        Try


            If bIsNewKITS = True Then
                bFL_NS_NC_Check = False
                If Workbook_New(Wb) = False Then             'create kits workbook
                    ' When preparing a new report fails, General.KitsWorkbook is closed without
                    ' saving and the add-in state is finalized.
                    General.KitsWorkbook.Close(False)
                    KITSFinalize()
                    Exit Sub
                End If
            Else
                bFL_NS_NC_Check = True
                Workbook_Load(Wb)
            End If
        Catch ex As Exception
            ConnectError(ModNum, 4, ex.Message)
        End Try
        Try
            Workbook_Start()
        Catch ex As Exception
            ConnectError(ModNum, 5, ex.Message)
        Finally
            ' This runs in Finally, so the progress form is hidden even when Workbook_Start fails.
            WelsaNix.General.UIFormProgress.Hide()
        End Try


        bIsNewKITS = False

        ' if kiss is loaded, pop up a reminder
        If bIsLoadKITS And m_sheets.CurrentSheetId = KitsSheet.SheetId.LiveData Then
            PopUpReminder()
            bIsLoadKITS = False
        End If
    End Sub

    Private Sub app_WindowDeactivate(ByVal Wb As Microsoft.Office.Interop.Excel.Workbook, ByVal Wn As Microsoft.Office.Interop.Excel.Window) Handles app.WindowDeactivate

        If bOpenKitsTemplate Then Exit Sub
        If m_hidden Is Nothing Then Exit Sub
        If m_hidden.CheckWorkbookVersion() = False Then Exit Sub

        ' One-shot flag set when a duplicate workbook is closed. It is consumed here so only the
        ' deactivate caused by that close is ignored.
        If Close2ndKITSBook Then
            Close2ndKITSBook = False
            Exit Sub
        End If


        Try

            If IsKits(Wb) = True Then
                Workbook_KitsDeactivate(Wn)
            End If

        Catch ex As Exception

        End Try

    End Sub

    Private Sub app_WindowActivate(ByVal Wb As Microsoft.Office.Interop.Excel.Workbook, ByVal Wn As Microsoft.Office.Interop.Excel.Window) Handles app.WindowActivate
        If bOpenKitsTemplate Then Exit Sub
        If m_hidden Is Nothing Then Exit Sub
        If m_hidden.CheckWorkbookVersion() = False Then Exit Sub

        Try
            If IsKits(Wb) = True Then
                Workbook_KitsActivate(Wn)
            End If

        Catch ex As Exception

        End Try


    End Sub

    Private Function IsKits(ByVal wb As Microsoft.Office.Interop.Excel.Workbook) As Boolean
        ' does the workbook have a hidden sheet in it
        ' if not then it is not a Kits workbook
        ' added in a new level of error trapping to allow detection that other workbooks 
        ' without the hidden worksheet
        ' have been opened. (The error reporting is for all workbooks not the current kits workbook)
        Try

            ' A missing sheet name makes Item throw a COMException, which counts as not a KITS
            ' workbook.
            If wb.Worksheets.Item("Hidden") Is Nothing Then
                IsKits = False
            Else
                IsKits = True
            End If
        Catch ex As System.Runtime.InteropServices.COMException
            IsKits = False
        End Try

        Try
            ' if it's not a kits workbook then remove both the kits tool and menu bar
            If IsKits = False And bStayInKits = False Then
                m_tbMan.ClearSollemexbar()
                m_tbMan.RemoveSollemexBars()
            End If
        Catch ex As Exception
        End Try

    End Function
End Class
End Namespace
