' Modal connection-error dialog; the caller fills the public fields and then calls Show. On load,
' the caption is prefixed with ProgName.
Namespace WelsaNix
Public Class frmConnectError
    Inherits System.Windows.Forms.Form
    Public Message As String
    Public EnableExit As Boolean
    Public UserSel As Integer
    Public ManualRetry As Boolean
    Public ProgName As String

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Sub frmConnectError_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' InStr gives 0 only when ProgName is absent from the caption, so loading again does not
        ' prefix it twice.
        If InStr(Text, ProgName) = 0 Then
            Text = ProgName & Text
        End If
    End Sub

    Private Sub cmdRetry_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRetry.Click

    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click

    End Sub

    Private Sub cmdExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' Hides the inherited Show, so calling Show on this type opens the form modally and returns
    ''' only after it closes.
    ''' </summary>
    Public Overloads Sub Show()
        Me.ShowDialog()
    End Sub
End Class
End Namespace
