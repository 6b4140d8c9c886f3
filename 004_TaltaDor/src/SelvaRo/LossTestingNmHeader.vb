' Implements the header interface nested in LossTestingNm, so callers can use the class through
' that interface type.
Namespace SelvaRo

    '*********************************
    '*** Header class declaration ***
    '*********************************

    '********************************
    '*** DataHeader Class Defined ***
    '********************************

    Public Class LossTestingNmHeader
        Implements LossTestingNm.ILossTestingNmHeader

        '*** Header methods ***
        Public Sub Open() Implements LossTestingNm.ILossTestingNmHeader.Open
        End Sub
        ''' <summary>
        ''' Each Implements clause binds a public Sub to its interface member explicitly, whatever
        ''' the Sub is named.
        ''' </summary>
        Public Sub Save() Implements LossTestingNm.ILossTestingNmHeader.Save
        End Sub
        Public Sub Print() Implements LossTestingNm.ILossTestingNmHeader.Print
        End Sub
        Public Sub Clear() Implements LossTestingNm.ILossTestingNmHeader.Clear
        End Sub
    End Class
End Namespace
