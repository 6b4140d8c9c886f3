' Builds locale-aware text fragments for Excel formulas: the decimal and argument-list separators,
' quote literals, numbers rendered as text, and a unit-conversion multiplier. The separators are
' read from the current culture when the object is built and can be overridden through their
' properties. Both Num overloads emit the stored decimal separator, and UnitConvert uses Num to
' format its factor.
Imports Excel = Microsoft.Office.Interop.Excel

Namespace TaltaDor
Public Class GlobalSupport

    Private Const ModNum As Integer = 53

    Private sDecimal As String
    Private sDelim As String

    ''' <summary>
    ''' The culture is read only here, so later culture changes are not picked up unless the
    ''' property setters are used.
    ''' </summary>
    Public Sub New()
        sDecimal = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
        sDelim = System.Globalization.CultureInfo.CurrentCulture.TextInfo.ListSeparator
    End Sub

    Default Public ReadOnly Property xlKey(ByVal iKey As Integer) As String
        Get
            xlKey = ThisWorkbook.KITSSpellings(iKey)
        End Get
    End Property

    Public Property xlDecimal() As String
        Get
            xlDecimal = sDecimal
        End Get
        Set(value As String)
            sDecimal = value
        End Set
    End Property

    Public Property xlArgDelim() As String
        Get
            xlArgDelim = sDelim
        End Get
        Set(value As String)
            sDelim = value
        End Set
    End Property

    ''' <summary>
    ''' Two double-quote characters, which is an empty string literal inside formula text.
    ''' </summary>
    Public ReadOnly Property xlEmpty() As String
        Get
            xlEmpty = Chr(34) & Chr(34)
        End Get
    End Property

    Public ReadOnly Property xlQuot() As String
        Get
            xlQuot = Chr(34)
        End Get
    End Property

    ''' <summary>
    ''' Only the minus sign and the first non-digit separator are handled; the digits themselves are
    ''' left unchanged.
    ''' </summary>
    Public ReadOnly Property Num(ByVal dValue As Double) As String
        '*****************************************************************************************
        '*****************************************************************************************
        ' Returns the number as text with the local decimal separator
        ' incoming Value < 0, returns -n.nn
        ' incoming Value > 0 returns n or n.nn
        ' MODIFIED 2004.05.104 for version 4.6 to remove all commas
        '*****************************************************************************************
        '*****************************************************************************************
        Get
            Dim iHold As Integer
            Dim sNum As String
            Dim sHold, sHold1 As String
            Dim iPosition As Integer = 0


            iHold = 0
            sNum = ""
            sHold1 = CStr(dValue)
            ' The sign is removed first so the scan below sees digits only; it is put back in
            ' front of the result.
            If Left(sHold1, 1) = "-" Then
                sHold1 = Right(sHold1, Len(sHold1) - 1)
                sHold = "-"
            Else
                sHold = ""
            End If
            ' The loop stops one character before the end, so the last character is never treated
            ' as a separator. For -3.5 under a "." culture, "3.5" is scanned, "." is found at
            ' position 2, and the result is "-3" & sDecimal & "5".
            For iHold = 1 To Len(sHold1) - 1
                If Not IsNumeric(Right(Left(sHold1, iHold), 1)) Then
                    sNum = sHold & Left(sHold1, iHold - 1) & sDecimal & Right(sHold1, Len(sHold1) - iHold)
                    Exit For
                End If
            Next iHold
            ' No separator was found, as with CStr(12) = "12", so the text is returned unchanged.
            If sNum = "" Then
                sNum = sHold & sHold1 ' Value is an integer
            End If
            Num = sNum
        End Get
    End Property

    Public ReadOnly Property Num(ByVal dValue As Double, ByVal iPrecision As Integer) As String
        Get
            Dim p As Integer
            Dim sNum As String = ""
            Dim sFmt As String

            ' CInt rounds halves to even, so Num(2.5, 0) gives "2" and Num(3.5, 0) gives "4".
            If iPrecision <= 0 Then
                sFmt = CStr(CInt(dValue))
            Else
                For p = 0 To iPrecision - 1
                    sNum = sNum & "0"
                Next p
                ' Builds a mask such as "0.00", so Num(3.14159, 2) gives "3.14" with the configured
                ' separator.
                sFmt = Replace(Format(dValue, "0." & sNum), System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator, sDecimal)
            End If
            Num = sFmt
        End Get
    End Property

    ''' <summary>
    ''' Returns either an empty suffix or "*" followed by a factor, chosen by the cable length-unit
    ''' flag and Excel's metric setting. For example, with the flag False and a non-metric setting,
    ''' it gives "*0" &amp; sDecimal &amp; "000305".
    ''' </summary>
    Public Function UnitConvert() As String
        Dim retStr As String
        If ThisWorkbook.m_CableDetails.KLengthUnit = True Then
            If General.KitsApplication.International(Excel.XlApplicationInternational.xlMetric) = True Then
                retStr = "" 'ce_to_m=1
            Else
                retStr = "*" + Num(1.60934) ' ce_to_m=1.60934
            End If
        Else
            If General.KitsApplication.International(Excel.XlApplicationInternational.xlMetric) = True Then
                retStr = "*" + Num(0.001) ' ce_to_m=0.001
            Else
                retStr = "*" + Num(0.000305) ' ce_to_m=0.000305
            End If
        End If
        Return retStr
    End Function

End Class
End Namespace
