' Names three CSV formats as integer codes starting at one.
Option Strict On

Namespace LorraTra
    Public Enum CsvType As Integer
        ''' <summary>
        ''' Zero has no name, so a default CsvType matches no member.
        ''' </summary>
        KITS2X00 = 1
        KITS414 = 2
        KITSNBN = 3
    End Enum
End Namespace
