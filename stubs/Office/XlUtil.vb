' Stands in for nothing of Excel itself: helpers the Excel stand-in shares (cell addresses, errors, the desktop opener).
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions

Namespace Microsoft.Office.Interop.Excel
    Friend Module XlUtil
        Friend Function ComError(Optional msg As String = "Exception from HRESULT: 0x800A03EC") As COMException
            Return New COMException(msg, &H800A03EC)
        End Function

        ''' <summary>Hands a document or address to the desktop's opener (xdg-open), as Excel hands it to the system; without one, says what would have been opened.</summary>
        Friend Sub OpenOnDesktop(target As String)
            Dim opener = If(Environment.GetEnvironmentVariable("PATH"), "").Split(System.IO.Path.PathSeparator).Select(Function(d) System.IO.Path.Combine(d, "xdg-open")).FirstOrDefault(AddressOf System.IO.File.Exists)
            If opener Is Nothing Then
                Console.WriteLine("(no xdg-open) would open " & target)
            Else
                Process.Start(New ProcessStartInfo(opener, """" & target & """") With {.UseShellExecute = False})
            End If
        End Sub

        Friend Function ColName(c As Integer) As String
            Dim s = ""
            While c > 0
                s = ChrW(65 + (c - 1) Mod 26) & s
                c = (c - 1) \ 26
            End While
            Return s
        End Function

        Friend Function ColNum(s As String) As Integer
            Dim n = 0
            For Each ch In s.ToUpperInvariant()
                n = n * 26 + AscW(ch) - 64
            Next
            Return n
        End Function

        ''' <summary>Parses "A1", "$A$1:B2", "A:C", "5:7", "A1,C3" into areas {r1,c1,r2,c2}; Nothing when not an address.</summary>
        Friend Function ParseAddress(addr As String, maxRow As Integer, maxCol As Integer) As List(Of Integer())
            Dim result As New List(Of Integer())
            For Each part In addr.Split(","c)
                part = part.Trim()
                If part.Contains("!") Then part = part.Substring(part.LastIndexOf("!"c) + 1)
                Dim ends = part.Replace("$", "").Split(":"c)
                If ends.Length > 2 Then Return Nothing
                Dim a = ParseEnd(ends(0)), b = ParseEnd(ends(ends.Length - 1))
                If a Is Nothing OrElse b Is Nothing Then Return Nothing
                If a(0) = 0 AndAlso a(1) = 0 Then Return Nothing
                If ends.Length = 1 AndAlso (a(0) = 0 OrElse a(1) = 0) Then Return Nothing
                ' A row of 0 counts as absent here, so "A0:B5" is read as A1:B5, where Excel
                ' refuses the address.
                Dim r1 = If(a(0) = 0, 1, a(0)), c1 = If(a(1) = 0, 1, a(1))
                ' Explicit rows and columns are not checked against maxRow and maxCol, so "ZZZ1"
                ' gives an area past the last column, where Excel's Range raises an error.
                Dim r2 = If(b(0) = 0, maxRow, b(0)), c2 = If(b(1) = 0, maxCol, b(1))
                result.Add(New Integer() {Math.Min(r1, r2), Math.Min(c1, c2), Math.Max(r1, r2), Math.Max(c1, c2)})
            Next
            Return result
        End Function

        Private ReadOnly EndPattern As New Regex("^([A-Za-z]{0,3})([0-9]{0,7})$")

        Private Function ParseEnd(s As String) As Integer()
            Dim m = EndPattern.Match(s.Trim())
            If Not m.Success OrElse s.Trim() = "" Then Return Nothing
            Dim c = If(m.Groups(1).Value = "", 0, ColNum(m.Groups(1).Value))
            Dim r = If(m.Groups(2).Value = "", 0, CInt(m.Groups(2).Value))
            Return New Integer() {r, c}
        End Function
    End Module
End Namespace
