' Module-wide helpers: error message boxes, wait-cursor switching, number text that does not
' depend on locale, and string scanning for digit runs, path parts and delimited fields.
' GerrorMessenger reads the shared fields KITSMsg and UIFormProgress. Assign them first if
' messages should use resource text and the progress window should be hidden on error.
' NumberIncrement, NumReplace and NumFilter share one scan: the first digit, then the first
' non-digit after it. GetField depends on NumOfFields for the field count.
Imports System.Resources
Imports System.Windows.Forms

Namespace WelsaNix
Public Module General

    Public KITSMsg As ResourceManager
    Public ZalriLix As New ResourceManager(GetType(ctlSollemexToolbar))  ' ctlSollemexToolbar's string table
    Public DoDlgSetup As Boolean        ' True: Open setup dialog, False: Skip setup dialog

    Public UIFormProgress As MIVETORFormProgress

    Public KITSAppPath As String
    Public KITSAppDocPath As String
    Public KITSAppKI2000Path As String

    ''' <summary>
    ''' MM and NN are padded to two digits, so MM 3 and NN 12 show as "03-12". Without KITSMsg the
    ''' English text is used. MsgBox is modal, so the progress window is hidden only after the user
    ''' closes the box.
    ''' </summary>
    Sub GerrorMessenger(ByVal MM As Integer, ByVal NN As Integer, _
                        Optional ByVal strText As String = "")

        If KITSMsg Is Nothing Then
            MsgBox("Error No " + Format(MM, "00") + "-" + Format(NN, "00") _
                    + ControlChars.CrLf + ControlChars.CrLf + strText, , "KITS Error")
        Else
            MsgBox(KITSMsg.GetString("GenericError1.Text") + " " + _
                    Format(MM, "00") + "-" + Format(NN, "00") _
                    + ControlChars.CrLf + ControlChars.CrLf + strText, , KITSMsg.GetString("GenericError2.Text"))
        End If

        If UIFormProgress IsNot Nothing Then
            UIFormProgress.Hide()
        End If
    End Sub

    ''' <summary>
    ''' Returns 0.0 for any text IsNumeric rejects, so "abc" and "0" both give 0. IsNumeric and CDbl
    ''' follow the current culture.
    ''' </summary>
    Function DVal(ByVal strX As String) As Double
        DVal = 0.0

        If IsNumeric(strX) Then
            DVal = CDbl(strX)
        End If
    End Function
    ' assuming US convention
    ' DStr_ converts a comma used as the decimal point into a decimal point
    Function DStr_(ByVal dblX As Double) As String
        Dim sTmpStr As String
        Dim intPos As Integer

        sTmpStr = CStr(dblX) 'if using Windows NT (German), dblX = 1465,81
        ' CStr of a Double adds no group separators, so a comma here can only be the decimal
        ' separator. Only that first comma is replaced.
        intPos = InStr(1, sTmpStr, ",", CompareMethod.Binary)
        If intPos > 0 Then
            DStr_ = Left(sTmpStr, intPos - 1) + "." + Mid(sTmpStr, intPos + 1) ' opposite localisation of VB desired e.g. point for decimal separator in German Win NT
        Else
            DStr_ = sTmpStr
        End If
    End Function

    ''' <summary>
    ''' Returns True if any single character passes IsNumeric. The expression in the loop picks the
    ''' character at position i. Example: "Mark3" gives True, "Mark" and "" give False.
    ''' </summary>
    Function AlphaNumCheck(ByVal sText As String) As Boolean
        Dim i As Integer

        AlphaNumCheck = False

        For i = 1 To Len(sText)
            If IsNumeric(Left(Right(sText, Len(sText) - i + 1), 1)) Then
                AlphaNumCheck = True
            End If
        Next i
    End Function

    ''' <summary>
    ''' Adds iNum to the first run of digits and keeps the text around it. Example: (1, "Fibre09A")
    ''' finds "09" at positions 6 to 7 with iEndPos 8, adds 1 to 9 and returns "Fibre10A"; leading
    ''' zeros are lost. Text with no digits is returned as is.
    ''' </summary>
    Function NumberIncrement(ByVal iNum As Integer, _
                            ByVal sText As String) As String
        Dim iResult As Integer
        Dim i As Integer, iStartPos As Integer, iEndPos As Integer

        NumberIncrement = sText

        iStartPos = Len(sText) + 1
        ' iEndPos stays at Len + 1 when the digit run reaches the end of the text, so "Mark3371"
        ' still takes all four digits.
        iEndPos = iStartPos
        For i = 1 To Len(sText)
            If IsNumeric(Left(Right(sText, Len(sText) - i + 1), 1)) Then
                iStartPos = i
                Exit For
            End If
        Next i
        For i = iStartPos + 1 To Len(sText)
            If Not IsNumeric(Left(Right(sText, Len(sText) - i + 1), 1)) Then
                iEndPos = i
                Exit For
            End If
        Next i
        If iStartPos < iEndPos Then
            Try

                ' A run too large for Integer makes CInt throw. The catch then leaves the text
                ' unchanged.
                iResult = CInt(Right(Left(sText, iEndPos - 1), iEndPos - iStartPos)) + iNum
                NumberIncrement = Left(sText, iStartPos - 1) + CStr(iResult) + _
                Right(sText, Len(sText) - iEndPos + 1)

            Catch ex As Exception

            End Try
        End If

    End Function

    'Example: NumReplace("2222", "Mark3371")
    Function NumReplace(ByVal sNum As String, _
                            ByVal sText As String) As String
        Dim i As Integer, iStartPos As Integer, iEndPos As Integer

        iStartPos = Len(sText) + 1
        iEndPos = iStartPos
        For i = 1 To Len(sText)
            If IsNumeric(Left(Right(sText, Len(sText) - i + 1), 1)) Then
                iStartPos = i
                Exit For
            End If
        Next i
        For i = iStartPos + 1 To Len(sText)
            If Not IsNumeric(Left(Right(sText, Len(sText) - i + 1), 1)) Then
                iEndPos = i
                Exit For
            End If
        Next i
        If iStartPos < iEndPos Then
            ' sNum goes in as given, so its length may differ from the run it replaces: ("7",
            ' "A100B") returns "A7B".
            NumReplace = Left(sText, iStartPos - 1) + sNum + _
                Right(sText, Len(sText) - iEndPos + 1)
        Else
            NumReplace = sText
        End If

    End Function

    'Example: NumFilter("Mark3371") returns 3371
    Function NumFilter(ByVal sText As String) As Double
        Dim i As Integer, iStartPos As Integer, iEndPos As Integer

        NumFilter = 0

        iStartPos = Len(sText) + 1
        iEndPos = iStartPos
        For i = 1 To Len(sText)
            If IsNumeric(Left(Right(sText, Len(sText) - i + 1), 1)) Then
                iStartPos = i
                Exit For
            End If
        Next i
        For i = iStartPos + 1 To Len(sText)
            If Not IsNumeric(Left(Right(sText, Len(sText) - i + 1), 1)) Then
                iEndPos = i
                Exit For
            End If
        Next i
        ' Only the first run is read, so "A12B34" gives 12. Text with no digits, or a run CDbl
        ' rejects, leaves the result at 0.
        If iStartPos < iEndPos Then
            Try
                NumFilter = CDbl(Left(Right(sText, Len(sText) - iStartPos + 1), iEndPos - iStartPos))
            Catch ex As Exception
            End Try
        End If
    End Function

    Function FilterName(ByVal sPath As String) As String
        '//////////////////////////////////////////////////
        'Example: get "1525.mdb" from "C:\windows\1525.mdb"
        '//////////////////////////////////////////////////

        Dim i As Integer, iBPos As Integer

        iBPos = 0
        ' Only "\" counts as a separator, and the last one wins. Without one, the whole path is
        ' returned.
        For i = 1 To Len(sPath)
            If Right(Left(sPath, i), 1) = "\" Then
                iBPos = i
            End If
        Next i
        If iBPos > 0 Then
            FilterName = Right(sPath, Len(sPath) - iBPos)
        Else
            FilterName = sPath
        End If
    End Function

    Function FilterExt(ByVal sPath As String) As String
        '//////////////////////////////////////////////////
        'Example: get "mdb" from "C:\windows\1525.mdb"
        '//////////////////////////////////////////////////

        Dim i As Integer, iBPos As Integer

        iBPos = 0
        ' The last "." wins. With no dot, the file name part is returned instead, so
        ' "C:\data\report" gives "report".
        For i = 1 To Len(sPath)
            If Right(Left(sPath, i), 1) = "." Then
                iBPos = i
            End If
        Next i
        If iBPos > 0 Then
            FilterExt = Right(sPath, Len(sPath) - iBPos)
        Else
            FilterExt = FilterName(sPath)
        End If
    End Function

    Sub RestoreCursor()
        Application.UseWaitCursor = False
    End Sub
    ''' <summary>
    ''' SetWaitCursor and RestoreCursor set one application-wide flag, so calls do not nest: one
    ''' RestoreCursor ends any number of SetWaitCursor calls.
    ''' </summary>
    Sub SetWaitCursor()
        Application.UseWaitCursor = True
    End Sub

    ''' <summary>
    ''' iField is 1-based. A blank string has 0 fields, so any request returns "". One quote is
    ''' stripped from each end and the result is then trimmed. Delimiters inside quotes still split
    ''' fields. Example: (2, "x;""12"";y", ";") finds ";" at 2 and 7 and returns "12".
    ''' </summary>
    Function GetField(ByVal iField As Integer, _
                            ByVal sStr As String, _
                            ByVal cDelimeter As Char) As String

        Dim i As Integer, iBPos As Integer, iEPos As Integer, iTotalNum As Integer
        Dim sResult As String
        Dim bFind As Boolean

        sResult = ""
        iTotalNum = NumOfFields(sStr, cDelimeter)
        GetField = ""
        If iField > iTotalNum Then
            Exit Function
        End If

        If iField = 1 Then
            iBPos = InStr(1, sStr, CStr(cDelimeter))
            If iTotalNum = 1 Then
                sResult = sStr
            Else
                sResult = Left(sStr, iBPos - 1)
            End If
        Else
            iBPos = 1
            bFind = False
            For i = 1 To Len(sStr)
                If Right(Left(sStr, i), 1) = CStr(cDelimeter) Then
                    iBPos = iBPos + 1
                    ' iBPos counts fields seen so far, so a zero or negative iField never matches
                    ' and ends at the message box with "".
                    If iField = iBPos Then
                        If iBPos = iTotalNum Then
                            sResult = Right(sStr, Len(sStr) - i)
                        Else
                            iEPos = InStr(i + 1, sStr, CStr(cDelimeter))
                            sResult = Left(Right(sStr, Len(sStr) - i), iEPos - i - 1)
                        End If
                        bFind = True
                        Exit For
                    End If
                End If
            Next i
            If Not bFind Then
                MsgBox("Cannot find " + CStr(iField) + "'th field from " + sStr)
                Exit Function
            End If
        End If

        If Left(sResult, 1) = """" Then sResult = Right(sResult, Len(sResult) - 1)
        If Right(sResult, 1) = """" Then sResult = Left(sResult, Len(sResult) - 1)

        GetField = Trim(sResult)

    End Function

    ''' <summary>
    ''' The count is delimiters plus one, unless the string is blank, which gives 0. Example: "a,,b"
    ''' has 3 fields and "a," has 2, the last one empty.
    ''' </summary>
    Function NumOfFields(ByVal sStr As String, _
                ByVal cDelimeter As Char) As Integer
        Dim i As Integer, iTotalNum As Integer

        If Len(Trim(sStr)) = 0 Then
            NumOfFields = 0 ' all output data are skipped
        Else
            iTotalNum = 1 'for column_ID = i
            For i = 1 To Len(sStr)
                If Right(Left(sStr, i), 1) = CStr(cDelimeter) Then
                    iTotalNum = iTotalNum + 1
                End If
            Next i
            NumOfFields = iTotalNum
        End If
    End Function

   
End Module
End Namespace
