Option Strict Off
Option Explicit On
Namespace SelvaRo
Module ActionResponse

    Public Const IDH_METER_READING As Integer = 1010
    Public Const IDH_LOSS_TESTING As Integer = 1011
    Public Const IDH_LABEL_PRINTING As Integer = 1015
    Public Const IDH_MANUAL_LOGGING As Integer = 1016
    ''' <summary>
    ''' One shared instance for the module; DataDump adds and removes its toolbar buttons through
    ''' it.
    ''' </summary>
    Public m_tbMan As ToolbarManager = New Selvaro.ToolbarManager

#Region "Help Menu Handlers"

    Public Sub OnUserManual()
        ' On Error Resume Next
        Application.ActiveSheet.OpenUserManual()
    End Sub

    Public Sub OnHelpManual()

        General.OpenUserManualBookmark(1001)

    End Sub

    ''' <summary>
    ''' The sheet names here must match the workbook's tab names exactly. With error trapping
    ''' commented out, a missing or renamed sheet raises an error to the caller.
    ''' </summary>
    Public Sub OnSwitchToLossTesting()
        ' On Error Resume Next
        workbook.Sheets("Loss Testing").activate
    End Sub

    Public Sub OnSwitchToMeterReading()
        ' On Error Resume Next
        workbook.Sheets("Meter Reading").Activate
    End Sub

    Public Sub OnSwitchToDataLogging()
        ' On Error Resume Next
        workbook.Sheets("Data Logging").Activate
    End Sub

    Public Sub OnSwitchToLabelPrinting()
        ' On Error Resume Next
        workbook.Sheets("Label Printing").Activate
    End Sub

#End Region

    Public Sub OnSaveTemplate()

        ' The template name is the program name with "2.xlt" appended, so "Kits" gives
        ' "Kits2.xlt".
        SaveTemplateFile(m_ProgName & "2.xlt")

    End Sub

    Public Sub OnOpenTemplate()

        'open template file
        ThisWorkbook.DoOpenTemplate()

    End Sub

    ' Added so that can setup this workbook from macro menu.
    Public Sub OnSetupKITS()

        ThisWorkbook.SetupKits()

    End Sub

    ' Show the about dialog
    Public Sub OnAboutKITS()
        Dim frm As New LorraTra.frmAbout

        With frm
            .StartUp = False
            .SplashFile = m_SplashFile
            .ProgName = m_ProgName
            .AppDirectory = m_AppDirectory
            .LicenseNo = m_LicenseNo
            .ReleaseVersion = m_ReleaseVersion
            .StartupPort = m_StartupPort
        End With

        ' Show is modeless, so this returns at once. Clearing frm only drops this reference and
        ' does not close the form.
        frm.Show()
        frm = Nothing

    End Sub

    Public Sub OnGotoWeb()

        'goto web site
        workbook.FollowHyperlink(m_WebUrl)

    End Sub


    ' open word with kits user guide...?
    Public Sub OnWordManual()

        Dim wordapp As Object

        ' Late binding starts a new Word instance on every call. The document is opened and
        ' revisions hidden before Visible is set.
        wordapp = CreateObject("word.application")
        With wordapp
            ' m_AppDirectory must not end with a backslash, because one is added here.
            .documents.Open(m_AppDirectory + "\UserGuide.doc")
            .activedocument.showrevisions = False
            .Visible = True
        End With

    End Sub

    Public Sub OnHtmlManual()

        workbook.FollowHyperlink(m_AppDirectory + "\UserGuide.htm")

    End Sub

End Module
End Namespace
