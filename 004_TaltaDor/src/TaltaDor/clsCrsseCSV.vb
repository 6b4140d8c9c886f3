Namespace TaltaDor
''' <summary>
''' Plain holder of four positions; no range is checked here.
''' </summary>
Class clsCrsseCSV
    Friend ChipRow As Integer 'X
    Friend ChipColumn As Integer 'Y
    Friend ModuleRow As Integer 'R
    Friend ModuleColumn As Integer 'C
End Class
End Namespace
