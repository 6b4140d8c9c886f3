' Implements the results interface from LossTestingNm and exposes two column fields, PassFail and
' MinMargin. No constructor creates those fields, so they stay Nothing until a caller assigns
' them.
Namespace SelvaRo

    '****************************
    '*** Results class defined ***
    '****************************

    Public Class LossTestingNmResults
        Implements LossTestingNm.ILossTestingNmResults

        '*** Classvariables for fieldcolumns ***
        Public PassFail As LossTestingDataColumn
        ''' <summary>
        ''' Like PassFail, this is a public field, so any holder of the instance can replace it
        ''' directly.
        ''' </summary>
        Public MinMargin As LossTestingDataColumn

        '*** Class methods ***
        Public Sub Open() Implements LossTestingNm.ILossTestingNmResults.Open
        End Sub

        Public Sub Save() Implements LossTestingNm.ILossTestingNmResults.Save
        End Sub

        Public Sub Print() Implements LossTestingNm.ILossTestingNmResults.Print
        End Sub

        Public Sub Clear() Implements LossTestingNm.ILossTestingNmResults.Clear
        End Sub

        Public Sub Insert() Implements LossTestingNm.ILossTestingNmResults.Insert
        End Sub

        Public Sub Delete() Implements LossTestingNm.ILossTestingNmResults.Delete
        End Sub

    End Class

End Namespace
