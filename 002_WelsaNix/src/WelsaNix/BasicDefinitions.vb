' Declares the shared data shapes for loss-test settings, downloads, autotest results, standards,
' pass/fail limits, cable details and spreadsheet layouts, plus a name/value store kept in one
' string. Most types are plain field holders. Arrays created as New X(4) have five elements,
' indices 0 to 4. EnvString keeps every pair in EnvironStack as "name=value;" and escapes
' backslash, equals and semicolon inside values, so the first ";" after a name always ends its
' pair. GetEnvString and SetEnvString both rely on FindNameValueLen to measure a pair.
' LossTestingSettings' constructor fills in its pass/fail structure, whose array field would
' otherwise be Nothing.
Imports System.Resources

Namespace WelsaNix
Public Class TestSetupSettings
    ''' <summary>
    ''' The VB bound 4 is the upper index, not the count, so this array holds five slots (0 to 4),
    ''' as do the other New ...(4) arrays in this file.
    ''' </summary>
    Public Wavelength As Integer() = New Integer(4) {}
End Class

Public Class DownloadSettings
    ''' <summary>
    ''' All three arrays in this class have five elements, indices 0 to 4.
    ''' </summary>
    Public Wavelength As Double() = New Double(4) {}
    Public Download As Boolean() = New Boolean(4) {}
    Public Sheetload As Integer() = New Integer(4) {}
End Class

Public Class ReferenceSetupSettings
    Public Wavelength As Integer() = New Integer(4) {}
    Public Reading As Double() = New Double(4) {}
End Class

Public Class AutotestReceiveData
    ''' <summary>
    ''' Because AutotestRecord is a structure, all five elements exist at once with zeroed fields
    ''' and False for FreshRead, so no New is needed per element.
    ''' </summary>
    Public atD As AutotestRecord() = New AutotestRecord(4) {}
    Public RemoteSerial As Int64
    Structure AutotestRecord
        Public PowerReading As Double
        Public SourcePower As Double
        Public LocalRef As Double
        Public ReturnLoss As Double
        Public RemotePowerReading As Double
        Public RemoteReturnLoss As Double
        Public RemoteRef As Double
        Public FreshRead As Boolean   'This is used when the measured is less then -20 as anything can come out at this 
    End Structure
End Class

''' <summary>
''' Values count up from OtherTest = 0, which is also what an unassigned LossTestType field holds.
''' </summary>
Public Enum LossTestType
    OtherTest
    LinkTest
    ChannelTest
    ' The add-in's names: LinkLoss and Channel are the link and channel tests; the others are
    ' further test modes, and the modes a report's channel/link field records.
    LinkLoss = LinkTest
    Channel = ChannelTest
    ''' <summary>
    ''' Numbering resumes from the value before it, Channel = 2. So CHErrTest is 3, AddXtalk 4,
    ''' ChanLinkFieldTxMode 5, ChanLinkFieldRxMode 6 and LifeDataPwrRefMeasurement 7.
    ''' </summary>
    CHErrTest
    AddXtalk
    ChanLinkFieldTxMode
    ChanLinkFieldRxMode
    LifeDataPwrRefMeasurement
End Enum

Public Structure LTStandards
    Dim Num As Integer
    Dim StandardName As String
    Dim IssueNo As String
    Dim AvePassFailIL As Boolean
    Dim AllowedRefConfig As String
    Dim ReferenceLoss As String
    Dim ConnectorLoss1 As Double
    Dim ConnectorLossOther As Double
    Dim SpliceLoss As Double
    Dim DeviceLoss As Double
    Dim ORLLoss As Double
    Dim Uncertainty As String
    Dim MaxLength As Double
    Dim PropagationDelay As Double
    ''' <summary>
    ''' In a new LTStandards this array is Nothing, so it must be allocated before any element is
    ''' read or set.
    ''' </summary>
    Dim WavelengLoss As WavelengthLossData()
End Structure

Public Structure WavelengthLossData
    Dim Wavelength As Integer
    Dim LossPerKm As Double
    Dim MaxLoss As Double
End Structure


Public Class LossTestingSettings
    Public TestDirections As Integer
    Public RefLocation As Integer
    Public ConnectedMeter As Integer
    ''' <summary>
    ''' TerminalA and TerminalB are structures, so copying one into a local variable and editing
    ''' that copy leaves these settings unchanged.
    ''' </summary>
    Public TerminalA As TerminalSettingData
    Public TerminalB As TerminalSettingData
    Public NumCharDisplay As Integer
    Public UseLossReading As Boolean
    Public UseReference As Boolean
    Public UseORLReading As Boolean
    Public EnableRemoteHold As Boolean
    Public KeepSourceOn As Boolean
    Public Wavelength As Integer() = New Integer(4) {}
    ''' <summary>
    ''' PassFail is a field, not a property, so its members can be assigned in place, as the
    ''' constructor does.
    ''' </summary>
    Public PassFail As PassFailSettingData
    Public NumOfWavelength As Integer

    ''' <summary>
    ''' The structure field WL starts as Nothing, so the constructor allocates five entries to match
    ''' the other per-slot arrays. iStandardIndex and PassFailFormula get -1 instead of the zero
    ''' default, a value no zero-based index takes.
    ''' </summary>
    Public Sub New()
        PassFail.WL = New PassFailSettingWLData(4) {}
        PassFail.iStandardIndex = -1
        PassFail.PassFailFormula = -1
        PassFail.ChanLinkTest = LossTestType.OtherTest
    End Sub
End Class

Public Structure PreferenceSettings
    Dim SerialPort As Short
    Dim ShowProjectSection As Boolean
    Dim ShowCableDetails As Boolean
    Dim ShowFormulaSection As Boolean
    Dim ShowSummarySection As Boolean
    Dim ProtectManualEntry As Boolean
    Dim ManualEntryPassword As String
    Dim ShowBottomLogArea As Boolean
    Dim AutotestWait As Integer
End Structure

Public Structure TerminalSettingData
    Dim TerminalName As String
    Dim SourceSN As String
    Dim MeterSN As String
End Structure

''' <summary>
''' WL is Nothing in a bare PassFailSettingData. Only a PassFail created through
''' LossTestingSettings.New gets its five entries.
''' </summary>
Public Structure PassFailSettingData
    Dim PassFailFormula As Integer
    Dim iStandardIndex As Integer
    Dim ChanLinkTest As LossTestType
    Dim AvePassFailIL As Boolean
    Dim WavelengthsChanged As Boolean
    Dim FormulaChanged As Boolean
    Dim StandardChanged As Boolean
    Dim SL As Double
    Dim CT As Double
    Dim CL As Double
    Dim DL As Double
    Dim UA As Double
    Dim WL() As PassFailSettingWLData
End Structure


''' <summary>
''' This is the element type of PassFailSettingData.WL.
''' </summary>
Public Structure PassFailSettingWLData
    Dim FA As Double
    Dim ML As Double
    Dim OL As Double
    Dim SimpleLimit As Double
    Dim SimpleLimitR As Double
End Structure

''' <summary>
''' Holds any number of pairs in the single string EnvironStack, for example "Baud=9600;Port=COM1;".
''' Both lookup and update search that string directly, so a hand-edited EnvironStack must keep the
''' "name=value;" form.
''' </summary>
Public Class EnvString
    Public EnvironStack As String

    ''' <summary>
    ''' Returns False and leaves Value untouched when Name contains "\", "=" or ";", or when no pair
    ''' matches. The name is trimmed and matched without regard to case, so " port " finds
    ''' "Port=COM1".
    ''' </summary>
    Public Function GetEnvString(ByVal Name As String, ByRef Value As String) As Boolean

        Dim iPos As Integer
        Dim sName As String
        Dim sTmp As String

        GetEnvString = False
        If InStr(Name, "\") > 0 Or _
            InStr(Name, "=") > 0 Or _
            InStr(Name, ";") > 0 Then
            Exit Function
        End If

        sName = Trim(Name) + "="
        ' The ";" put in front of both strings makes the match start at a pair boundary, so
        ' ";Port=" cannot hit inside "XPort=". The same shift on both sides makes iPos the 1-based
        ' position of the name in EnvironStack itself. Example: "A=1;Port=COM1;" gives iPos 5.
        iPos = InStr(";" + EnvironStack, ";" + sName, CompareMethod.Text)

        If iPos > 0 Then
            ' Traced with iPos 5 on "A=1;Port=COM1;": the tail is "Port=COM1;". FindNameValueLen
            ' returns 9, giving "Port=COM1". Dropping the 5 characters of "Port=" leaves "COM1",
            ' which is then unescaped.
            sTmp = Right(EnvironStack, Len(EnvironStack) - iPos + 1)
            sTmp = Left(sTmp, FindNameValueLen(sTmp))
            sTmp = Right(sTmp, Len(sTmp) - Len(sName))
            Value = RecoverSpecialChars(sTmp)
            GetEnvString = True
        End If

    End Function

    ''' <summary>
    ''' Returns False for a name containing "\", "=" or ";". Otherwise it appends a new pair or
    ''' rewrites the existing one in place, keeping the pair's position, and returns True.
    ''' </summary>
    Public Function SetEnvString(ByVal Name As String, ByVal Value As String) As Boolean

        Dim iPos As Integer, iLen As Integer
        Dim sName As String
        Dim sValue As String

        If InStr(Name, "\") > 0 Or _
            InStr(Name, "=") > 0 Or _
            InStr(Name, ";") > 0 Then
            SetEnvString = False
            Exit Function
        End If

        sName = Trim(Name) + "="
        sValue = EscapeSpecialChars(Value)

        iPos = InStr(";" + EnvironStack, ";" + sName, CompareMethod.Text)

        If iPos <= 0 Then
            EnvironStack = EnvironStack + sName + sValue + ";"
        Else
            iLen = FindNameValueLen(Right(EnvironStack, Len(EnvironStack) - iPos + 1))
            ' Keeps the text before the pair, writes the new pair, then skips the old "name=value"
            ' plus its ";" (iLen + 1 characters). Example: "A=1;Port=COM1;B=2;" (18 chars) with
            ' iPos 5 and iLen 9 keeps Right(.., 4) = "B=2;".
            EnvironStack = Left(EnvironStack, iPos - 1) + _
            sName + sValue + ";" + _
            Right(EnvironStack, Len(EnvironStack) - iPos - iLen)
        End If

        SetEnvString = True
    End Function

    ''' <summary>
    ''' Returns the length of "name=value" up to, but not including, the first ";" after the first
    ''' "=". It returns 0 when there is no "=" before the last character or no ";" after it.
    ''' Example: "Port=COM1;B=2;" gives 9.
    ''' </summary>
    Private Function FindNameValueLen(ByVal sStr As String) As Integer

        Dim i As Integer
        Dim iNameLen As Integer

        FindNameValueLen = 0
        iNameLen = 0
        For i = 1 To Len(sStr) - 1
            If Right(Left(sStr, i), 1) = "=" Then
                iNameLen = i
                Exit For
            End If
        Next i
        If iNameLen = 0 Then Exit Function

        For i = iNameLen + 1 To Len(sStr)
            If Right(Left(sStr, i), 1) = ";" Then
                FindNameValueLen = i - 1
                Exit For
            End If
        Next i

    End Function

    ''' <summary>
    ''' Backslash becomes "\\", "=" becomes "\e" and ";" becomes "\s", so "a=b;c" is stored as
    ''' "a\eb\sc". With no raw ";" left, a value cannot end its pair early.
    ''' </summary>
    Private Function EscapeSpecialChars(ByVal inStr As String) As String

        Dim outStr As String
        Dim myChar As Char
        Dim i As Integer

        outStr = ""
        For i = 1 To Len(inStr)
            myChar = Right(Left(inStr, i), 1)
            If CStr(myChar) = "\" Then
                outStr = outStr + "\\"
            ElseIf CStr(myChar) = "=" Then
                outStr = outStr + "\e"
            ElseIf CStr(myChar) = ";" Then
                outStr = outStr + "\s"
            Else
                outStr = outStr + CStr(myChar)
            End If
        Next i

        EscapeSpecialChars = outStr
    End Function

    ''' <summary>
    ''' Reverses EscapeSpecialChars: "a\eb\sc" gives back "a=b;c". bPass skips the character just
    ''' consumed as an escape code. After a backslash, any other character drops the backslash and
    ''' is copied normally on the next pass.
    ''' </summary>
    Private Function RecoverSpecialChars(ByVal inStr As String) As String

        Dim outStr As String
        Dim myChar As Char
        Dim i As Integer
        Dim bPass As Boolean

        outStr = ""
        bPass = False
        For i = 1 To Len(inStr)
            If bPass Then
                bPass = False
            Else
                myChar = Right(Left(inStr, i), 1)
                If CStr(myChar) <> "\" Then
                    outStr = outStr + CStr(myChar)
                Else
                    myChar = Right(Left(inStr, i + 1), 1)
                    If CStr(myChar) = "\" Then
                        outStr = outStr + "\"
                        bPass = True
                    ElseIf CStr(myChar) = "e" Then
                        outStr = outStr + "="
                        bPass = True
                    ElseIf CStr(myChar) = "s" Then
                        outStr = outStr + ";"
                        bPass = True
                    End If
                End If
            End If
        Next i

        RecoverSpecialChars = outStr
    End Function
End Class

''' <summary>
''' Named file types start at 1; a default 0 reads as None. The reader's, the checker's and the
''' fillers' names of one file type share its value.
''' </summary>
Public Enum CsvType
    ''' <summary>
    ''' Names with no value follow the one before them: KITS415 2, KITSCSV2X00 3, KITSCSV7000 4,
    ''' KITSNBN 5. Because values are shared, [Enum].GetName or ToString on one of them may return
    ''' any of its names, so compare values, not names.
    ''' </summary>
    None = 0
    KITS2X00 = 1
    KITS415
    KITSCSV2X00
    KITSCSV7000
    KITSNBN
    KI2X00 = KITS2X00
    SaveCsvKI2X00 = KITSCSV2X00
    ''' <summary>
    ''' SaveCsvKIMeter follows SaveCsvKI2X00 (3), so it is 4, the same as KITSCSV7000.
    ''' </summary>
    SaveCsvKIMeter
    KOA = KITS415
    ''' <summary>
    ''' PM_KI follows KOA (2), so it is 3. OldPiC, set after PiControl (2), is 3 as well, OldIron 4
    ''' and JIRpt 5.
    ''' </summary>
    PM_KI
    PiControl = KITS415
    OldPiC
    OldIron
    JIRpt
    KiTestSystem = KITS415
    ''' <summary>
    ''' KiTestMeter is 3 and KiTestSource 4, counted on from KiTestSystem (2).
    ''' </summary>
    KiTestMeter
    KiTestSource
    PowerMeter = KITS2X00
    ''' <summary>
    ''' Counted on from PowerMeter (1): Day_to_month is 2, Detail_to_detail 3, Standard_live 4 and
    ''' Day_detail 5.
    ''' </summary>
    Day_to_month
    Detail_to_detail
    Standard_live
    Day_detail
    cSummary = KITS2X00
    cRem3 = KITSCSV2X00
    ''' <summary>
    ''' cRem4 follows cRem3 (3), so it is 4.
    ''' </summary>
    cRem4
    cIndividual = KITS415
End Enum

Public Structure CableDetailSettings
    Dim FibreCount As Integer
    Dim FibreIDStart1 As String
    Dim FibreIDStart2 As String
    Dim FibreIDConsecutive As Boolean
    Dim FibreCableLength As Double
    Dim KLengthUnit As Boolean
    Dim TotalSplices As Integer
    Dim NumberOfConnectors As Integer
    Dim NumberOfDevices As Integer
    Dim FibreType As String
    Dim ConnectorTypeA As String
    Dim ConnectorTypeB As String
    Dim ReferenceCords As String
    Dim PropagationDelay As Double
    Dim iChangeFL_NS_NC As Integer 'use this variable to indicate (a) varying test length e.g. DC Resistive isotatic test 
    '(b) the fibre length will not be specified since it is pertinent to the specific test  
    Dim bChangeLengthUnit As Boolean
    Dim bVaryFibreLength As Boolean  'Allow a change in the fibre length by making this true false 
End Structure


Public Structure DataColumnsData
    Dim FibreID1 As Integer
    Dim FibreID2 As Integer
    Dim FibreLength As Integer
    Dim NumberSplices As Integer
    Dim NumberConnectors As Integer
    Dim MemLocationA As Integer
    Dim MemLocationB As Integer
    Dim ID_TagA As Integer
    Dim ID_TagB As Integer
    Dim TestWavelength As Integer
    Dim FibreMaxLoss As Integer
    Dim ReferenceA As Integer
    Dim PowerB As Integer
    Dim LinkLossAtoB As Integer
    Dim ReferenceB As Integer
    Dim PowerA As Integer
    Dim LinkLossBtoA As Integer
    Dim LinkLossAverage As Integer
    Dim ILMargin As Integer
    Dim ReturnLossA As Integer
    Dim ReturnLossB As Integer
    Dim ORLMargin As Integer
    Dim PassFailTest As Integer
    Dim TestTime As Integer
    ''' <summary>
    ''' Long is 64-bit in VB.NET, wider than the Integer fields before it.
    ''' </summary>
    Dim ColorSemiAutoInput As Long 'This will allow better change management over the previous numblank
    Dim ColorKITSOutput As Long
End Structure

Public Structure JobCellsData
    Dim JobNo As String
    Dim Project As String
    Dim Operator1 As String
    Dim Operator2 As String
    Dim TestDate As String
    Dim ReportNo As String
    Dim ChannLink As String
    Dim TerminalA As TerminalDetailsData
    Dim TerminalB As TerminalDetailsData
End Structure

Public Structure TerminalDetailsData
    Dim TerminalName As String
    Dim SourceType As String
    Dim SourceSN As String
    Dim MeterType As String
    Dim MeterSN As String
    Dim CalYN As String
End Structure

Public Structure StdLayoutData
    Dim HeadRow As Integer
    Dim Num As Integer
    Dim StandardName As Integer
    Dim IssueNo As Integer
    Dim AvePassFailIL As Integer
    Dim AllowedRefConfig As Integer
    Dim ReferenceLoss As Integer
    Dim ConnectorLoss1 As Integer
    Dim ConnectorLossOther As Integer
    Dim SpliceLoss As Integer
    Dim ORLLoss As Integer
    Dim Uncertainty As Integer
    Dim Maxlength As Integer
    Dim PropagationDelay As Integer
    Dim Wavelength1 As Integer
    Dim LossPerKm1 As Integer
    Dim MaxLoss1 As Integer
    Dim Wavelength2 As Integer
    Dim LossPerKm2 As Integer
    Dim MaxLoss2 As Integer
    Dim Wavelength3 As Integer
    Dim LossPerKm3 As Integer
    Dim MaxLoss3 As Integer
    Dim Wavelength4 As Integer
    Dim LossPerKm4 As Integer
    Dim MaxLoss4 As Integer
End Structure

Public Structure StatColumnsData
    Dim Wavelength As Integer
    Dim MinLoss As Integer
    Dim AveLoss As Integer
    Dim MaxLoss As Integer
    Dim MinORL As Integer
    Dim AveORL As Integer
    Dim MaxORL As Integer
End Structure

Public Structure CultureMapData
    Dim Name As String
    Dim Language As String
    Dim Keyword() As String
End Structure

Public Structure NRConfigData
    Dim sShtName As String
    Dim sXSDPath As String
    Dim sXMLMap As String
    Dim iDataLayout As Integer
    Dim iStatsLayout As Integer
    Dim WLSelected() As Boolean
End Structure

''' <summary>
''' DefaultNumOfWavelen, the ORL and loss defaults and the size limits are compile-time constants.
''' bInstallKI2000 is an ordinary module field, so code can change it at run time.
''' </summary>
Public Module GeneralData
    Public Const DefaultNumOfWavelen As Integer = 4

    Public Const DefaultMMORL As Double = 20        '20 dB
    Public Const DefaultSMORL As Double = 35        '35 dB

    Public Const DefaultML As Double = 3.5

    Public Const DefaultSLL As Double = 20

    Public Const MaxFormulaWords As Integer = 50
    Public Const MaxCultureNum As Integer = 20

    Public Const LorvoliaDiag As Boolean = False
    Public Const OutputTestTime As Boolean = False
    Public bInstallKI2000 As Boolean = True
End Module

End Namespace
