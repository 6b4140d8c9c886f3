' Appends diagnostic messages to a text file located in the current directory at the moment the
' object is created. The constructor truncates or creates that file, closes it straight away, then
' writes a timestamped header through WriteDiag. Each WriteDiag call opens the file, appends one
' line and closes it again. Errors are reported by message box instead of being thrown.
Namespace TaltaDor
Public Class OutputDiag

    Private FilePath As String = ""
    Private FileName As String = "KITS4.15 Diag Message.txt"

    Private iDiagFile As Integer = -1
    Private varFile As Object

    Public Sub WriteDiag(ByVal sDiag As String)
        Dim sw As System.IO.StreamWriter = Nothing

        Try
            ' Append mode with UTF-16 encoding; if the file cannot be opened, the message is
            ' dropped.
            sw = New System.IO.StreamWriter(FilePath & "\" & FileName, True, System.Text.Encoding.Unicode)
        Catch ex As Exception
            MsgBox(FilePath & "\" & FileName & ": Cannot open the file to save diagnostic data.", MsgBoxStyle.Exclamation)
            Exit Sub
        End Try

        Try
            sw.WriteLine(sDiag)
        Catch ex As Exception
            MsgBox(FilePath & ": Cannot save diagnostic data" & vbCrLf & sDiag, MsgBoxStyle.Exclamation)
        Finally
            ' sw is never Nothing here, because a failed open has already left the method.
            sw.Close()
        End Try
    End Sub

    Public Sub New()
        ' get the current directory in case user changes it by doing a File.Open
        Dim fsCreate As System.IO.FileStream = Nothing
        Dim bUseComDialog As Boolean = False
        ' Fixing the path here keeps every later write in the same directory, even if the current
        ' directory changes.
        FilePath = System.IO.Directory.GetCurrentDirectory()
        Try
            iDiagFile = FreeFile()
            If System.IO.File.Exists(FilePath & "\" & FileName) Then
                bUseComDialog = True
                ' Output mode truncates the existing file, so each instance starts with an empty
                ' file.
                FileOpen(iDiagFile, FilePath & "\" & FileName, OpenMode.Output, OpenAccess.Write)
                Exit Try
            End If
            ' file doesn't exist, create it
            bUseComDialog = False
            fsCreate = System.IO.File.Create(FilePath & "\" & FileName)
            Exit Try
        Catch ex As Exception
            MsgBox("Cannot open file for output:" & vbCrLf & vbCrLf & FilePath & "\" & FileName, MsgBoxStyle.Exclamation)
            ' No header is written on failure, but the Finally block still closes whatever was
            ' opened.
            Exit Sub
        Finally
            If (bUseComDialog) Then
                FileClose(iDiagFile)
            ElseIf fsCreate IsNot Nothing Then
                fsCreate.Close()
            End If
        End Try
        ' write the header information
        WriteDiag("Diagnostic file created at: " & Now.ToString)
    End Sub

    ''' <summary>
    ''' Releases varFile only when it has been assigned, then forces a garbage collection.
    ''' </summary>
    Public Overridable Sub Dispose()
        If varFile IsNot Nothing Then
            System.Runtime.InteropServices.Marshal.ReleaseComObject(varFile)
        End If
        System.GC.Collect()
    End Sub
End Class
End Namespace
