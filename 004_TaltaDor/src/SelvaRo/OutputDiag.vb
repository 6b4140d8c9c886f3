' Keeps a diagnostic text file in the process's current working directory. The constructor empties
' or creates the file once, then logs a timestamp line. Each later WriteDiag call reopens the file
' for append, writes one line and closes it, so no handle stays open between calls. Failures show
' a message box instead of throwing.
Imports System.IO
Imports System.Text

Namespace SelvaRo
Public Class OutputDiag
    Private FilePath As String = ""
    Private FileName As String = "KITS4.14 Diag Message.txt"
    Private iDiagFile As Integer = -1

    Public Sub WriteDiag(ByVal sDiag As String)

        Dim sw1 As StreamWriter = Nothing

        Try
            ' Append mode (True) keeps the lines written since construction, and Encoding.Unicode
            ' writes them as UTF-16.
            sw1 = New StreamWriter(FilePath + "\" + FileName, True, Encoding.Unicode)
        Catch ex As Exception
            MsgBox(FilePath + "\" + FileName + ": Cannot open the file to save diagnostic data.", MsgBoxStyle.Exclamation)
            ' Returning here means the second Try never runs while sw1 is still Nothing.
            Return
        End Try

        Try
            sw1.WriteLine(sDiag)
        Catch ex As Exception
            MsgBox(FilePath + ": Cannot save diagnostic data" + vbCrLf + sDiag, MsgBoxStyle.Exclamation)
        Finally
            sw1.Close()
        End Try

    End Sub
    Public Sub New()
        Dim fs As System.IO.FileStream = Nothing
        Dim fileOpened As Boolean = False

        FilePath = Directory.GetCurrentDirectory()

        Try
            iDiagFile = FreeFile()
            If System.IO.File.Exists(FilePath + "\" + FileName) Then
                fileOpened = True
                ' Opening in Output mode truncates the existing file to zero length; this handle
                ' is needed only for that effect and is closed in Finally.
                FileOpen(iDiagFile, FilePath + "\" + FileName, OpenMode.Output, OpenAccess.Write) ' erase the file
            Else
                fileOpened = False
                ' File.Create returns an open stream, which must be closed before WriteDiag can
                ' open the same path.
                fs = System.IO.File.Create(FilePath + "\" + FileName)
            End If
        Catch ex As Exception
            MsgBox("Cannot open file for output:" + vbCrLf + vbCrLf + FilePath + "\" + FileName, MsgBoxStyle.Exclamation)
            ' Finally still runs, but the timestamp line is not written.
            Return
        Finally
            If fileOpened Then
                FileClose(iDiagFile)
            ElseIf fs IsNot Nothing Then
                fs.Close()
            End If
        End Try
        WriteDiag("Diagnostic file created at: " + Now.ToString)
    End Sub


    Private varFile As Object

    Public Overridable Sub Dispose()
        If varFile IsNot Nothing Then
            System.Runtime.InteropServices.Marshal.ReleaseComObject(varFile)
        End If
        ' Forces a full collection after the COM reference is released.
        GC.Collect()
    End Sub


End Class
End Namespace
