' Holds the worksheet range and the DataMap element for a project-information block and responds
' to control-name dispatches. Only two of the matched control names clear the range. The other
' matched names, and the range-based Dispatch, do nothing.
Option Strict Off
Option Explicit On

Imports System
Imports System.Resources
Imports System.Windows.Forms
Imports DataMap = Interop.DATAMAPLib
Imports Excel = Microsoft.Office.Interop.Excel

Namespace SelvaRo
Public Class ProjectInfo

    Private m_Range As Excel.Range
    Private m_DialogRange As DataMap.DataElem


    Public Sub Clear()
        'Not implemented in column based object
    End Sub

    Public Property Range() As Excel.Range
        Get
            Range = m_Range
        End Get
        Set(ByVal Value As Excel.Range)
            m_Range = Value
        End Set
    End Property

    Public Property DialogRange() As DataMap.DataElem
        Get
            DialogRange = m_DialogRange
        End Get
        Set(ByVal Value As DataMap.DataElem)
            m_DialogRange = Value
        End Set
    End Property

    Public Sub Dispatch(ByVal CtrlName As String)
        'Called with the name of the control that invoked the calling subroutine
        Select Case CtrlName
            ' These three names are matched so that they stop the Select, but they take no action.
            Case General.m_tester.LegacyError(1002243, 5)

            Case General.m_tester.LegacyError(1002243, 6)

            Case General.m_tester.LegacyError(1002243, 7)

            ' Clearing needs Range to have been assigned first.
            Case General.m_tester.LegacyError(1002243, 28)
                m_Range.ClearContents()

            Case General.m_tester.LegacyError(1002243, 29)
                m_Range.ClearContents()
        End Select
    End Sub

    Public Sub Dispatch(ByVal Target As Excel.Range)
        'The associated range is passed in as an argument
    End Sub

    Public Sub New()

    End Sub
End Class
End Namespace
