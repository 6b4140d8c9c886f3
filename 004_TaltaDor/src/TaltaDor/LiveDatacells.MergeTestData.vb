' Merges measured test results into the live-data worksheet ranges, one sheet row per fibre and
' wavelength, from either a line of a text file or the shared CsvDataRow array. MergeTestData
' reads and parses one line into fields. MergeCsvTestData picks the local and remote power columns
' from the connected-meter and reference-location settings. Both send every cell write through
' FillOrOverwriteValueStr, which skips empty or -99 values and fills only empty cells unless
' overwrite is set. GetDateTime reformats CSV date and time text, temporarily switching the shared
' t_CsvType and restoring it afterwards.
Imports Microsoft.Office.Interop
Imports WelsaNix
Imports WelsaNix.General
Imports LanreLix

Namespace TaltaDor
Partial Public Class LiveDatacells

    ' Reference the job details

    'REF in A and power in B unless parameters in class module Mapping
    Public Sub MergeTestData(ByVal iFile As Integer, ByVal N As Integer, ByVal i As Integer,
                             ByVal MergeMappingDirect As Boolean,
                             ByVal MergeParameters As Boolean, ByVal MergeDataSelection As Integer,
                             ByVal MergeORLSelection As Integer, ByVal MergeOverwrite As Boolean)
        Dim iCount As Integer
        Dim DataText As String
        ' DataVal(11) declares twelve slots (0 to 11); the code below reads fields 0 to 10.
        Dim DataVal(11) As String

        Try

            ' The line is read before the i < 0 test, so a skipped record still advances the file
            ' and the next call reads the following line.
            DataText = LineInput(iFile)

            If (i < 0) Then Exit Sub

            ' If the line cannot be parsed into DataVal, the call returns without writing any
            ' cell.
            If Not ParseTestData(DataVal, DataText) Then Exit Sub

            ' Row within each range: wavelength index i plus N blocks of NumOfWavelength rows,
            ' 1-based; with two wavelengths, N = 3 and i = 1 gives 1 + 6 + 1 = 8.
            iCount = i + N * ThisWorkbook.m_Settings.NumOfWavelength + 1

            If (MergeParameters) Then

                ' Fields 0 to 3 (both fibre IDs, length, wavelength) are written unconditionally,
                ' ignoring MergeOverwrite.
                FibreID1.Range(iCount, 1) = DataVal(0)
                FibreID2.Range(iCount, 1) = DataVal(1)
                FibreLength.Range(iCount, 1) = DataVal(2)
                TestWavelength.Range(iCount, 1).value = DataVal(3)

            End If

            'REF in A and power in B, or POWER in A and REF in B
            If MergeDataSelection = 0 Or MergeDataSelection = 1 Then
                ' Direct mapping puts fields 4 and 7 on the A side and 6 and 5 on the B side; the
                ' other mapping swaps which side receives them. MergeDataSelection 0 writes both
                ' sides, 1 only A, 2 only B, anything else neither.
                If MergeMappingDirect Then
                    FillOrOverwriteValueStr(ReferenceA.Range(iCount, 1), DataVal(4), MergeOverwrite)
                    FillOrOverwriteValueStr(PowerA.Range(iCount, 1), DataVal(7), MergeOverwrite)
                Else
                    FillOrOverwriteValueStr(ReferenceA.Range(iCount, 1), DataVal(6), MergeOverwrite)
                    FillOrOverwriteValueStr(PowerA.Range(iCount, 1), DataVal(5), MergeOverwrite)
                End If
            End If

            'REF in B and power in A, or POWER in B and REF in A
            If MergeDataSelection = 0 Or MergeDataSelection = 2 Then
                If MergeMappingDirect Then
                    FillOrOverwriteValueStr(ReferenceB.Range(iCount, 1), DataVal(6), MergeOverwrite)
                    FillOrOverwriteValueStr(PowerB.Range(iCount, 1), DataVal(5), MergeOverwrite)
                Else
                    FillOrOverwriteValueStr(ReferenceB.Range(iCount, 1), DataVal(4), MergeOverwrite)
                    FillOrOverwriteValueStr(PowerB.Range(iCount, 1), DataVal(7), MergeOverwrite)
                End If
            End If

            ' MergeORLSelection 1 writes only ReturnLossA, 2 only ReturnLossB, 3 both; 0 or other
            ' values write no return loss. Fields 8 and 9 swap sides when the mapping is not
            ' direct.
            If MergeORLSelection = 1 Or MergeORLSelection = 3 Then
                If MergeMappingDirect Then
                    FillOrOverwriteValueStr(ReturnLossA.Range(iCount, 1), DataVal(8), MergeOverwrite)
                Else
                    FillOrOverwriteValueStr(ReturnLossA.Range(iCount, 1), DataVal(9), MergeOverwrite)
                End If
            End If

            If MergeORLSelection = 2 Or MergeORLSelection = 3 Then
                If MergeMappingDirect Then
                    FillOrOverwriteValueStr(ReturnLossB.Range(iCount, 1), DataVal(9), MergeOverwrite)
                Else
                    FillOrOverwriteValueStr(ReturnLossB.Range(iCount, 1), DataVal(8), MergeOverwrite)
                End If
            End If

            ' The test time is merged on every successful parse, whatever the selections are.
            FillOrOverwriteValueStr(TestTime.Range(iCount, 1), DataVal(10), MergeOverwrite)

        Catch ex As Exception
            ' An exception stops the remaining writes for this record and is reported under code
            ' 55.
            GerrorMessenger(ModNum, 55, ex.Message)
        End Try

    End Sub


    ''' <summary>
    ''' Stores the given meter serial and the remote serial from the first CSV row in the settings,
    ''' choosing the terminal by ConnectedMeter. CsvDataRow must hold at least one row. In both
    ''' branches the sheet's TerminalA1 cell receives sMeterSN and TerminalB1 the remote serial;
    ''' only the settings terminals swap.
    ''' </summary>
    Public Sub UpdateMeterSNFromCSV(ByVal sMeterSN As String)
        ' The terminal definitions need not be in the same order as the terminal connections in the live data
        With ThisWorkbook.m_Settings
            If .ConnectedMeter = 1 Then
                .TerminalA.MeterSN = sMeterSN
                JobDetailCells.TerminalA1.MeterSN.Value = sMeterSN
                .TerminalB.MeterSN = CsvDataRow(0).RemSN
                JobDetailCells.TerminalB1.MeterSN.Value = CsvDataRow(0).RemSN
            Else
                .TerminalB.MeterSN = sMeterSN
                JobDetailCells.TerminalA1.MeterSN.Value = sMeterSN
                .TerminalA.MeterSN = CsvDataRow(0).RemSN
                JobDetailCells.TerminalB1.MeterSN.Value = CsvDataRow(0).RemSN
            End If
        End With
    End Sub

    ''' <summary>
    ''' Unlike MergeTestData, the wavelength index i does not set the row: the row is the fibre
    ''' block base plus j, and i only selects CsvDataRow(N).Wl(i).
    ''' </summary>
    Public Sub MergeCsvTestData(ByVal N As Integer, ByVal i As Integer, ByVal j As Integer,
                                ByVal MergeMappingDirect As Boolean,
                                ByVal MergeParameters As Boolean, ByVal MergeDataSelection As Integer,
                                ByVal MergeORLSelection As Integer, ByVal MergeOverwrite As Boolean)
        ' N is the fibre number, i is the wavelength number, j tells which type of merge
        Dim iCount As Integer
        ' These four columns are chosen below from the settings, so the CSV's local and remote
        ' readings land on the correct sheet side.
        Dim LocalPowerMerge As LiveDataDataColumn
        Dim RemotePowerMerge As LiveDataDataColumn
        Dim LocalPowerMergeB As LiveDataDataColumn
        Dim RemotePowerMergeB As LiveDataDataColumn

        Try
            If (i < 0) Then Exit Sub
            ' Base row of fibre N's block; with two wavelengths, N = 3 gives 7, and j = 1 then
            ' makes the data row 8.
            iCount = N * ThisWorkbook.m_Settings.NumOfWavelength + 1

            ' Fibre IDs and length are written once per fibre, on the base row, only while merging
            ' the first wavelength.
            If (MergeParameters And (i = 0)) Then ' Wavelengths is zero in data 1
                FibreID1.Range(iCount, 1) = CsvDataRow(N).FibreA
                FibreID2.Range(iCount, 1) = CsvDataRow(N).FibreB
                ' Only the PiControl CSV layout supplies a fibre length.
                If (t_CsvType = CsvType.PiControl) Then
                    FibreLength.Range(iCount, 1) = CsvDataRow(N).Length
                End If
            End If

            ' iCount is now the base line for all values
            iCount = iCount + j ' beginning of CSV data on sheet

            If (MergeParameters) Then
                TestWavelength.Range(iCount, 1).Value = CsvDataRow(N).Wl(i).Wav
            End If

            With ThisWorkbook.m_Settings
                ' ConnectedMeter 1 sends local power to PowerA; RefLocation 2 then sends the
                ' remote reading to ReferenceA, otherwise ReferenceB. Any other ConnectedMeter
                ' mirrors this, so local power goes to PowerB and the reference sides swap. The
                ' "B" variables always take the opposite column of each pair.
                If (.ConnectedMeter = 1) Then
                    LocalPowerMerge = PowerA
                    LocalPowerMergeB = PowerB
                    If (.RefLocation = 2) Then
                        RemotePowerMerge = ReferenceA
                        RemotePowerMergeB = ReferenceB
                    Else
                        RemotePowerMerge = ReferenceB
                        RemotePowerMergeB = ReferenceA
                    End If
                Else
                    LocalPowerMerge = PowerB
                    LocalPowerMergeB = PowerA
                    If (.RefLocation = 2) Then
                        RemotePowerMerge = ReferenceB
                        RemotePowerMergeB = ReferenceA
                    Else
                        RemotePowerMerge = ReferenceA
                        RemotePowerMergeB = ReferenceB
                    End If
                End If
            End With

            'REF in A and power in B, or POWER in A and REF in B
            If MergeDataSelection = 0 Or MergeDataSelection = 1 Then
                ' Direct mapping merges the CSV A readings into the first pair of columns and the
                ' B readings into the second pair; otherwise the readings are crossed.
                If MergeMappingDirect Then
                    FillOrOverwriteValueStr(RemotePowerMerge.Range(iCount, 1), CsvDataRow(N).Wl(i).RefA.ToString, MergeOverwrite)
                    FillOrOverwriteValueStr(LocalPowerMerge.Range(iCount, 1), CsvDataRow(N).Wl(i).PwrA.ToString, MergeOverwrite)
                Else
                    FillOrOverwriteValueStr(RemotePowerMerge.Range(iCount, 1), CsvDataRow(N).Wl(i).RefB.ToString, MergeOverwrite)
                    FillOrOverwriteValueStr(LocalPowerMerge.Range(iCount, 1), CsvDataRow(N).Wl(i).PwrB.ToString, MergeOverwrite)
                End If
            End If

            'REF in B and power in A, or POWER in B and REF in A
            If MergeDataSelection = 0 Or MergeDataSelection = 2 Then
                If MergeMappingDirect Then
                    FillOrOverwriteValueStr(RemotePowerMergeB.Range(iCount, 1), CsvDataRow(N).Wl(i).RefB.ToString, MergeOverwrite)
                    FillOrOverwriteValueStr(LocalPowerMergeB.Range(iCount, 1), CsvDataRow(N).Wl(i).PwrB.ToString, MergeOverwrite)
                Else
                    FillOrOverwriteValueStr(RemotePowerMergeB.Range(iCount, 1), CsvDataRow(N).Wl(i).RefA.ToString, MergeOverwrite)
                    FillOrOverwriteValueStr(LocalPowerMergeB.Range(iCount, 1), CsvDataRow(N).Wl(i).PwrA.ToString, MergeOverwrite)
                End If
            End If

            If MergeORLSelection = 1 Or MergeORLSelection = 3 Then
                If MergeMappingDirect Then
                    FillOrOverwriteValueStr(ReturnLossA.Range(iCount, 1), CsvDataRow(N).Wl(i).OrlA.ToString, MergeOverwrite)
                Else
                    FillOrOverwriteValueStr(ReturnLossA.Range(iCount, 1), CsvDataRow(N).Wl(i).OrlB.ToString, MergeOverwrite)
                End If
            End If

            If MergeORLSelection = 2 Or MergeORLSelection = 3 Then
                If MergeMappingDirect Then
                    FillOrOverwriteValueStr(ReturnLossB.Range(iCount, 1), CsvDataRow(N).Wl(i).OrlB.ToString, MergeOverwrite)
                Else
                    FillOrOverwriteValueStr(ReturnLossB.Range(iCount, 1), CsvDataRow(N).Wl(i).OrlA.ToString, MergeOverwrite)
                End If
            End If

            ' GetDateTime returns an empty string when the date or time cannot be parsed, and
            ' FillOrOverwriteValueStr then leaves the cell untouched.
            FillOrOverwriteValueStr(TestTime.Range(iCount, 1), GetDateTime(CsvDataRow(N).Wl(i).Dat, CsvDataRow(N).Wl(i).Tim), MergeOverwrite)

        Catch ex As Exception
            ' Errors abandon the remaining writes for this fibre and wavelength and are reported
            ' under code 77.
            GerrorMessenger(ModNum, 77, ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Numeric counterpart of FillOrOverwriteValueStr: a zero value counts as no data and is never
    ''' written, and IsBlank decides whether a non-overwrite write may proceed.
    ''' </summary>
    Private Sub FillOrOverwriteValue(objRange As Excel.Range, dblVal As Double, ByVal bOverwrite As Boolean)

        Try

            If dblVal <> 0 Then
                If bOverwrite Then
                    objRange.Value = dblVal
                Else
                    If (IsBlank(objRange)) Then
                        objRange.Value = dblVal
                    End If
                End If
            End If

        Catch ex As Exception
            GerrorMessenger(ModNum, 56, ex.Message)
        End Try

    End Sub

    Private Sub FillOrOverwriteValueStr(objRange As Excel.Range, strVal As String, ByVal bOverwrite As Boolean)
        ' The -99 marker is matched as the text Double.ToString produces for -99.0 (for example
        ' "-99"), so only that exact text is skipped.
        If strVal = (-99.0).ToString Then Exit Sub

        Try

            ' An empty string never clears a cell, even when overwrite is requested.
            If strVal <> "" Then
                If bOverwrite Then
                    objRange.Value = strVal
                Else

                    ' Without overwrite, only a cell whose Value is Nothing, which is how Excel
                    ' reports an empty cell, receives the value.
                    If objRange.Value Is Nothing Then
                        objRange.Value = strVal
                    End If
                End If
            End If

        Catch ex As Exception
            GerrorMessenger(ModNum, 57, ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Maps the Tx-mode test type to message 20, the Rx-mode type to message 19, and every other
    ''' type to message 21 of the toolbar's strings.
    ''' </summary>
    Public Function ChanLinkText(ByVal enuTest As LossTestType) As String
        If (enuTest = LossTestType.ChanLinkFieldTxMode) Then
            ChanLinkText = m_LDctlToolbar.GetString("LiveDataMsg20.Text")
        ElseIf (enuTest = LossTestType.ChanLinkFieldRxMode) Then
            ChanLinkText = m_LDctlToolbar.GetString("LiveDataMsg19.Text")
        Else
            ChanLinkText = m_LDctlToolbar.GetString("LiveDataMsg21.Text")
        End If
    End Function

    ''' <summary>
    ''' Reverse of ChanLinkText on the same strings; any text other than messages 19 and 20, message
    ''' 21 included, maps to LifeDataPwrRefMeasurement.
    ''' </summary>
    Public Function ChanLinkEnum(ByVal sText As String) As LossTestType
        If (sText = m_LDctlToolbar.GetString("LiveDataMsg19.Text")) Then
            ChanLinkEnum = LossTestType.ChanLinkFieldRxMode
        ElseIf (sText = m_LDctlToolbar.GetString("LiveDataMsg20.Text")) Then
            ChanLinkEnum = LossTestType.ChanLinkFieldTxMode
        Else
            ChanLinkEnum = LossTestType.LifeDataPwrRefMeasurement
        End If
    End Function

    Private Function GetRemoteSN() As String

        Dim iSN As Long

        ' No exception handling here, so a failure on the meter call reaches the caller.
        iSN = CType(ThisWorkbook.m_tester.netMeter, WELRAVIO.welraVio).LT_GetRemoteSerialNumber()
        ' Only serials from 1 to 65534 are accepted; zero, negative values and 65535 give an empty
        ' string.
        If iSN > 0 And iSN < 65535 Then
            GetRemoteSN = CStr(iSN)
        Else
            GetRemoteSN = ""
        End If

    End Function

    ' Colour all semi-automatic input cells
    Public Sub SemiAutoInputColor()

        ' Sets the same ColorSemiAutoInput colour index on each semi-automatic input cell, so they
        ' can be told apart from other input cells.
        JobDetailCells.TerminalA1.TerminalName.Interior.ColorIndex = ColorSemiAutoInput
        JobDetailCells.TerminalB1.TerminalName.Interior.ColorIndex = ColorSemiAutoInput
        FibreCount.Interior.ColorIndex = ColorSemiAutoInput
        FibreType.Interior.ColorIndex = ColorSemiAutoInput
        ConnectorTypeA.Interior.ColorIndex = ColorSemiAutoInput
        ConnectorTypeB.Interior.ColorIndex = ColorSemiAutoInput

    End Sub

    ''' <summary>
    ''' Turns day/month/year and hour:minute[:second] text into a two-digit year, month and day, a
    ''' slash, then hh:mm:ss. Input that fails the checks yields an empty string.
    ''' </summary>
    Public Function GetDateTime(ByVal Dat As String, ByVal Tim As String) As String
        Dim Day As String
        Dim Month As String
        Dim Year As String

        Dim Hour As String
        Dim Min As String
        Dim Sec As String
        Dim p As Integer
        Dim s As String
        Dim savedCsvType As CsvType

        ' t_CsvType is shared state; it is saved here and restored in the Finally block so the
        ' firmware override below does not leak to callers, even when parsing throws.
        savedCsvType = General.t_CsvType
        ' Firmware version "2000" forces the older PiC parsing rules whatever CSV type was
        ' detected.
        If (ThisWorkbook.m_hidden.GetVariable("Firmware Version") = "2000") Then General.t_CsvType = CsvType.OldPiC

        GetDateTime = ""
        Try
            Select Case General.t_CsvType
                Case CsvType.OldPiC, CsvType.OldIron
                    ' Requires a "/" after the first character of the date and a ":" in the time;
                    ' otherwise the result stays empty.
                    If InStr(Dat, "/") > 1 And InStr(Tim, ":") >= 1 Then
                        s = Dat
                        p = InStr(s, "/")

                        Day = Left(s, p - 1)
                        ' And binds tighter than Or: a one-character day is padded, and a
                        ' two-character day not starting with a digit keeps only its last
                        ' character, so " 7" becomes "07".
                        If Len(Day) = 1 Or Len(Day) = 2 And Not IsNumeric(Left(Day, 1)) Then
                            Day = "0" + Right(Day, 1)
                        End If

                        s = Right(s, Len(s) - p)
                        p = InStr(s, "/")
                        ' If the date has no second "/", p is 0 and Left gets length -1, which
                        ' throws; the handler logs code 76 and the result stays empty.
                        Month = Left(s, p - 1)
                        If Len(Month) = 1 Then Month = "0" + Month
                        Year = Right(s, Len(s) - p)
                        ' A four-digit year keeps its last two digits; other lengths pass through
                        ' unchanged.
                        If Len(Year) = 4 Then
                            Year = Right(Year, 2)
                        End If

                        s = Tim
                        p = InStr(s, ":")
                        Hour = Left(s, p - 1)
                        If Len(Hour) = 1 Then Hour = "0" + Hour
                        s = Right(s, Len(s) - p)
                        p = InStr(s, ":")
                        ' Older formats may omit seconds: time "9:07" gives Hour "09", Min "07",
                        ' Sec "00".
                        If p > 0 Then
                            Min = Left(s, p - 1)
                            If Len(Min) = 1 Then Min = "0" + Min
                            Sec = Right(s, Len(s) - p)
                            If Len(Sec) = 1 Then Sec = "0" + Sec
                        Else
                            Min = s
                            If Len(Min) = 1 Then Min = "0" + Min
                            Sec = "00"
                        End If

                        GetDateTime = Year + Month + Day + "/" + Hour + ":" + Min + ":" + Sec

                    End If
                Case CsvType.PiControl
                    If InStr(Dat, "/") > 1 And InStr(Tim, ":") >= 1 Then
                        s = Dat
                        p = InStr(s, "/")
                        Day = Left(s, p - 1)
                        If Len(Day) = 1 Then Day = "0" + Day

                        s = Right(s, Len(s) - p)
                        p = InStr(s, "/")
                        Month = Left(s, p - 1)
                        If Len(Month) = 1 Then Month = "0" + Month
                        Year = Right(s, Len(s) - p)
                        If Len(Year) = 4 Then
                            Year = Right(Year, 2)
                        End If

                        s = Tim
                        p = InStr(s, ":")
                        Hour = Left(s, p - 1)
                        If Len(Hour) = 1 Then Hour = "0" + Hour
                        s = Right(s, Len(s) - p)
                        p = InStr(s, ":")
                        ' PiControl times must include seconds; without a second ":", p is 0, Left
                        ' throws, and the empty result is returned after logging.
                        Min = Left(s, p - 1)
                        If Len(Min) = 1 Then Min = "0" + Min
                        Sec = Right(s, Len(s) - p)
                        If Len(Sec) = 1 Then Sec = "0" + Sec

                        GetDateTime = Year + Month + Day + "/" + Hour + ":" + Min + ":" + Sec
                    End If
                ' This CSV type carries no conversion, so its times merge as an empty string and
                ' the cell is left unchanged.
                Case CsvType.JIRpt
                    'May be JHI Returns file
                Case Else
                    ' Any other CSV type shows a message box and returns an empty string.
                    MsgBox("GetDateTime for csv data type " + CStr(General.t_CsvType) + " not implemented.")
            End Select
        Catch ex As Exception
            GerrorMessenger(ModNum, 76, ex.Message)
        Finally
            General.t_CsvType = savedCsvType
        End Try

    End Function
End Class
End Namespace
