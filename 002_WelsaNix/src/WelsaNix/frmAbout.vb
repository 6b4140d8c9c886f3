' Shows an about box that closes itself after five seconds, or sooner when the picture is clicked.
' Load attaches the tick handler and starts a timer shared by all instances of the form, and
' FormClosed detaches that handler again.
Namespace WelsaNix
Public Class frmAbout
    Inherits System.Windows.Forms.Form

    Private Sub OnTick(ByVal myObj As Object, ByVal myEventArgs As EventArgs)
        myTimer.Stop()
        Me.Close()
    End Sub

    ''' <summary>
    ''' Shared across instances, so the handler added on each load has to be removed on close, or
    ''' later ticks would also call Close on forms already shut.
    ''' </summary>
    Private Shared myTimer As New Timer()

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Sub PictureBox1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox1.Click
        myTimer.Stop()
        Me.Close()
    End Sub

    Private Sub frmAbout_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        AddHandler myTimer.Tick, AddressOf OnTick
        myTimer.Interval = 5000
        myTimer.Start()

    End Sub

    Private Sub frmAbout_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        RemoveHandler myTimer.Tick, AddressOf OnTick
    End Sub
End Class
End Namespace
