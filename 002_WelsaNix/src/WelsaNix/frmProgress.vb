' Shows a progress bar for long work, passing Maximum and Value straight through to ProgressBar1,
' which rejects a Value outside its range, so callers set Maximum first. The form centres itself
' on its screen when loaded.
Option Strict On
Option Explicit On 

Namespace WelsaNix
Public Class frmProgress
    Inherits System.Windows.Forms.Form

    Property Maximum() As Integer
        Get
            Maximum = Me.ProgressBar1.Maximum
        End Get
        Set(ByVal Value As Integer)
            Me.ProgressBar1.Maximum = Value
        End Set
    End Property

    Property Value() As Integer
        Get
            Value = Me.ProgressBar1.Value
        End Get
        Set(ByVal NewValue As Integer)
            Me.ProgressBar1.Value = NewValue
            ' Processes pending messages so the bar repaints while the caller's loop holds the UI
            ' thread.
            System.Windows.Forms.Application.DoEvents()
        End Set
    End Property

    Private Sub frmProgress_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Centres using half the leftover space: a 1024-pixel screen and a 300-pixel form give X =
        ' screen left + 362.
        Me.SetBounds(System.Windows.Forms.Screen.GetBounds(Me).X + CInt((System.Windows.Forms.Screen.GetBounds(Me).Width - Me.Width) / 2), System.Windows.Forms.Screen.GetBounds(Me).Y + CInt((System.Windows.Forms.Screen.GetBounds(Me).Height - Me.Height) / 2), Me.Width, Me.Height, System.Windows.Forms.BoundsSpecified.Location)
    End Sub
End Class
End Namespace
