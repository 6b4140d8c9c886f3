' Wraps a dialog hosted by the Office application, whose form is created, shown and destroyed by
' host macros called through General.Application.Run with ModNum. The constructor gets the form,
' Show binds its named controls to the fields below and then displays it, and OK or ticking the
' DownloadNow checkbox runs PrepareDownload to check the wavelength choice and the memory range.
' PrepareDownload reads FibreCount, MemOrgType, MemoryStartIndex and MemoryCount, which nothing in
' this class assigns, so callers must set them before OK is pressed. Callers read Canceled,
' DownloadNow and Wavelength1/2 afterwards, and Dispose drops the control references and asks the
' host to destroy the form.
Imports MSForms = Microsoft.Vbe.Interop.Forms

Namespace SelvaRo
Public Class frmMemorySetup
    Implements IDisposable

    ''' <summary>
    ''' Every host macro call passes this number, so the host acts on this form's module.
    ''' </summary>
    Const ModNum As Integer = 15    'No. module in Project having private and public procedures to access

    Public Canceled As Boolean
    Public MemoryCount As Long
    Public DefaultFibreCount As Integer
    Public Wavelength1 As Integer
    Public Wavelength2 As Integer
    Public MemoryStartIndex As Long
    Public MemOrgType As Integer
    Public FibreCount As Integer
    Public FibreStartIndex As Integer
    ''' <summary>
    ''' Set True only by a successful OK, so it stays False after Cancel.
    ''' </summary>
    Public DownloadNow As Boolean
    Public DownloadDirection As Integer
    Private DownloadReady As Boolean    ' True only when PrepareDownload accepted the settings

    ''' <summary>
    ''' WithEvents lets this class handle the host form's events. It is cleared before each
    ''' DestroyForm call so no reference outlives the host form.
    ''' </summary>
    Private WithEvents frmThis As MSForms.UserForm
    Private WithEvents cmdOK As MSForms.CommandButton
    Private WithEvents cmdCancel As MSForms.CommandButton
    Private WithEvents cmdApply As MSForms.CommandButton
    Private WithEvents cboOrganisation As MSForms.ComboBox
    Private WithEvents spbMemoryStart As MSForms.SpinButton
    Private WithEvents spbFibreStart As MSForms.SpinButton
    Private WithEvents spbTestedFibres As MSForms.SpinButton
    Private WithEvents chkFastSpin As MSForms.CheckBox
    Private WithEvents chkMatch1 As MSForms.CheckBox
    Private WithEvents chkMatch2 As MSForms.CheckBox
    Private WithEvents chkDownloadNow As MSForms.CheckBox
    Private WithEvents txtMemoryStart As MSForms.TextBox
    Private WithEvents txtOrganisation As MSForms.TextBox
    Private WithEvents txtLambda1 As MSForms.TextBox
    Private WithEvents txtLambda2 As MSForms.TextBox
    Private WithEvents txtFibreStart As MSForms.TextBox
    Private WithEvents txtFibresTested As MSForms.TextBox

    Dim mpgSections As MSForms.MultiPage
    Dim fraToSpreadsheet As MSForms.Frame
    Dim Frame4 As MSForms.Frame
    Dim Label10 As MSForms.Label
    Dim Label13 As MSForms.Label
    Dim Label34 As MSForms.Label
    Dim Label35 As MSForms.Label
    Dim Label5 As MSForms.Label
    Dim Label9 As MSForms.Label

    ''' <summary>
    ''' Ticking the box checks the settings at once, so the user sees any error message before
    ''' pressing OK. The DownloadReady result is not used here.
    ''' </summary>
    Private Sub chkDownloadNow_Click() Handles chkDownloadNow.Click
        If chkDownloadNow.Value Then PrepareDownload()
    End Sub

    ''' <summary>
    ''' Leaves Canceled and DownloadNow untouched and closes the dialog without checking anything.
    ''' </summary>
    Private Sub cmdCancel_Click() Handles cmdCancel.Click
        frmThis = Nothing
        General.Application.Run("DestroyForm", ModNum)
    End Sub

    Private Sub cmdOK_Click() Handles cmdOK.Click
        ' The dialog stays open when the check fails, since PrepareDownload has already shown the
        ' message.
        PrepareDownload()
        If Not DownloadReady Then Return

        Canceled = False    ' because several dialog entries are calculated in LoadMemoryTable
        DownloadNow = True     ' Memory table display only when false
        frmThis = Nothing
        General.Application.Run("DestroyForm", ModNum)
    End Sub

    Private Sub PrepareDownload()
        ' Cleared first so that every early Return or caught exception leaves the settings
        ' refused.
        DownloadReady = False
        Try

            ' Specimen identification
            Dim WavelengthCount As Integer = 0
            If chkMatch1.Value Then WavelengthCount += 1
            If chkMatch2.Value Then WavelengthCount += 1

            ' At least one wavelength must be ticked, otherwise the host shows an error and
            ' nothing is accepted.
            If WavelengthCount <= 0 Then
                General.GtextMessenger(8, 5, General.m_tester.LegacyError(&HFAFD3, 1), "")
                Return
            End If

            ' Reset so an unticked wavelength reads 0. Val returns 0 for text with no leading
            ' number.
            Wavelength1 = 0
            Wavelength2 = 0
            If chkMatch1.Value Then Wavelength1 = Val(txtLambda1.Value)
            If chkMatch2.Value Then Wavelength2 = Val(txtLambda2.Value)

            ' Memory section parameters

            ' Calculate the memory requirement.
            Dim MaximumUsed As Integer = FibreCount
            ' Example: FibreCount 24 with MemOrgType 3 needs 48 entries, while any other type
            ' needs 24.
            If MemOrgType = 3 Then MaximumUsed *= 2 ' 3 relay has 2 tables, data and output
            ' Example: start 10 with 48 entries gives EndIndex 57, so MemoryCount must be at least
            ' 58 to pass the check below.
            Dim EndIndex As Integer = MemoryStartIndex + MaximumUsed - 1    ' zero-based
            If EndIndex > MemoryCount - 1 Then
                General.GtextMessenger(8, 5, General.m_tester.LegacyError(&HFAFD3, 2), "")
                Return
            End If

            DownloadReady = True
        Catch ex As Exception
            ' Any error is shown to the user, and DownloadReady stays False.
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Controls.Item is zero-based, hence i - 1. Controls that raise events are fetched as typed
    ''' objects from the host by name, and the rest are taken straight from the collection. Unknown
    ''' names are ignored, and an exception ends the loop silently, leaving any later controls
    ''' unbound.
    ''' </summary>
    Private Sub ConnectHandler()
        Dim i As Integer
        Dim sName As String
        Try
            For i = 1 To frmThis.Controls.Count
                sName = frmThis.Controls.Item(i - 1).Name
                Select Case sName
                    Case "cmdOK" : cmdOK = General.Application.Run("FormButton", ModNum, sName)
                    Case "cmdCancel" : cmdCancel = General.Application.Run("FormButton", ModNum, sName)
                    Case "cmdApply" : cmdApply = General.Application.Run("FormButton", ModNum, sName)
                    Case "cboOrganisation" : cboOrganisation = General.Application.Run("FormCombo", ModNum, sName)
                    Case "spbMemoryStart" : spbMemoryStart = General.Application.Run("FormSpinButton", ModNum, sName)
                    Case "spbFibreStart" : spbFibreStart = General.Application.Run("FormSpinButton", ModNum, sName)
                    Case "spbTestedFibres" : spbTestedFibres = General.Application.Run("FormSpinButton", ModNum, sName)
                    Case "chkFastSpin" : chkFastSpin = General.Application.Run("FormCheckbox", ModNum, sName)
                    Case "chkMatch1" : chkMatch1 = General.Application.Run("FormCheckbox", ModNum, sName)
                    Case "chkMatch2" : chkMatch2 = General.Application.Run("FormCheckbox", ModNum, sName)
                    Case "chkDownloadNow" : chkDownloadNow = General.Application.Run("FormCheckbox", ModNum, sName)
                    Case "txtMemoryStart" : txtMemoryStart = General.Application.Run("FormTextbox", ModNum, sName)
                    Case "txtOrganisation" : txtOrganisation = General.Application.Run("FormTextbox", ModNum, sName)
                    Case "txtLambda1" : txtLambda1 = General.Application.Run("FormTextbox", ModNum, sName)
                    Case "txtLambda2" : txtLambda2 = General.Application.Run("FormTextbox", ModNum, sName)
                    Case "txtFibreStart" : txtFibreStart = General.Application.Run("FormTextbox", ModNum, sName)
                    Case "txtFibresTested" : txtFibresTested = General.Application.Run("FormTextbox", ModNum, sName)
                    Case "mpgSections" : mpgSections = frmThis.Controls.Item(i - 1)
                    Case "fraToSpreadsheet" : fraToSpreadsheet = frmThis.Controls.Item(i - 1)
                    Case "Frame4" : Frame4 = frmThis.Controls.Item(i - 1)
                    Case "Label10" : Label10 = frmThis.Controls.Item(i - 1)
                    Case "Label13" : Label13 = frmThis.Controls.Item(i - 1)
                    Case "Label34" : Label34 = frmThis.Controls.Item(i - 1)
                    Case "Label35" : Label35 = frmThis.Controls.Item(i - 1)
                    Case "Label5" : Label5 = frmThis.Controls.Item(i - 1)
                    Case "Label9" : Label9 = frmThis.Controls.Item(i - 1)
                End Select
            Next i  'each name
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Binding must come first so the event handlers are live when the user first interacts. The
    ''' form itself comes from the constructor.
    ''' </summary>
    Public Sub Show()
        ConnectHandler()
        General.Application.Run("ShowForm", ModNum)
    End Sub

    Public Sub New()
        MyBase.New()

        ' Only the form is obtained here; its controls stay unbound until Show.
        frmThis = General.Application.Run("NewForm", ModNum)
    End Sub

    ''' <summary>
    ''' Runs the cleanup once and stops a later finalizer from running it again.
    ''' </summary>
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        ' Work happens only on the explicit Dispose path, not from a finalizer.
        If disposing Then
            ' Release unmanaged resources.
            Try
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
                ' References are dropped before the host destroys the form, so none points at a
                ' destroyed control.
                mpgSections = Nothing   'OCX - not a controlhandler?
                fraToSpreadsheet = Nothing
                Frame4 = Nothing
                Label10 = Nothing
                Label13 = Nothing
                Label34 = Nothing
                Label35 = Nothing
                Label5 = Nothing
                Label9 = Nothing

                frmThis = Nothing
                ' Errors from the host macro are swallowed so that Dispose never throws.
                General.Application.Run("DestroyForm", ModNum)
            Catch ex As Exception
            End Try
        End If
    End Sub

End Class
End Namespace
