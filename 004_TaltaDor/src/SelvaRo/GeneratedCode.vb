' Holds Excel range references for a live data test worksheet, covering job detail cells and one
' wrapper per measurement and summary column, along with helpers that write values into cells and
' translate loss test types to and from localised text. The constructor stores the worksheet and
' resource manager and creates each column wrapper with no range yet, so colouring a wrapper has
' no effect until its Range is set. The fill helpers skip empty input and, unless overwrite is
' requested, write only into blank cells. Errors inside the helpers and the constructor go to the
' shared error messenger instead of propagating.
Option Strict Off
Option Explicit On
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel

Namespace SelvaRo
Partial Public Class LiveDatacells
    'Live data expected values, pass fail results and deltas

    Dim ColorSemiAutoInput As Excel.XlColorIndex
    Dim m_LDSheet As Excel.Worksheet 'Live data test sheet.
    Dim m_LDctlToolbar As Resources.ResourceManager  'Localised text.
    Dim JobDetailCells As General.JobDetailCellData
    Dim FibreCount As Excel.Range
    Dim FibreType As Excel.Range
    Dim ConnectorTypeA As Excel.Range
    Dim ConnectorTypeB As Excel.Range
    ''' <summary>
    ''' VB array bounds are inclusive, so this holds five entries at indices 0 to 4.
    ''' </summary>
    Dim PassFailParas(4) As PassFailParaData
    Dim MinMaxWavelen As LiveDataDataColumn
    Dim MinLoss As LiveDataDataColumn
    Dim AveLoss As LiveDataDataColumn
    Dim MaxLoss As LiveDataDataColumn
    Dim MinORL As LiveDataDataColumn
    Dim AveORL As LiveDataDataColumn
    Dim MaxORL As LiveDataDataColumn
    Dim FibreIndex1 As LiveDataDataColumn
    Dim FibreIndex2 As LiveDataDataColumn
    Dim TestWavelength As LiveDataDataColumn
    Dim ReferenceA As LiveDataDataColumn
    Dim PowerB As LiveDataDataColumn
    Dim LinkLossAtoB As LiveDataDataColumn
    Dim ReferenceB As LiveDataDataColumn
    Dim PowerA As LiveDataDataColumn
    Dim LinkLossBtoA As LiveDataDataColumn
    Dim LinkLossAverage As LiveDataDataColumn
    Dim ILMargin As LiveDataDataColumn
    Dim ReturnLossA As LiveDataDataColumn
    Dim ReturnLossB As LiveDataDataColumn
    Dim ORLMargin As LiveDataDataColumn
    Dim PassFailTest As LiveDataDataColumn
    Dim TestTime As LiveDataDataColumn
    ''' <summary>
    ''' Seven flags, indices 0 to 6.
    ''' </summary>
    Dim TestColumn(6) As Boolean

    ''' <summary>
    ''' A zero value is treated as "nothing to write", so a reading of exactly 0 never reaches the
    ''' cell, even with overwrite on. Failures are reported with code 56 and are not rethrown.
    ''' </summary>
    Private Sub FillOrOverwriteValue(ByVal objRange As Excel.Range, ByVal dblVal As Double, ByVal bOverwrite As Boolean)
        'So, if overwrite is on, just write the value.
        'But if overwrite is off, only write the value if the cell is blank.
        'This provides an option to the operator to store a response for the next operation.
        Try
            If dblVal = 0 Then Exit Sub
            If bOverwrite Then
                objRange.Value = dblVal
            Else
                ' The blank check is what keeps a value the operator typed earlier, e.g. an
                ' existing 3.5 stays when 2.1 arrives with overwrite off.
                If General.IsBlank(objRange) Then
                    objRange.Value = dblVal
                End If
            End If
        Catch eR As Exception
            Call LorraTra.General.GerrorMessenger(ModNum, 56, eR.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Does the same job as FillOrOverwriteValue for text, where an empty string means "nothing to
    ''' write". Failures are reported with code 57.
    ''' </summary>
    Private Sub FillOrOverwriteValueStr(ByVal objRange As Excel.Range, ByVal strVal As String, ByVal bOverwrite As Boolean)
        'So, if overwrite is on, just write the value.
        'But if overwrite is off, only write the value if the cell is blank.
        'This provides an option to the operator to store a response for the next operation.
        Try
            If strVal = "" Then Exit Sub
            If bOverwrite Then
                objRange.Value = strVal
            Else
                ' Here a cell counts as empty only when its value is Nothing, unlike the numeric
                ' version, which uses General.IsBlank.
                If CObj(objRange.Value) Is Nothing Then
                    objRange.Value = strVal
                End If
            End If
        Catch eR As Exception
            Call LorraTra.General.GerrorMessenger(ModNum, 57, eR.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Channel link and modal link each get their own resource string, and every other test type
    ''' shares the third string.
    ''' </summary>
    Function ChanLinkText(ByVal enuTest As LorraTra.LossTestType) As String
        'Translate test type to string.
        If enuTest = LorraTra.LossTestType.ChanLink Then
            ChanLinkText = m_LDctlToolbar.GetString("LiveDataMsg20.Text")
        ElseIf enuTest = LorraTra.LossTestType.ModalLink Then
            ChanLinkText = m_LDctlToolbar.GetString("LiveDataMsg19.Text")
        Else
            ChanLinkText = m_LDctlToolbar.GetString("LiveDataMsg21.Text")
        End If
    End Function

    ''' <summary>
    ''' Compares against the same two resource keys that ChanLinkText uses, so those two texts map
    ''' back to their test types. Any other text, including the third string or an unrecognised
    ''' entry, becomes CFP.
    ''' </summary>
    Function ChanLinkEnum(ByVal sText As String) As LorraTra.LossTestType
        'Translate string to test type.
        If (sText = m_LDctlToolbar.GetString("LiveDataMsg19.Text")) Then
            ChanLinkEnum = LorraTra.LossTestType.ModalLink
        ElseIf (sText = m_LDctlToolbar.GetString("LiveDataMsg20.Text")) Then
            ChanLinkEnum = LorraTra.LossTestType.ChanLink
        Else
            ChanLinkEnum = LorraTra.LossTestType.CFP
        End If
    End Function

    Private Function GetRemoteSN() As String
        Dim lngSN As Int64
        lngSN = CType(ThisWorkbook.m_tester.netMeter, WELRAVIO.welraVio).LT_GetRemoteSerialNumber
        ' Only 1 through 65534 count as a serial number, e.g. 1234 gives "1234", while 0,
        ' negatives or 65535 give an empty string. Option Strict Off lets the number be returned
        ' as text.
        If (lngSN > 0) And (lngSN < 65535) Then
            GetRemoteSN = lngSN
        Else
            GetRemoteSN = ""
        End If
    End Function

    ''' <summary>
    ''' JobDetailCells and the four fibre and connector ranges must already be assigned, because the
    ''' constructor does not set them and a Nothing range would fail here.
    ''' </summary>
    Public Sub SemiAutoInputColor()
        JobDetailCells.TerminalA.TerminalName.Interior.ColorIndex = ColorSemiAutoInput
        JobDetailCells.TerminalB.TerminalName.Interior.ColorIndex = ColorSemiAutoInput
        FibreCount.Interior.ColorIndex = ColorSemiAutoInput
        FibreType.Interior.ColorIndex = ColorSemiAutoInput
        ConnectorTypeA.Interior.ColorIndex = ColorSemiAutoInput
        ConnectorTypeB.Interior.ColorIndex = ColorSemiAutoInput
    End Sub

    ''' <summary>
    ''' Only the column wrapper objects are created, and each one's Range stays Nothing until it is
    ''' set through its Range property.
    ''' </summary>
    Public Sub New(ByVal ws As Excel.Worksheet, ByVal ctlToolbar As Resources.ResourceManager)
        Try
            m_LDSheet = ws
            m_LDctlToolbar = ctlToolbar
            'Fibre samples measured.
            FibreIndex1 = New LiveDataDataColumn
            FibreIndex2 = New LiveDataDataColumn
            TestWavelength = New LiveDataDataColumn
            'IL: Reference Power
            ReferenceA = New LiveDataDataColumn
            PowerA = New LiveDataDataColumn
            LinkLossAtoB = New LiveDataDataColumn
            ReferenceB = New LiveDataDataColumn
            PowerB = New LiveDataDataColumn
            LinkLossBtoA = New LiveDataDataColumn
            LinkLossAverage = New LiveDataDataColumn
            ILMargin = New LiveDataDataColumn
            'ORL
            ReturnLossA = New LiveDataDataColumn
            ReturnLossB = New LiveDataDataColumn
            ORLMargin = New LiveDataDataColumn
            PassFailTest = New LiveDataDataColumn
            'Detail
            TestTime = New LiveDataDataColumn
            'Summary
            MinMaxWavelen = New LiveDataDataColumn
            MinLoss = New LiveDataDataColumn
            AveLoss = New LiveDataDataColumn
            MaxLoss = New LiveDataDataColumn
            MinORL = New LiveDataDataColumn
            AveORL = New LiveDataDataColumn
            MaxORL = New LiveDataDataColumn
        Catch eR As Exception
            Call LorraTra.General.GerrorMessenger(ModNum, ModNum, eR.Message)
        End Try
    End Sub
End Class

''' <summary>
''' Wraps one worksheet column range so that callers can colour it without checking first whether
''' the range exists.
''' </summary>
Public Class LiveDataDataColumn
    Const ModNum As Integer = 59
    Private m_Range As Excel.Range

    Public Property Range() As Excel.Range
        Get
            Range = CType(m_Range, Excel.Range)
        End Get
        Set(ByVal value As Excel.Range)
            m_Range = value
        End Set
    End Property
    ''' <summary>
    ''' The property is write-only, and a colour set on a wrapper with no range is silently ignored.
    ''' </summary>
    Public WriteOnly Property ColorIndex() As Excel.XlColorIndex
        Set(ByVal Value As Excel.XlColorIndex)
            If Range Is Nothing = False Then
                Range.Interior.ColorIndex = Value
            End If
        End Set
    End Property
End Class
End Namespace
