' Keeps named string settings as rows on the workbook sheet called Hidden, with the name in column
' A and the value in column B from row 2 to row 4000. Reads, writes and deletes all find their row
' through FindVar, which stops at the first row holding the name or at the first blank name cell,
' so a new name lands in that blank row. UpdateFromFile loads name and value line pairs from a
' text file in the application directory into the sheet. SaveToFile writes them back to that file,
' optionally only the names that start with a given prefix.
Option Strict Off
Option Explicit On

Namespace RendaLio
Public Class Hidden

    ''' <summary>
    ''' Declared WithEvents so that edits on the sheet raise mysheet_Change; it is bound to the
    ''' sheet in New.
    ''' </summary>
    Private WithEvents mysheet As Excel.Worksheet

    Private Const MAXVARS As Integer = 4000

    Private bIgnoreStatusChange As Boolean

    Public Function GetVariable(ByVal strName As String) As String

        On Error Resume Next

        Dim strRetValue As String
        Dim iIndex As Integer

        strRetValue = ""

        iIndex = FindVar(strName)
        If iIndex < 1 Then
            GetVariable = strRetValue
            Return strRetValue
        End If

        ' FindVar also returns a blank row for an unknown name, so an empty name cell here means
        ' the name is absent and the empty string is returned.
        If mysheet.Range("A" & CStr(iIndex)).Value = "" Then
            GetVariable = strRetValue
            Return strRetValue
        End If

        strRetValue = Trim(mysheet.Range("B" & CStr(iIndex)).Value)

        GetVariable = strRetValue

    End Function

    Public Sub DeleteVariable(ByVal strName As String, Optional ByVal bIgnoreStatus As Boolean = True)

        On Error Resume Next

        Dim iIndex As Integer

        bIgnoreStatusChange = bIgnoreStatus

        iIndex = FindVar(strName)
        If iIndex < 1 Then
            Exit Sub
        End If

        mysheet.Range("A" & CStr(iIndex) & ":B" & CStr(iIndex)).Delete()

    End Sub

    Public Sub SetVariable(ByVal strName As String, ByVal strValue As String, Optional ByVal bIgnoreStatus As Boolean = False)

        On Error Resume Next

        Dim iIndex As Integer

        bIgnoreStatusChange = bIgnoreStatus

        iIndex = FindVar(strName)
        If iIndex < 1 Then
            Exit Sub
        End If

        ' A blank row means the name is new, so the name is written into column A before the
        ' value; an existing row only has its value replaced.
        If mysheet.Range("A" & CStr(iIndex)).Value = "" Then
            mysheet.Range("A" & CStr(iIndex)).Value = strName
        End If

        mysheet.Range("B" & CStr(iIndex)).Value = strValue

    End Sub

    Private Function FindVar(ByVal strName As String) As Integer

        Dim iIndex As Integer

        ' Row 1 is skipped. Example: with X in A2, Y in A3 and A4 blank, FindVar("Y") gives 3 and
        ' FindVar("Z") gives 4; 0 comes back only when rows 2 to 4000 all hold other names.
        For iIndex = 2 To MAXVARS

            If mysheet.Range("A" & CStr(iIndex)).Value = "" Or mysheet.Range("A" & CStr(iIndex)).Value = strName Then
                FindVar = iIndex
                Exit Function
            End If
        Next iIndex

        FindVar = 0

    End Function

    Public Sub UpdateFromFile()

        On Error Resume Next

        Dim iFileNumber As Integer
        Dim sName As String
        Dim sValue As String

        iFileNumber = FreeFile()
        'hard code file identifier
        FileOpen(iFileNumber, ThisWorkbook.m_AppDirectory & "\Programs\LBFormats.txt", OpenMode.Input, OpenAccess.Read)
        If Err.Number <> 0 Then Exit Sub

        'remove two lines of comments at start
        Input(iFileNumber, sName)
        Input(iFileNumber, sName)

        While Not EOF(iFileNumber)
            ' Each name and value is read as a whole line, so a comma in either stays in it.
            sName = LineInput(iFileNumber)
            sValue = LineInput(iFileNumber)
            SetVariable(sName, sValue, True)
        End While
        FileClose(iFileNumber)

    End Sub


    Public Sub SaveToFile(ByVal strPrefix As String)

        On Error Resume Next

        Dim iFileNumber As Integer
        Dim iIndex As Integer
        Dim sName As String
        Dim sValue As String

        iFileNumber = FreeFile()
        'hard code file identifier
        FileOpen(iFileNumber, ThisWorkbook.m_AppDirectory & "\Programs\LBFormats.txt", OpenMode.Output, OpenAccess.Write)
        If Err.Number <> 0 Then Exit Sub

        PrintLine(iFileNumber, "Label Formats - Do not modify")
        'keep a comment
        PrintLine(iFileNumber, "")
        For iIndex = 2 To MAXVARS

            sName = mysheet.Range("A" & CStr(iIndex)).Value
            sValue = mysheet.Range("B" & CStr(iIndex)).Value

            ' A blank name row is skipped rather than ending the loop. With prefix LB, a name LB1
            ' is written because Left("LB1", 2) is LB, while an empty prefix writes every named
            ' row.
            If sName <> "" And (strPrefix = "" Or strPrefix = Left(sName, Len(strPrefix))) Then
                PrintLine(iFileNumber, sName)
                PrintLine(iFileNumber, sValue)
            End If

        Next iIndex
        FileClose(iFileNumber)

    End Sub
    Public Sub New()
        MyBase.New()
        mysheet = CType(General.workbook.Sheets("Hidden"), Excel.Worksheet)
    End Sub

    Private Sub mysheet_Change(ByVal Target As Excel.Range)

        If Target.Column <> mysheet.Range("B1").Column Then

            Exit Sub
        End If

    End Sub


End Class
End Namespace
