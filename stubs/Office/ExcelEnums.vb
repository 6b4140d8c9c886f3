' Stands in for Excel's enumerations and constants (Microsoft.Office.Interop.Excel), the ones the add-in names.
Namespace Microsoft.Office.Interop.Excel
    Public Enum Constants
        xlAutomatic = -4105
        xlColor1 = 7
        xlColor3 = 9
        xlRight = -4152
        xlLeft = -4131
        xlCenter = -4108
        xlNone = -4142
        xlSolid = 1
    End Enum
    Public Enum XlBordersIndex
        xlDiagonalDown = 5
        xlDiagonalUp = 6
        xlEdgeLeft = 7
        xlEdgeTop = 8
        xlEdgeBottom = 9
        xlEdgeRight = 10
        xlInsideVertical = 11
        xlInsideHorizontal = 12
    End Enum
    Public Enum XlLineStyle
        xlContinuous = 1
        xlDash = -4115
        xlDot = -4118
        xlDouble = -4119
        xlLineStyleNone = -4142
    End Enum
    Public Enum XlBorderWeight
        xlHairline = 1
        xlThin = 2
        xlMedium = -4138
        xlThick = 4
    End Enum
    Public Enum XlColorIndex
        xlColorIndexAutomatic = -4105
        xlColorIndexNone = -4142
    End Enum
    Public Enum XlSheetVisibility
        xlSheetVisible = -1
        xlSheetHidden = 0
        xlSheetVeryHidden = 2
    End Enum
    Public Enum XlApplicationInternational
        xlDecimalSeparator = 3
        xlThousandsSeparator = 4
        xlListSeparator = 5
        xlMetric = 35
        xlMetricSystemCode = 35
    End Enum
    Public Enum XlPasteType
        xlPasteAll = -4104
        xlPasteFormulas = -4123
        xlPasteValues = -4163
        xlPasteFormats = -4122
    End Enum
    ''' <summary>
    ''' Excel's enumeration also has add, subtract, multiply and divide operations; only the none
    ''' value is defined here.
    ''' </summary>
    Public Enum XlPasteSpecialOperation
        xlPasteSpecialOperationNone = -4142
    End Enum
    Public Enum XlDeleteShiftDirection
        xlShiftToLeft = -4159
        xlShiftUp = -4162
    End Enum
    Public Enum XlInsertShiftDirection
        xlShiftDown = -4121
        xlShiftToRight = -4161
    End Enum
    Public Enum XlAxisGroup
        xlPrimary = 1
        xlSecondary = 2
    End Enum
    Public Enum XlAxisType
        xlCategory = 1
        xlValue = 2
    End Enum
    Public Enum XlChartType
        ''' <summary>
        ''' Excel's XlChartType lists many chart types; only xlLine is defined here.
        ''' </summary>
        xlLine = 4
    End Enum
    Public Enum XlChartLocation
        xlLocationAsNewSheet = 1
        xlLocationAsObject = 2
    End Enum
    Public Enum XlRowCol
        xlRows = 1
        xlColumns = 2
    End Enum
    Public Enum XlTickLabelPosition
        xlTickLabelPositionHigh = -4127
        xlTickLabelPositionLow = -4134
        xlTickLabelPositionNextToAxis = 4
        xlTickLabelPositionNone = -4142
    End Enum
    Public Enum XlVAlign
        xlVAlignBottom = -4107
        xlVAlignCenter = -4108
        xlVAlignTop = -4160
    End Enum
    Public Enum XlCutCopyMode
        xlCopy = 1
        xlCut = 2
    End Enum
End Namespace
