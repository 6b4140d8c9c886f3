' Holds a set of Friend settings fields with no logic of its own, which code in the same assembly
' reads and sets directly.
Namespace TaltaDor
Class cWaffleData
    Friend UserNotCanceled As Boolean
    Friend VerticalModuleOrderDirection As Integer
    Friend VerticalModuleOrderStart As Integer
    Friend HorizontalModuleOrderDirection As Integer
    Friend HorizontalModuleOrderStart As Integer
    Friend MapToSpreadSheet As Boolean
    Friend CurrentMarkup As Integer
End Class
End Namespace 'TaltaDor
