' Drives a VBA MSForms UserForm through host macros called with Application.Run. The constructor
' asks NewForm for the form and fetches the Hidden worksheet, so it must run first. Show calls
' ConnectHandler and then ShowForm. Cancel sets Canceled, drops the form reference and calls
' DestroyForm.
Imports Microsoft.Office.Interop

Namespace SelvaRo
Partial Public Class frmVILink2

    ''' <summary>
    ''' Every host macro call passes this number, so changing it changes which form NewForm,
    ''' ShowForm and DestroyForm act on.
    ''' </summary>
    Private Const ModNum As Integer = 3

    '*********************************
    '*** Class Variables for Forms ***
    '*********************************

    Private WithEvents frmThis As Microsoft.Vbe.Interop.Forms.UserForm
    Private WithEvents cmdLink As Microsoft.Vbe.Interop.Forms.CommandButton
    Private WithEvents cmdCancel As Microsoft.Vbe.Interop.Forms.CommandButton
    Private WithEvents cboPort As Microsoft.Vbe.Interop.Forms.ComboBox
    Private lblWarning As Microsoft.Vbe.Interop.Forms.Label
    Private lblPort As Microsoft.Vbe.Interop.Forms.Label

    Private hidden As Excel.Worksheet

    '*****************
    '*** Variables ***
    '*****************
    Public objConn As Object
    Public Canceled As Boolean
    Public Baudrate As Long
    Public ComPort As Integer


    '**********************
    '*** Cancel clicked ***
    '**********************
    Private Sub cmdCancel_Click()

        ' Set before teardown so that code checking Canceled after the form closes sees the
        ' cancel.
        Canceled = True
        frmThis = Nothing
        Application.Run("DestroyForm", ModNum)

    End Sub

    '*********************
    '*** Show with Nxt ***
    '*********************
    Public Sub Show()

        ' Runs before ShowForm, so whatever it prepares is in place when the form appears.
        ConnectHandler()

        Application.Run("ShowForm", ModNum)
    End Sub

    '********************
    '*** Form loading ***
    '********************

    '*** Form code ***
    Public Sub New()
        MyBase.New()

        '*** Force MSForm loading In VBA environment ***
        Me.frmThis = Application.Run("NewForm", ModNum)

        ' Worksheets raises an error if the workbook has no sheet named Hidden.
        hidden = Workbook.Worksheets("Hidden")

    End Sub

End Class
End Namespace
