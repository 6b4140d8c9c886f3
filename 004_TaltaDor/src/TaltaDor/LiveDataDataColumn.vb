Imports Microsoft.Office.Core
Imports Excel = Microsoft.Office.Interop.Excel

Imports WelsaNix.General

Namespace TaltaDor
#Region "LiveDataDataColumn Class "
'This class is designed to store spread sheet cells in a data column.
'Reference cell , column or row and we are ready for fetch data 
Public Class LiveDataDataColumn
    ''' <summary>
    ''' Same module number as LiveDatacells.
    ''' </summary>
    Private Const ModNum As Integer = 59
    'Class for reference of spreadsheet digital window
    Private m_Range As Excel.Range
#Region " Public Constructors "

    Public Sub New()

    End Sub

#End Region
#Region " Public Properties "

    ''' <summary>
    ''' This is Nothing until the owner assigns the cells this column covers.
    ''' </summary>
    Public Property Range() As Excel.Range
        Get
            Range = m_Range
        End Get
        Set(ByVal Value As Excel.Range)
            m_Range = Value
        End Set
    End Property

    Public WriteOnly Property ColorIndex() As Excel.XlColorIndex
        Set(ByVal Value As Excel.XlColorIndex)
            ' Setting the colour is ignored while no range is assigned.
            If Not (Me.Range Is Nothing) Then
                Me.Range.Interior.ColorIndex = Value
            End If
        End Set
    End Property
#End Region

End Class
#End Region
End Namespace
