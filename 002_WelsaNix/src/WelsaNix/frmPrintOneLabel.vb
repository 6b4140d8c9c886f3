' A modal dialog that shows the label number preset in ActiveLabel in numLabel and, when the print
' button is clicked, stores the chosen number back in ActiveLabel.
Option Strict On
Option Explicit On 

Namespace WelsaNix
Public Class frmPrintOneLabel
    Inherits System.Windows.Forms.Form
    Public PrintOneLabel As Boolean
    Public ActiveLabel As Integer

    Private Sub frmPrintOneLabel_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        numLabel.Value = ActiveLabel
    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click

    End Sub

    Private Sub cmdPrintIt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrintIt.Click
        ActiveLabel = CInt(numLabel.Value)
    End Sub

    ''' <summary>
    ''' Hides the base modeless Show so callers block until the dialog closes and can then read
    ''' ActiveLabel.
    ''' </summary>
    Public Shadows Sub Show()
        ShowDialog()
    End Sub
End Class
End Namespace
