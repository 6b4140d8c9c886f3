' Defines a plain print record and a column helper for Excel. LossTestingPrintData has only public
' fields and no logic. LossTestingDataColumn builds a one-column range from a column letter, a top
' row and a row count. It also stores a separately settable Range, which Column neither reads nor
' changes.
Imports Microsoft.Office.Interop

Namespace SelvaRo
    '***************************
    '*** Printing Class DataX ***
    '***************************

    Public Class LossTestingPrintData
        Public strTestDate As String
        Public strPassFail As String
        Public Lambda1 As Integer
        Public Lambda2 As Integer
        Public Loss1 As Double
        Public Loss2 As Double
        Public FI As String
    End Class

    '*************************
    '*** Column Class Test ***
    '*************************
    Public Class LossTestingDataColumn

        '*** Private Variables ***
        Private m_Range As Excel.Range

        '*** Non-default properties in this class ***
        Public Function Column(ByVal strCol As String, _
                               ByVal strTopRow As String, ByVal Rows As Integer) As Excel.Range
            Dim rng As Excel.Range
            Dim rngTmp As Excel.Range
            ' Concatenating the pieces gives an A1-style address; for example, "B" and "5" give
            ' "B5".
            rng = Application.Range(strCol & strTopRow)
            ' Offsetting by Rows - 1 selects the last cell, so Rows = 3 from B5 gives B7 and the
            ' range B5:B7. Rows should be at least 1, because 0 reaches one row above the top
            ' cell.
            rngTmp = Application.Range(rng, rng.Offset(Rows - 1, 0))
            Return rngTmp
        End Function

        '*** Class data properties ***
        Public Property Range() As Excel.Range
            Get
                Return m_Range
            End Get
            Set(ByVal Value As Excel.Range)
                m_Range = Value
            End Set
        End Property

        '*** Column command methods ***
        Public Sub Dispatch(ByVal Target As Excel.Range)
        End Sub

    End Class
End Namespace
