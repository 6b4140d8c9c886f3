' Holds an Excel range and a dialog data element. Dispatch maps a clicked control's caption to an
' action by comparing it with localised captions from m_tester.LegacyError; only the two clear
' captions act, erasing the contents of the stored Range.
Namespace RendaLio
Public Class ProjectInfo
    Private m_Range As Excel.Range
    Private m_DialogRange As Interop.DATAMAPLib.DataElem

    Public Sub Clear()

    End Sub

    Public Property Range() As Excel.Range
        Get
            Return m_Range
        End Get
        Set(ByVal Value As Excel.Range)
            m_Range = Value
        End Set
    End Property

    Public Property DialogRange() As Interop.DATAMAPLib.DataElem
        Get
            Return m_DialogRange
        End Get
        Set(ByVal Value As Interop.DATAMAPLib.DataElem)
            m_DialogRange = Value
        End Set
    End Property

    Public Sub Dispatch(ByVal CtrlName As String)
        Dim CtrlName1 As String
        CtrlName1 = CtrlName

        ' Captions are looked up again on every call, and the first matching Case wins.
        Select Case CtrlName1
            Case m_tester.LegacyError(1002243, 5) '"Select &All"

            Case m_tester.LegacyError(1002243, 6) ' "C&lear all"

            Case m_tester.LegacyError(1002243, 7) ' "&Delete Record"

            Case m_tester.LegacyError(1002243, 28) 'Clear Change
                ' Requires Range to have been assigned first; otherwise m_Range is Nothing.
                m_Range.ClearContents()

            Case m_tester.LegacyError(1002243, 29) '"Clear All"
                m_Range.ClearContents()

        End Select
    End Sub

    Public Sub Dispatch(ByVal Target As Excel.Range)
        'Overloaded version of DISPATCH to handle when invoked by sheet change.
    End Sub

    Public Sub New()
        MyBase.New()
    End Sub

End Class
End Namespace
