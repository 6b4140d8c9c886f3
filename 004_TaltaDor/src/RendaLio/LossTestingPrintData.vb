' Plain holder of public fields for one loss test result: date and pass/fail text, plus two Lambda
' values each paired with a loss.
Imports System.Convert
Imports System.Data.OleDb
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel
Imports System.Math

Namespace RendaLio

Public Class LossTestingPrintData
    ''' <summary>
    ''' Kept as text, so this class does no date parsing or checking.
    ''' </summary>
    Public strTestDate As String
    Public strPassFail As String
    Public Lambda1 As Integer
    Public Lambda2 As Integer
    Public Loss1 As Double
    Public Loss2 As Double
    Public FI As String
End Class

End Namespace
