' Wraps host form number 15 (ModNum) as a memory and download setup dialog, reached entirely
' through Application.Run macros. The constructor creates the form, Show binds the WithEvents
' fields to its controls and then displays it, and OK or Cancel destroys it. The caller fills
' MemoryCount, FibreCount, MemOrgType and MemoryStartIndex before the user presses OK, because
' PrepareDownload checks the requested range against them. Afterwards the caller reads Canceled,
' DownloadNow and the two wavelengths.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic

Namespace RendaLio
Public Class frmMemorySetup
    Implements IDisposable

    ''' <summary>
    ''' Set True by Cancel and False only by an OK that passes validation; it stays False if neither
    ''' button was pressed.
    ''' </summary>
    Public Canceled As Boolean
    ''' <summary>
    ''' Passed to every Application.Run call so the host macros act on this form and no other.
    ''' </summary>
    Private Const ModNum As Integer = 15

    ''' <summary>
    ''' Upper bound for the range check: the last index used must not exceed MemoryCount - 1.
    ''' </summary>
    Public MemoryCount As Long
    Public DefaultFibreCount As Integer
    Public Wavelength1 As Integer
    Public Wavelength2 As Integer
    Public MemoryStartIndex As Long
    Public MemOrgType As Integer           'memory organisation (1/2 fibre on, 1/3 fibre on, 1/4 fibre on, )
    Public FibreCount As Integer
    Public FibreStartIndex As Integer
    ''' <summary>
    ''' Set True only by a successful OK; nothing in this class sets it back to False.
    ''' </summary>
    Public DownloadNow As Boolean
    Public DownloadDirection As Integer
    ''' <summary>
    ''' Cleared at the start of each PrepareDownload and set True only when every check passes;
    ''' cmdOK_Click reads it to decide whether to close.
    ''' </summary>
    Private m_SetupValid As Boolean

#Region " WindowsForms : ------------- MultiPage Controls -------------- "

    Private mpgSections As MSForms.MultiPage
    Private fraToSpreadsheet As MSForms.Frame
    Private Frame4 As MSForms.Frame
    Private Label10 As MSForms.Label
    Private Label13 As MSForms.Label
    Private Label34 As MSForms.Label
    Private Label35 As MSForms.Label
    Private Label5 As MSForms.Label
    Private Label9 As MSForms.Label

#End Region

#Region " WindowsForms : ------------- From Compiled Form -------------- "

    ''' <summary>
    ''' Created by the constructor; the control fields below stay Nothing until ConnectHandler runs
    ''' from Show.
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
#End Region

    ''' <summary>
    ''' Validates only when the box becomes checked, so any error shows at once; the result is read
    ''' again only by OK.
    ''' </summary>
    Private Sub chkDownloadNow_Click() Handles chkDownloadNow.Click
        If chkDownloadNow.Value Then PrepareDownload()
    End Sub

    Private Sub cmdCancel_Click() Handles cmdCancel.Click
        Canceled = True
        ' The form reference is dropped before the host destroys the form, so nothing here touches
        ' the destroyed form.
        frmThis = Nothing
        Application.Run("DestroyForm", ModNum)
    End Sub

    Private Sub cmdOK_Click() Handles cmdOK.Click

        PrepareDownload()
        ' On failure the form stays open with the error shown, so the user can correct the input
        ' and press OK again.
        If Not m_SetupValid Then Exit Sub

        Canceled = False

        DownloadNow = True

        frmThis = Nothing
        Application.Run("DestroyForm", ModNum)
    End Sub

    ''' <summary>
    ''' Checks the dialog input, stores the chosen wavelengths and sets m_SetupValid. Each failure
    ''' reports an error through GtextMessenger and returns early, leaving m_SetupValid False.
    ''' </summary>
    Private Sub PrepareDownload()

        m_SetupValid = False
        Try
            Dim LastIdxUsed As Integer
            Dim MatchCount As Integer

            MatchCount = 0
            If chkMatch1.Value Then MatchCount += 1
            If chkMatch2.Value Then MatchCount += 1
            ' At least one wavelength must be selected; with neither box checked no wavelength is
            ' stored.
            If MatchCount <= 0 Then
                GtextMessenger(MessageLevel.mlError, _
                                5, _
                                m_tester.LegacyError(1028051, 1), _
                                "")
                Exit Sub
            End If

            ' Reset first so that an unchecked wavelength reads as 0. Val also yields 0 when the
            ' text box holds non-numeric text.
            Wavelength1 = 0
            Wavelength2 = 0
            If chkMatch1.Value Then Wavelength1 = Val(txtLambda1.Value)
            If chkMatch2.Value Then Wavelength2 = Val(txtLambda2.Value)

            LastIdxUsed = FibreCount
            ' Only organisation 3 changes the count, giving two memory slots per fibre; every
            ' other value uses one slot per fibre.
            If MemOrgType = 3 Then
                LastIdxUsed *= 2
            End If

            ' Example: FibreCount 12 with MemOrgType 3 gives 24 slots. Starting at 100, the last
            ' index is 123, so MemoryCount must be at least 124. The Long sum is narrowed into an
            ' Integer here, so a value outside the Integer range throws and is reported by the
            ' Catch below.
            LastIdxUsed = MemoryStartIndex + LastIdxUsed - 1

            If LastIdxUsed > MemoryCount - 1 Then
                GtextMessenger(MessageLevel.mlError, _
                                5, _
                                m_tester.LegacyError(1028051, 2), _
                                "")
                Exit Sub
            End If

            m_SetupValid = True

        Catch ex As Exception
            ' Any exception is shown as an error and also passed to Debug.Assert.
            GtextMessenger(MessageLevel.mlError, _
                            5, _
                            ex.Message, _
                            "")
            ' Debug.Assert stops only in debug builds; in release builds the message box is the
            ' only sign of the error.
            Debug.Assert(False, ex.Message)
        End Try


    End Sub

    ''' <summary>
    ''' Binds each field to the form control of the same name. Interactive controls are fetched
    ''' through type-specific host macros so their WithEvents handlers attach. Display-only controls
    ''' are taken straight from the Controls collection. Any exception ends the loop, leaving later
    ''' controls unbound.
    ''' </summary>
    Private Sub ConnectHandler()

        Dim ControlIndex As Integer
        Dim ControlName As String
        Try
            ' The loop runs from 1 to Count but the collection is indexed from 0, which is why
            ' every lookup uses ControlIndex - 1; an empty collection skips the loop.
            For ControlIndex = 1 To frmThis.Controls.Count
                ControlName = CType(frmThis.Controls.Item(ControlIndex - 1).Name, String)

                Select Case ControlName
                Case "cmdOK"
                    cmdOK = Application.Run("FormButton", ModNum, ControlName)
                Case "cmdCancel"
                    cmdCancel = Application.Run("FormButton", ModNum, ControlName)
                Case "cmdApply"
                    cmdApply = Application.Run("FormButton", ModNum, ControlName)
                Case "cboOrganisation"
                    cboOrganisation = Application.Run("FormCombo", ModNum, ControlName)
                Case "spbMemoryStart"
                    spbMemoryStart = Application.Run("FormSpinButton", ModNum, ControlName)
                Case "spbFibreStart"
                    spbFibreStart = Application.Run("FormSpinButton", ModNum, ControlName)
                Case "spbTestedFibres"
                    spbTestedFibres = Application.Run("FormSpinButton", ModNum, ControlName)
                Case "chkFastSpin"
                    chkFastSpin = Application.Run("FormCheckbox", ModNum, ControlName)
                Case "chkMatch1"
                    chkMatch1 = Application.Run("FormCheckbox", ModNum, ControlName)
                Case "chkMatch2"
                    chkMatch2 = Application.Run("FormCheckbox", ModNum, ControlName)
                Case "chkDownloadNow"
                    chkDownloadNow = Application.Run("FormCheckbox", ModNum, ControlName)
                Case "txtMemoryStart"
                    txtMemoryStart = Application.Run("FormTextbox", ModNum, ControlName)
                Case "txtOrganisation"
                    txtOrganisation = Application.Run("FormTextbox", ModNum, ControlName)
                Case "txtLambda1"
                    txtLambda1 = Application.Run("FormTextbox", ModNum, ControlName)
                Case "txtLambda2"
                    txtLambda2 = Application.Run("FormTextbox", ModNum, ControlName)
                Case "txtFibreStart"
                    txtFibreStart = Application.Run("FormTextbox", ModNum, ControlName)
                Case "txtFibresTested"
                    txtFibresTested = Application.Run("FormTextbox", ModNum, ControlName)
                Case "mpgSections"
                    mpgSections = frmThis.Controls.Item(ControlIndex - 1)
                Case "fraToSpreadsheet"
                    fraToSpreadsheet = frmThis.Controls.Item(ControlIndex - 1)
                Case "Frame4"
                    Frame4 = frmThis.Controls.Item(ControlIndex - 1)
                Case "Label10"
                    Label10 = frmThis.Controls.Item(ControlIndex - 1)
                Case "Label13"
                    Label13 = frmThis.Controls.Item(ControlIndex - 1)
                Case "Label34"
                    Label34 = frmThis.Controls.Item(ControlIndex - 1)
                Case "Label35"
                    Label35 = frmThis.Controls.Item(ControlIndex - 1)
                Case "Label5"
                    Label5 = frmThis.Controls.Item(ControlIndex - 1)
                Case "Label9"
                    Label9 = frmThis.Controls.Item(ControlIndex - 1)
                Case Else
                    ' Control names not listed above are only written to the debug output and stay
                    ' unbound.
                    Debug.WriteLine("TODO: TaltaDor.Form." & ModNum & " " & ControlIndex & ":" & ControlName)
                End Select
            Next
        Catch ex As Exception
            Debug.Assert(False, ex.Message)
        End Try
    End Sub

    Public Sub Show()
        ' Binding has to come before ShowForm; otherwise the click handlers would not be attached
        ' when the user first acts.
        ConnectHandler()
        Application.Run("ShowForm", ModNum)

    End Sub

    Public Sub New()
        MyBase.New()

        ' Only creates the host form; the controls are not bound until Show runs.
        frmThis = Application.Run("NewForm", ModNum)
    End Sub

#Region " IDisposable Support "
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Clears every control reference and the form, then asks the host to destroy the form. Any
    ''' exception in that sequence is swallowed, so disposing never throws. Nothing happens when
    ''' disposing is False.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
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

                Application.Run("DestroyForm", ModNum)
            Catch ex As Exception
            End Try
        End If
    End Sub
#End Region

End Class
End Namespace
