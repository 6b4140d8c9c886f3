' Holds three nested interfaces inside an otherwise empty class: header, data and results. All
' three share Open, Save, Print and Clear. Data and results add Insert and Delete. Data also adds
' Dispatch overloads plus Range and Rows properties. Option Strict Off permits late-bound calls.
Option Strict Off
Option Explicit On

Imports Microsoft.Office.Interop

Namespace SelvaRo

    Public Class LossTestingNm

        Public Interface ILossTestingNmHeader
            Sub Open()
            Sub Save()
            Sub Print()
            Sub Clear()
        End Interface

        Public Interface ILossTestingNmData
            '*** Class data methods ***
            Sub Open()
            Sub Save()
            Sub Print()
            Sub Clear()
            Sub Insert()
            Sub Delete()

            '*** Data Column Dispatch methods ***
            Sub Dispatch(ByVal Target As Excel.Range)
            ''' <summary>
            ''' This overload differs from the previous one only by taking a control name instead of
            ''' a worksheet range.
            ''' </summary>
            Sub Dispatch(ByVal CtrlName As String)

            '*** Range properties ***
            Property Range() As Excel.Range

            '*** Variable properties ***
            Property Rows() As Integer

        End Interface

        Public Interface ILossTestingNmResults
            Sub Open()
            Sub Save()
            Sub Print()
            Sub Clear()
            Sub Insert()
            Sub Delete()
        End Interface

    End Class

End Namespace
