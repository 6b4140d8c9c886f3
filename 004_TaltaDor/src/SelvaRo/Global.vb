' Declares integer-coded enumerations that pick worksheet cell groups and data-saving scopes, and
' a structure of Excel ranges for pass/fail parameters.
Option Strict Off
Option Explicit On 

Namespace SelvaRo
''' <summary>
''' Codes start at 1, so a zero-valued, default LDCell matches no member.
''' </summary>
Public Enum LDCell As Integer
    ReferenceA = 1
    ReferenceB = 2
    PowerA = 3
    PowerB = 4
    ReturnLossA = 5
    ReturnLossB = 6
    LocationPara = 7
    TestPara = 8
    PassFailPara1 = 9
    PassFailPara2 = 10
End Enum


'Command for Saving Data
Public Enum LDcmd As Integer
    AllData = 1
    ProjData = 2
    TestData = 3
    AtoBData = 4
    BtoAData = 5
End Enum

''' <summary>
''' PassFailPara1 and PassFailPara2 are 1 and 2 here but 9 and 10 in LDCell, so the two enums' codes
''' aren't interchangeable.
''' </summary>
Public Enum LTCell As Integer
    PassFailPara1 = 1
    PassFailPara2 = 2
    JobDetailCell = 3
    TestDataCell = 4
End Enum

''' <summary>
''' Each field is an Excel Range reference that stays Nothing until assigned.
''' </summary>
Public Structure PassFailParaData
    Dim Area As Microsoft.Office.Interop.Excel.Range
    Dim Wavelength As Microsoft.Office.Interop.Excel.Range
    Dim FiberAttenuation As Microsoft.Office.Interop.Excel.Range
    Dim SpliceLoss As Microsoft.Office.Interop.Excel.Range
    Dim ConnectorLoss As Microsoft.Office.Interop.Excel.Range
    Dim ConnectorLossOther As Microsoft.Office.Interop.Excel.Range
    Dim DeviceLoss As Microsoft.Office.Interop.Excel.Range
    Dim Uncertainty As Microsoft.Office.Interop.Excel.Range
    Dim LimitFormula As Microsoft.Office.Interop.Excel.Range
    Dim MaxLossFormula As Microsoft.Office.Interop.Excel.Range
    Dim ORLFormula As Microsoft.Office.Interop.Excel.Range
End Structure

End Namespace
