' Wraps a host-managed MSForms user form that collects memory-download settings; the form is
' created, shown and destroyed through General.KitsApplication.Run calls keyed by the module
' number. The caller constructs the object, which creates the host form, fills the public fields
' and then calls Show. Show first binds the control fields by name in ConnectHandler, so that the
' controls can be read and events can be raised. On OK, PrepareDownload checks the wavelength
' ticks and the register range; only when both pass are the result fields set and the form
' destroyed.
Namespace TaltaDor
Public Class frmMemorySetup
    Implements IDisposable

#Region " General Declarations "
    ''' <summary>
    ''' Every KitsApplication.Run call passes this number, so NewForm, ShowForm, the control lookups
    ''' and DestroyForm all refer to the same host form.
    ''' </summary>
    Private Const ModNum As Integer = 15                    'Module Number

#End Region

#Region " Supplemental Declarations "

    ''' <summary>
    ''' The public fields are the interface with the caller: PrepareDownload reads MemoryCount,
    ''' MemoryStartIndex, MemOrgType and FibreCount, and it writes Wavelength1 and Wavelength2;
    ''' cmdOK_Click writes Canceled and DownloadNow.
    ''' </summary>
    Public Canceled As Boolean
    ''' <summary>
    ''' Registers are indexed from zero, so the last usable index is MemoryCount - 1.
    ''' </summary>
    Public MemoryCount As Long
    Public DefaultFibreCount As Integer
    Public Wavelength1 As Integer
    Public Wavelength2 As Integer
    Public MemoryStartIndex As Long
    ''' <summary>
    ''' A value of 3 makes PrepareDownload count two registers per fibre in its range check.
    ''' </summary>
    Public MemOrgType As Integer
    Public FibreCount As Integer
    Public FibreStartIndex As Integer
    Public DownloadNow As Boolean
    Public DownloadDirection As Integer

#End Region

    '================================================================================================
    Private WithEvents frmThis As Interop.MSForms.UserForm
    ''' <summary>
    ''' Each control field stays Nothing until ConnectHandler finds a control with the same name on
    ''' the form; a control missing from the form leaves its field Nothing.
    ''' </summary>
    Private WithEvents cmdOK As Interop.MSForms.CommandButton
    Private WithEvents cmdCancel As Interop.MSForms.CommandButton
    Private WithEvents cmdApply As Interop.MSForms.CommandButton
    Private WithEvents cboOrganisation As Interop.MSForms.ComboBox
    Private WithEvents spbMemoryStart As Interop.MSForms.SpinButton
    Private WithEvents spbFibreStart As Interop.MSForms.SpinButton
    Private WithEvents spbTestedFibres As Interop.MSForms.SpinButton
    Private WithEvents chkFastSpin As Interop.MSForms.CheckBox
    Private WithEvents chkMatch1 As Interop.MSForms.CheckBox
    Private WithEvents chkMatch2 As Interop.MSForms.CheckBox
    Private WithEvents chkDownloadNow As Interop.MSForms.CheckBox
    Private WithEvents txtMemoryStart As Interop.MSForms.TextBox
    Private WithEvents txtOrganisation As Interop.MSForms.TextBox
    Private WithEvents txtLambda1 As Interop.MSForms.TextBox
    Private WithEvents txtLambda2 As Interop.MSForms.TextBox
    Private WithEvents txtFibreStart As Interop.MSForms.TextBox
    Private WithEvents txtFibresTested As Interop.MSForms.TextBox
    Private mpgSections As Interop.MSForms.MultiPage
    Private fraToSpreadsheet As Interop.MSForms.Frame
    Private Frame4 As Interop.MSForms.Frame
    Private Label10 As Interop.MSForms.Label
    Private Label13 As Interop.MSForms.Label
    Private Label34 As Interop.MSForms.Label
    Private Label35 As Interop.MSForms.Label
    Private Label5 As Interop.MSForms.Label
    Private Label9 As Interop.MSForms.Label
    ''' <summary>
    ''' This holds the result of the most recent PrepareDownload call; cmdOK_Click reads it straight
    ''' after its own call.
    ''' </summary>
    Private m_PrepareOK As Boolean

#Region " Form Authored Methods "

    '------------------------------------------------------------------------------------------------
    '------------------------------------------------------------------------------------------------
    '------------------------------------------------------------------------------------------------
    Private Sub chkDownloadNow_Click()
        ' Ticking the box runs the validation at once, so any error message appears early; the
        ' result is not acted on here, and clearing the tick does nothing.
        If chkDownloadNow.Value Then
            PrepareDownload()
        End If
    End Sub
    '------------------------------------------------------------------------------------------------
    '------------------------------------------------------------------------------------------------
    '------------------------------------------------------------------------------------------------
    Private Sub cmdCancel_Click()
        '---------------------------------------------------
        frmThis = Nothing
        ' The reference is dropped before the host destroys the form; Canceled, DownloadNow and
        ' the wavelength fields keep whatever values they already held.
        General.KitsApplication.Run("DestroyForm", ModNum)
    End Sub
    '------------------------------------------------------------------------------------------------
    '------------------------------------------------------------------------------------------------
    '------------------------------------------------------------------------------------------------
    Private Sub cmdOK_Click()
        '---------------------------------------------------
        PrepareDownload()
        ' On a failed check the form stays open, so the user can correct the entries after the
        ' message and press OK again.
        If Not m_PrepareOK Then Exit Sub
        Canceled = False
        DownloadNow = True
        frmThis = Nothing
        General.KitsApplication.Run("DestroyForm", ModNum)
    End Sub
    '------------------------------------------------------------------------------------------------
    '------------------------------------------------------------------------------------------------
    '------------------------------------------------------------------------------------------------
    Private Sub PrepareDownload()
        '---------------------------------------------------
        Dim LC As Integer                                   'Local count
        ' Checks that a wavelength is ticked and that the register range fits memory; on failure
        ' it shows a message and returns with m_PrepareOK left False.
        Dim LastIndex As Integer
        Dim N As Integer
        '---------------------------------
        m_PrepareOK = False
        Try
            '---------------------------------------------------
            LC = 0                                          'Look for number of selected wavelengths
            ' This counts the ticked wavelength boxes; at least one must be ticked.
            If chkMatch1.Value Then LC += 1
            If chkMatch2.Value Then LC += 1
            If (LC <= 0) Then
                ' Message for the case where no wavelength is selected; the form stays open.
                Call WelsaNix.General.GerrorMessenger(8, 5, m_tester.LegacyError(1028051, 1))
                Exit Sub
            End If
            '---------------------------------------------------
            Wavelength1 = 0                                 'Set laser wavelengths
            Wavelength2 = 0
            ' Val reads the leading numeric part of the text and gives 0 when there is none; CInt
            ' then rounds the result to an Integer.
            If chkMatch1.Value Then Wavelength1 = CInt(Val(txtLambda1.Value))
            If chkMatch2.Value Then Wavelength2 = CInt(Val(txtLambda2.Value))
            '--------------------------------------------------- 
            N = FibreCount                                  'Check validity of memory start register for fibre test        
            ' Example: with FibreCount 12 and MemOrgType 3, N becomes 24.
            If (MemOrgType = 3) Then N *= 2
            ' Example: MemoryStartIndex 100 with N 24 gives LastIndex 123. A sum beyond the
            ' Integer range makes CInt throw; the Catch swallows it and m_PrepareOK stays False.
            LastIndex = CInt(MemoryStartIndex + N - 1)
            ' Example: with LastIndex 123, a MemoryCount of 120 fails (123 > 119), while a
            ' MemoryCount of 124 passes.
            If (LastIndex > (MemoryCount - 1)) Then         'last index exceeds memory size 
                Call WelsaNix.General.GerrorMessenger(8, 5, m_tester.LegacyError(1028051, 2))
                Exit Sub
            End If
            ' This is reached only when both checks have passed.
            m_PrepareOK = True
            '--------------------------------------------------- 
        Catch ex As Exception

        End Try
    End Sub
    '------------------------------------------------------------------------------------------------
    '------------------------------------------------------------------------------------------------
    '------------------------------------------------------------------------------------------------
    Private Sub ConnectHandler()
        '---------------------------------------------------
        Dim I As Integer                                    'Index       
        Dim ID As String
        '---------------------------------
        Try
            '---------------------------------------------------
            For I = 1 To frmThis.Controls.Count             'Connect controls to handlers
                '---------------------------------------------------
                ID = frmThis.Controls.Item(I - 1).Name
                ' Controls is indexed from zero, hence I - 1. Names not listed here are skipped.
                ' Interactive controls are fetched through the host by ModNum and name, while
                ' frames, labels and the multipage are taken directly from the collection.
                Select Case ID
                    Case "cmdOK"
                        cmdOK = General.KitsApplication.Run("FormButton", ModNum, ID)
                    Case "cmdCancel"
                        cmdCancel = General.KitsApplication.Run("FormButton", ModNum, ID)
                    Case "cmdApply"
                        cmdApply = General.KitsApplication.Run("FormButton", ModNum, ID)
                    Case "cboOrganisation"
                        cboOrganisation = General.KitsApplication.Run("FormCombo", ModNum, ID)
                    Case "spbMemoryStart"
                        spbMemoryStart = General.KitsApplication.Run("FormSpinButton", ModNum, ID)
                    Case "spbFibreStart"
                        spbFibreStart = General.KitsApplication.Run("FormSpinButton", ModNum, ID)
                    Case "spbTestedFibres"
                        spbTestedFibres = General.KitsApplication.Run("FormSpinButton", ModNum, ID)
                    Case "chkFastSpin"
                        chkFastSpin = General.KitsApplication.Run("FormCheckbox", ModNum, ID)
                    Case "chkMatch1"
                        chkMatch1 = General.KitsApplication.Run("FormCheckbox", ModNum, ID)
                    Case "chkMatch2"
                        chkMatch2 = General.KitsApplication.Run("FormCheckbox", ModNum, ID)
                    Case "chkDownloadNow"
                        chkDownloadNow = General.KitsApplication.Run("FormCheckbox", ModNum, ID)
                    Case "txtMemoryStart"
                        txtMemoryStart = General.KitsApplication.Run("FormTextbox", ModNum, ID)
                    Case "txtOrganisation"
                        txtOrganisation = General.KitsApplication.Run("FormTextbox", ModNum, ID)
                    Case "txtLambda1"
                        txtLambda1 = General.KitsApplication.Run("FormTextbox", ModNum, ID)
                    Case "txtLambda2"
                        txtLambda2 = General.KitsApplication.Run("FormTextbox", ModNum, ID)
                    Case "txtFibreStart"
                        txtFibreStart = General.KitsApplication.Run("FormTextbox", ModNum, ID)
                    Case "txtFibresTested"
                        txtFibresTested = General.KitsApplication.Run("FormTextbox", ModNum, ID)
                    Case "mpgSections"
                        ' Static controls are only held for reference and are not obtained through
                        ' the host.
                        mpgSections = frmThis.Controls.Item(I - 1)
                    Case "fraToSpreadsheet"
                        fraToSpreadsheet = frmThis.Controls.Item(I - 1)
                    Case "Frame4"
                        Frame4 = frmThis.Controls.Item(I - 1)
                    Case "Label10"
                        Label10 = frmThis.Controls.Item(I - 1)
                    Case "Label13"
                        Label13 = frmThis.Controls.Item(I - 1)
                    Case "Label34"
                        Label34 = frmThis.Controls.Item(I - 1)
                    Case "Label35"
                        Label35 = frmThis.Controls.Item(I - 1)
                    Case "Label5"
                        Label5 = frmThis.Controls.Item(I - 1)
                    Case "Label9"
                        Label9 = frmThis.Controls.Item(I - 1)
                End Select

            Next I
        Catch ex As Exception

        End Try
    End Sub
#End Region

#Region " Form Supplied Methods"
    ''' <summary>
    ''' ConnectHandler must run before ShowForm, so that the control fields are bound before the
    ''' user can interact with the form.
    ''' </summary>
    Public Sub Show()
        ConnectHandler()                                    'Connect to module and class handlers
        General.KitsApplication.Run("ShowForm", ModNum)
    End Sub

#End Region

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' The host form is created here, and frmThis must be set before Show, because ConnectHandler
    ''' reads frmThis.Controls.
    ''' </summary>
    Public Sub New()

        '-------------------------
        MyBase.New()

        '--------------------
        frmThis = General.KitsApplication.Run("NewForm", ModNum)
    End Sub
    ''' <summary>
    ''' Standard dispose pattern: the managed cleanup runs and finalization is suppressed.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
    ''' <summary>
    ''' Every control reference and the form reference are released before the host is asked to
    ''' destroy the form; the Try ignores any failure.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            Try
                '-------------------------
                cmdOK = Nothing
                cmdCancel = Nothing
                cmdApply = Nothing
                cboOrganisation = Nothing
                spbMemoryStart = Nothing
                spbFibreStart = Nothing
                spbTestedFibres = Nothing
                chkFastSpin = Nothing
                chkMatch1 = Nothing
                chkMatch2 = Nothing
                chkDownloadNow = Nothing
                txtMemoryStart = Nothing
                txtOrganisation = Nothing
                txtLambda1 = Nothing
                txtLambda2 = Nothing
                txtFibreStart = Nothing
                txtFibresTested = Nothing
                mpgSections = Nothing
                fraToSpreadsheet = Nothing
                Frame4 = Nothing
                Label10 = Nothing
                Label13 = Nothing
                Label34 = Nothing
                Label35 = Nothing
                Label5 = Nothing
                Label9 = Nothing
                frmThis = Nothing

                ' DestroyForm is also called by the OK and Cancel handlers, so a form closed that
                ' way reaches this call a second time.
                General.KitsApplication.Run("DestroyForm", ModNum)
            Catch ex As Exception

                'Exception - Possible Explanation:  A control may be missing on the MS Form  

            End Try
            '-------------------------
        End If
        '-------------------------
    End Sub

#End Region

End Class
End Namespace '=================================================================================================================
