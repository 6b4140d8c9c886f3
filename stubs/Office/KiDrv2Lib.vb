' Stands in for the message table (ErrMsgs) of the meter driver's COM library KiDrv2Lib, which the
' add-in's Tester.LegacyError reads, with only the messages the add-in asks for.
Namespace KiDrv2Lib
    ''' <summary>GetMessage picks a message by its number; Part reads its pieces, from 0.</summary>
    Public Class ErrMsgs
        Private Shared ReadOnly Messages As New Dictionary(Of Integer, String()) From {
            {1007071, {"The layout """, """ is not in the list of layouts."}},
            {1028051, {"Select at least one wavelength.", "The fibres to test run past the last memory register."}}}
        Private m_Parts As String() = {}

        Public Sub GetMessage(MsgNo As Integer)
            If Not Messages.TryGetValue(MsgNo, m_Parts) Then m_Parts = {}
        End Sub

        Public ReadOnly Property PartCount As Integer
            Get
                Return m_Parts.Length
            End Get
        End Property

        Public ReadOnly Property Part(Index As Integer) As String
            Get
                Return m_Parts(Index)
            End Get
        End Property
    End Class
End Namespace
