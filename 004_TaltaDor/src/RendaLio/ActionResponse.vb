' Holds the public handlers behind the add-in's toolbar and menu commands, each forwarding to a
' worksheet, the workbook, a form or an external viewer. Sheet switches look up tabs by their
' visible name under On Error Resume Next, so a renamed or missing sheet makes the command do
' nothing. The module also owns the single shared ToolbarManager through which sheet classes add
' their buttons.
Option Strict Off
Option Explicit On 

Imports Extensibility
Imports Microsoft.Office.Core
Imports VBIDE

Namespace RendaLio
Module ActionResponse


    ''' <summary>
    ''' Shared module-level instance; DataDump adds and registers its sheet buttons through it.
    ''' </summary>
    Public m_tbMan As New ToolbarManager

    Public Const IDH_METER_READING As Integer = 1010
    Public Const IDH_LOSS_TESTING As Integer = 1011
    Public Const IDH_LABEL_PRINTING As Integer = 1015
    Public Const IDH_MANUAL_LOGGING As Integer = 1016

    Public Sub OnUserManual()
        On Error Resume Next
        Application.ActiveSheet.OpenUserManual()
    End Sub

    Public Sub OnHelpManual()
        OpenUserManualBookmark(1001)
    End Sub

    Public Sub OnSwitchToLossTesting()
        On Error Resume Next
        workbook.Sheets("Loss Testing").activate()
    End Sub

    Public Sub OnSwitchToMeterReading()
        On Error Resume Next
        workbook.Sheets("Meter Reading").Activate()
    End Sub

    Public Sub OnSwitchToDataLogging()
        On Error Resume Next
        workbook.Sheets("Data Logging").Activate()
    End Sub

    Public Sub OnSwitchToLabelPrinting()
        On Error Resume Next
        workbook.Sheets("Label Printing").Activate()
    End Sub

    Public Sub OnSaveTemplate()
        ' The template name is the program name with "2.xlt" appended, so a program name of "X"
        ' saves "X2.xlt".
        General.SaveTemplateFile(m_ProgName & "2.xlt")
    End Sub

    Public Sub OnOpenTemplate()
        ThisWorkbook.DoOpenTemplate()
    End Sub

    Public Sub OnSetupKITS()
        ThisWorkbook.SetupKits()
    End Sub


    Public Sub OnAboutKITS()
        ' Every field is filled from ThisWorkbook and General settings before Show, so the form
        ' has them when it displays.
        Dim fAbout As New WelsaNix2000.frmAbout
        With fAbout
            .StartUp = False
            .SplashFile = m_SplashFile
            .ProgName = m_ProgName
            .AppDirectory = ThisWorkbook.m_AppDirectory
            .LicenseNo = ThisWorkbook.m_LicenseNo
            .ReleaseVersion = ThisWorkbook.m_ReleaseVersion
            .StartupPort = ThisWorkbook.m_StartupPort
        End With

        fAbout.Show()
    End Sub

    Public Sub OnGotoWeb()
        workbook.FollowHyperlink(General.m_WebUrl)

    End Sub

    Public Sub OnWordManual()
        ' Starts a new Word instance by late binding and quits it if the document cannot be shown.
        Dim objWord As Object = CreateObject("word.application")
        Try
            objWord.documents.Open(ThisWorkbook.m_AppDirectory & "\UserGuide.doc")
            objWord.activedocument.showrevisions = False
            objWord.Visible = True
        Catch
            ' Passing False quits Word without saving; Throw then rethrows the original error, so
            ' the caller still sees the failure.
            objWord.Quit(False)
            Throw
        End Try
    End Sub
    Public Sub OnHtmlManual()
        workbook.FollowHyperlink(ThisWorkbook.m_AppDirectory & "\UserGuide.htm")
    End Sub

End Module
End Namespace
