Imports Microsoft.Office.Interop

Namespace TaltaDor
''' <summary>
''' Values start at 1; an uninitialised LTCell holds 0, None.
''' </summary>
Public Enum LTCell
    None = 0
    PassFailPara1 = 1
    PassFailPara2 = 2
    JobDetailCell = 3
    TestDataCell = 4
End Enum

Public Enum LDcmd
    AllData = 1
    ProjData = 2
    TestData = 3
    AtoBData = 4
    BtoAData = 5
End Enum

Public Enum LDCell
    None = 0
    NotLDParaCell = None
    ReferenceA = 1
    ReferenceB = 2
    PowerA = 3
    PowerB = 4
    ReturnLossA = 5
    ReturnLossB = 6
    LocationPara = 7
    TestPara = 8
    ''' <summary>
    ''' Same names as in LTCell but different values; cast between the two enums only by name.
    ''' </summary>
    PassFailPara1 = 9
    PassFailPara2 = 10
    FibreLength = 11
    NumSplices = 12
    NumConnectors = 13
End Enum

''' <summary>
''' PassFailFormula codes: 0 standard, 1 customer specification, 2 simple limit.
''' </summary>
Public Enum LimitType
    LimitStandard = 0
    LimitCustomer = 1
    LimitSimple = 2
End Enum

''' <summary>
''' A formula that depends on the test direction, set apart from the codes of LimitType.
''' </summary>
Public Enum PassFailFormulaType
    pfBiDirectionDependent = 3
End Enum

''' <summary>
''' The ends of the link as the settings number them (ConnectedMeter, RefLocation): A is 1, B is 2.
''' </summary>
Public Enum MeterLocation
    MeterA = 1
    MeterB = 2
End Enum

Public Enum TerminalLocation
    trmA = 1
    trmB = 2
End Enum

Public Enum TerminalType
    TerminalA = 1
    TerminalB = 2
End Enum

''' <summary>
''' File formats of SaveReport.
''' </summary>
Public Enum IOFormat
    RLG = 1
End Enum

''' <summary>
''' Copying this structure copies the Range references, not the worksheet cells.
''' </summary>
Public Structure PassFailParaData
    Public Area As Excel.Range
    Public Wavelength As Excel.Range
    Public FiberAttenuation As Excel.Range
    Public SpliceLoss As Excel.Range
    Public ConnectorLoss As Excel.Range
    Public ConnectorLossOther As Excel.Range
    Public DeviceLoss As Excel.Range
    Public Uncertainty As Excel.Range
    Public LimitFormula As Excel.Range
    Public MaxLossFormula As Excel.Range
    Public ORLFormula As Excel.Range
End Structure

End Namespace
