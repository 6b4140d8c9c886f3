' Stands in for Word (ProgId "Word.Application"), which the add-in starts with CreateObject to show its manual.
Imports System.Runtime.InteropServices

Namespace Microsoft.Office.Interop.Word
    <ComVisible(True), ProgId("Word.Application")>
    Public Class Application
        Public ReadOnly Property Documents As New Documents(Me)
        Public Property ActiveDocument As Document
        Private m_Visible As Boolean

        ''' <summary>Showing Word shows its active document, opened with the desktop's program for it.</summary>
        Public Property Visible As Boolean
            Get
                Return m_Visible
            End Get
            Set(value As Boolean)
                m_Visible = value
                If value AndAlso ActiveDocument IsNot Nothing Then Global.Microsoft.Office.Interop.Excel.OpenOnDesktop(ActiveDocument.FullName)
            End Set
        End Property

        ''' <summary>Quitting Word closes its document.</summary>
        Public Sub Quit(Optional SaveChanges As Object = Nothing)
            ' Unlike Word, which ends its process, this stub only drops the active document and
            ' ignores SaveChanges.
            ActiveDocument = Nothing
        End Sub
    End Class

    Public Class Documents
        Private ReadOnly m_App As Application

        Friend Sub New(app As Application)
            m_App = app
        End Sub

        ''' <summary>
        ''' ConfirmConversions and ReadOnly are ignored here, unlike in Word.
        ''' </summary>
        Public Function Open(FileName As Object, Optional ConfirmConversions As Object = Nothing, Optional [ReadOnly] As Object = Nothing) As Document
            Dim f = System.IO.Path.GetFullPath(CStr(FileName))
            If Not System.IO.File.Exists(f) Then Throw New COMException("Sorry, we couldn't find your file. " & f)
            m_App.ActiveDocument = New Document With {.FullName = f}
            Return m_App.ActiveDocument
        End Function
    End Class

    Public Class Document
        Public Property FullName As String
        Public Property ShowRevisions As Boolean = True
    End Class
End Namespace
