Imports System.Runtime.InteropServices.Marshal
Imports System.IO
Imports LanreLix.KIUsb
Imports OfficeKI = Microsoft.Office.Core
Imports Excel = Microsoft.Office.Interop.Excel

Imports WelsaNix
Imports WelsaNix.General

Namespace TaltaDor
Partial Public Class LiveDatacells

#Region " Spreadsheet Cell "

    Private PassFailParas(4) As PassFailParaData    '0-4 for 650, 850, 1300, 1310 and 1550
    'Cell data for each live data columns of testing data
    Private TestColumn(6) As Boolean 'set to True if a particular column of cell are targeted for data saving by KI2408 drv

#End Region

#Region " Load Live data from Csv "

    'Load the testing data from csv file that are in the data array constructed by LoadCSV... in Project_csv.vb
    Public Function LoadCsvReportData(ByVal sMeterSN As String) As String
        ' Returns "" on success, otherwise the error text. Each CSV sample owns a block of
        ' NumOfWavelength rows in every column, and per-sample fields go in the first row of its
        ' block.
        Dim msg As String = ""
        Dim sLoadCSVErr As String = ""
        Dim idx As Integer
        Dim idx2 As Integer
        Dim iData As Integer
        Dim splashfrm As WelsaNix.frmProgress = Nothing
        Dim iWavelengthIdx As Integer
        Dim PowerDest As LiveDataDataColumn
        Dim ReferenceDest As LiveDataDataColumn
        Dim MemLocationDest As LiveDataDataColumn
        Dim IdTagDest As LiveDataDataColumn

        LoadCsvReportData = ""  'Return "" as no error
        sLoadCSVErr = ""
        splashfrm = Nothing

        splashfrm = New WelsaNix.frmProgress
        ' The progress bar advances once per CSV sample in either format.
        splashfrm.Maximum = (iCsvDataCnt + 2)
        splashfrm.Show()
        System.Windows.Forms.Application.DoEvents()

        Try
            Select Case (t_CsvType)
                Case CsvType.KI2X00
                    sLoadCSVErr = "Error in Load KI2X00 csv data: "
                    Dim s As WelsaNix.LossTestingSettings = ThisWorkbook.m_Settings

                    'Determine if A or B is connected meter
                    If (s.ConnectedMeter = LanreLix.KIUsb.TerminalSel.TerA) Then
                        'TerA is connected so read data for A first 

                        'display on opposite terminal = other meter's serial number as, FROM a reading of one 
                        ' meter ,  the Csv file tells us the serial number of the remote meter and its supplied 
                        ' data's
                        ' In this case it's Terminal B
                        s.TerminalA.MeterSN = sMeterSN
                        ' The remote serial number is taken from the first CSV row only.
                        s.TerminalB.MeterSN = CsvDataRow(0).RemSN
                        'now have to write to Jobdetail sheet to update the sN on worksheet
                        JobDetailCells.TerminalA1.MeterSN.Value = sMeterSN
                        JobDetailCells.TerminalB1.MeterSN.Value = CsvDataRow(0).RemSN

                        PowerDest = PowerA
                        'This is from Terminal A's perspective with connected SN = A, complete with specific
                        ' Ref for A in B
                        If s.RefLocation = TerminalSel.TerB Then
                            ' When the reference is stored at B, the connected A meter's reference
                            ' goes to ReferenceA, otherwise to ReferenceB. As in the memory download
                            ' and the merge, RefLocation 2 puts it on the side of the meter's power.
                            ReferenceDest = ReferenceA
                        Else
                            ReferenceDest = ReferenceB
                        End If
                        MemLocationDest = MemLocationA
                        IdTagDest = ID_TagA

                    Else
                        'TerB is connected so read data for B first

                        'display on opposite terminal = other meters serial number as, FROM a reading of one meter ,  the Csv file tells 
                        ' us the serial number of the remote meter and its supplied data's
                        ' In this case it's Terminal A
                        s.TerminalA.MeterSN = CsvDataRow(0).RemSN
                        s.TerminalB.MeterSN = sMeterSN

                        'now have to write to Jobdetail sheet to update the sN on worksheet
                        JobDetailCells.TerminalA1.MeterSN.Value = CsvDataRow(0).RemSN   'however remote serial numbers may mean we have multiple here
                        JobDetailCells.TerminalB1.MeterSN.Value = sMeterSN

                        PowerDest = PowerB
                        'This is from Terminal B's perspective with connected SN = A, complete with specific 
                        'Ref for B in A
                        If s.RefLocation = TerminalSel.TerB Then
                            ReferenceDest = ReferenceB
                        Else
                            ReferenceDest = ReferenceA
                        End If
                        MemLocationDest = MemLocationB
                        IdTagDest = ID_TagB

                    End If
                    'Read data from Csv's data and fill out to Live Data DataColumn (a group of contiguous cells in one column
                    'that are associate to each other - one such column may be chosen for saving direct connection to spreadsheet
                    ' data . 
                    'NOTE: that current active cells have formulas associated with them for some data column (such as 
                    ' Link loss and return loss columns etc. Need to verify if any such formulas are overriden here
                    For idx = 0 To (iCsvDataCnt - 1)  'For each sample
                        ' DoEvents keeps the progress form repainting during the long write loop.
                        splashfrm.Value += 1
                        System.Windows.Forms.Application.DoEvents()
                        ' This is the row of the first wavelength for sample idx. With 2
                        ' wavelengths, sample 3 starts at row 1 + 3 * 2 = 7 of the column.
                        MemLocationDest.Range(1 + idx * s.NumOfWavelength, 1).Value = CsvDataRow(idx).MemA

                        IdTagDest.Range(1 + idx * s.NumOfWavelength, 1).Value = CsvDataRow(idx).ID_TagA

                        ' Each CSV row carries four wavelength slots.
                        For idx2 = 0 To 3  'Cycle each of the signal data point one of our selected wavelength and assign it to the spreadsheet cell
                            iWavelengthIdx = -1
                            For iData = 0 To (ThisWorkbook.m_Settings.NumOfWavelength - 1) 'Look thru our  selected wavelength for matching one with signal data in Csv file
                                ' This is an exact match, unlike the tolerance used in
                                ' CheckKITSCsvParas. iWavelengthIdx is the 1-based row within the
                                ' sample's block.
                                If ThisWorkbook.m_Settings.Wavelength(iData) = CsvDataRow(idx).Wl(idx2).Wav Then
                                    iWavelengthIdx = iData + 1
                                    Exit For
                                End If
                            Next iData
                            ' A slot whose wavelength is not selected is skipped, and the later
                            ' slots of that row are still checked.
                            If iWavelengthIdx = -1 Then
                                Continue For
                            Else
                                ' Only the PwrA and RefA fields are read, whichever terminal is
                                ' connected. A value of -99 clears the cell instead of writing a
                                ' number.
                                PowerDest.Range(iWavelengthIdx + idx * s.NumOfWavelength, 1).Value = IIf(IsNumeric(CsvDataRow(idx).Wl(idx2).PwrA), IIf(CsvDataRow(idx).Wl(idx2).PwrA <> -99, CDbl(CsvDataRow(idx).Wl(idx2).PwrA), Nothing), Nothing)
                                ReferenceDest.Range(iWavelengthIdx + idx * s.NumOfWavelength, 1).Value = IIf(IsNumeric(CsvDataRow(idx).Wl(idx2).RefA), IIf(CsvDataRow(idx).Wl(idx2).RefA <> -99, CDbl(CsvDataRow(idx).Wl(idx2).RefA), Nothing), Nothing)
                                ' Every wavelength of the sample gets the date and time of slot 0.
                                TestTime.Range(iWavelengthIdx + idx * s.NumOfWavelength, 1).Value = GetDateTime(CsvDataRow(idx).Wl(0).Dat, CsvDataRow(idx).Wl(0).Tim)
                            End If
                        Next idx2

                    Next idx

                Case CsvType.KITS415
                    sLoadCSVErr = "Error in Load KITS4.15 csv data: "
                    'We won't be loading any destinated job or other meta data needed for Reporting as there is no other
                    ' UI that allow us to modify any of these meta data.
                    'Therefore Report REleated meta data should be solely based upon what was normally available
                    ' from an old report templates from KITS4.870 (excluded) version i.e CSV2KT2 Format Csv file.

                    Call Dispatch(LDcmd.TestData)
                    Dim s As WelsaNix.LossTestingSettings = ThisWorkbook.m_Settings

                    For idx = 0 To (iCsvDataCnt - 1)  'For each row of data in Link_data cells of a KITS4.15 sheet
                        'Cycle each of the signal data point one of our selected wavelength and assign it to the spreadsheet cell
                        splashfrm.Value += 1
                        System.Windows.Forms.Application.DoEvents()

                        FibreID1.Range(1 + idx * s.NumOfWavelength, 1).Value = CsvDataRow(idx).FibreA
                        FibreID2.Range(1 + idx * s.NumOfWavelength, 1).Value = CsvDataRow(idx).FibreB
                        ' A zero or negative length leaves the cell empty.
                        If (CsvDataRow(idx).Length > 0) Then
                            FibreLength.Range(1 + idx * s.NumOfWavelength, 1).Value = CsvDataRow(idx).Length 'in defautl KITS 4.15, we might need to define a formula for deriving the length for 
                            ' User ? Therefore in my opinion, length out of Csv file is enough
                        Else
                            FibreLength.Range(1 + idx * s.NumOfWavelength, 1).Value = ""  'in defautl KITS 4.15, we might need to define a formula for deriving the length for 
                        End If 'CsvDataRow(idx).Length
                        NumberSplices.Range(1 + idx * s.NumOfWavelength, 1).Value = CsvDataRow(idx).NumSplices
                        NumberConnectors.Range(1 + idx * s.NumOfWavelength, 1).Value = CsvDataRow(idx).NumConnectors
                        MemLocationA.Range(1 + idx * s.NumOfWavelength, 1).Value = CsvDataRow(idx).MemA
                        MemLocationB.Range(1 + idx * s.NumOfWavelength, 1).Value = CsvDataRow(idx).MemB
                        ID_TagA.Range(1 + idx * s.NumOfWavelength, 1).Value = CsvDataRow(idx).ID_TagA
                        ID_TagB.Range(1 + idx * s.NumOfWavelength, 1).Value = CsvDataRow(idx).ID_TagB
                        For idx2 = 0 To 3  'Search for matching wavelength between the signal data and our selected wavelength
                            iWavelengthIdx = -1
                            For iData = 0 To (ThisWorkbook.m_Settings.NumOfWavelength - 1)
                                If ThisWorkbook.m_Settings.Wavelength(iData) = CsvDataRow(idx).Wl(idx2).Wav Then
                                    iWavelengthIdx = iData + 1
                                    Exit For
                                End If
                            Next iData
                            ' Unmatched slots are skipped and the remaining slots are still
                            ' checked, as in the KI2X00 case.
                            If iWavelengthIdx <> -1 Then

                                ' Readings of -99 clear the cell here too.
                                PowerA.Range(iWavelengthIdx + idx * s.NumOfWavelength, 1).Value = IIf(IsNumeric(CsvDataRow(idx).Wl(idx2).PwrA), IIf(CsvDataRow(idx).Wl(idx2).PwrA <> -99, CDbl(CsvDataRow(idx).Wl(idx2).PwrA), Nothing), Nothing)
                                PowerB.Range(iWavelengthIdx + idx * s.NumOfWavelength, 1).Value = IIf(IsNumeric(CsvDataRow(idx).Wl(idx2).PwrB), IIf(CsvDataRow(idx).Wl(idx2).PwrB <> -99, CDbl(CsvDataRow(idx).Wl(idx2).PwrB), Nothing), Nothing)
                                ReferenceA.Range(iWavelengthIdx + idx * s.NumOfWavelength, 1).Value = IIf(IsNumeric(CsvDataRow(idx).Wl(idx2).RefA), IIf(CsvDataRow(idx).Wl(idx2).RefA <> -99, CDbl(CsvDataRow(idx).Wl(idx2).RefA), Nothing), Nothing)
                                ReferenceB.Range(iWavelengthIdx + idx * s.NumOfWavelength, 1).Value = IIf(IsNumeric(CsvDataRow(idx).Wl(idx2).RefB), IIf(CsvDataRow(idx).Wl(idx2).RefB <> -99, CDbl(CsvDataRow(idx).Wl(idx2).RefB), Nothing), Nothing)
                                ReturnLossA.Range(iWavelengthIdx + idx * s.NumOfWavelength, 1).Value = IIf(IsNumeric(CsvDataRow(idx).Wl(idx2).OrlA), IIf(CsvDataRow(idx).Wl(idx2).OrlA <> -99, CDbl(CsvDataRow(idx).Wl(idx2).OrlA), Nothing), Nothing)
                                ReturnLossB.Range(iWavelengthIdx + idx * s.NumOfWavelength, 1).Value = IIf(IsNumeric(CsvDataRow(idx).Wl(idx2).OrlB), IIf(CsvDataRow(idx).Wl(idx2).OrlB <> -99, CDbl(CsvDataRow(idx).Wl(idx2).OrlB), Nothing), Nothing)
                                ' Here each wavelength keeps the date and time of its own slot.
                                TestTime.Range(iWavelengthIdx + idx * s.NumOfWavelength, 1).Value = GetDateTime(CsvDataRow(idx).Wl(idx2).Dat, CsvDataRow(idx).Wl(idx2).Tim)

                            End If
                        Next idx2
                    Next idx 'Next idx (row of csv data) 

                Case Else
                    ' Nothing is written for other formats, and this message is returned as the
                    ' error.
                    msg = ("Load CSV file not implemented for format " & t_CsvType)

            End Select

        Catch ex As Exception
            ' The prefix names the format being loaded. It stays empty if the failure came before
            ' a format was selected.
            msg = (sLoadCSVErr & ex.ToString & vbCrLf)
        Finally
            ' This runs on every path, so the progress form is always disposed.
            LoadCsvReportData = msg
            splashfrm.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' The result is empty unless rows in the range carry other remote serial numbers. In that case
    ''' it lists sRemoteSN first, then each other one once, every entry followed by ", ", e.g. "R1,
    ''' R2, R3, ". It also fills dl.Sheetload for the CSV slots whose wavelength matches an enabled
    ''' download wavelength.
    ''' </summary>
    Public Function CheckKITSCsvParas(ByVal CsvStartIndex As Integer, ByVal FibreCount As Integer, _
                                        ByVal sRemoteSN As String, ByVal dl As DownloadSettings) As String
        'With the Connected Meter's sN known , we search the CSVDATAROW array for a remote sN that match it 

        'We assume that a "CsvDataRow" array has been filled , but we do not know at this stage whether 
        'the MeterSN supplied is valid as a remote Serial No i.e. maybe some configuration issue here , 
        ' how do we search ? , for now we use only MeterSN supplied  

        'Find first matchin Remote S/N in csv file , and check their wavlength definition as well 
        Dim msg As String
        'init and clear local variables and list to contain differet remote sN could be avaiable in thr same file
        Dim bTestPass As Boolean
        Dim bDuplicatedSN As Boolean
        Dim idx As Integer
        Dim idx2 As Integer
        Dim iNumOfRemoteSNs As Integer = 0
        Dim iFirstRemSNIdx As Integer = -1
        Dim iWavelength As Integer
        Dim SNarray(1000) As String
        Dim iWLIdx As Integer
        Dim rsn As String

        msg = ""

        Try

            ' Only rows CsvStartIndex to CsvStartIndex + FibreCount - 1 are searched. An empty
            ' sRemoteSN matches the first row.
            For idx = CsvStartIndex To CsvStartIndex + FibreCount - 1
                If ((CsvDataRow(idx).RemSN = sRemoteSN) Or sRemoteSN = "") Then
                    iFirstRemSNIdx = idx
                    Exit For
                End If
            Next idx
            If (iFirstRemSNIdx = -1) Then
                msg = (m_LDctlToolbar.GetString("LiveDataMsg41.Text") & ": no matching Remote S/N")
                Exit Function
            End If

            ' Now check that the required wavelengths were actually found in the Csv file
            bTestPass = False
            ' Wavelengths are checked in the first matching row only.
            For idx = 0 To 3
                ' check each measured wavelength
                iWavelength = CsvDataRow(iFirstRemSNIdx).Wl(idx).Wav

                For idx2 = 0 To ThisWorkbook.m_Settings.NumOfWavelength - 1
                    ' A match is within a tolerance of 5 either way: 1308 matches 1310, but 1305
                    ' does not. The loop bound comes from m_Settings while the values come from
                    ' dl.
                    If Math.Abs(dl.Wavelength(idx2) - iWavelength) < 5 Then
                        'matching wavelength found, download if enabled
                        If dl.Download(idx2) = False Then
                            'data not used
                            Exit For
                        Else
                            ' Sheetload is indexed by CSV slot and holds the test setup index.
                            ' Slots with no enabled match keep their previous value.
                            dl.Sheetload(idx) = idx2
                            ' One enabled match is enough to pass.
                            bTestPass = True
                            Exit For
                        End If
                    End If
                Next idx2

            Next idx

            ' failed if no match was found
            If bTestPass = False Then
                msg = (m_LDctlToolbar.GetString("LiveDataMsg41.Text") & ": wavelength not in Test Setup")
                Exit Function
            End If

            ' find all other remote serial numbers recorded in this csv file
            For idx = CsvStartIndex To CsvStartIndex + FibreCount - 1
                rsn = CsvDataRow(idx).RemSN
                ' Empty serial numbers and sRemoteSN itself are not listed.
                If ((rsn <> "") And (rsn <> sRemoteSN)) Then
                    bDuplicatedSN = False
                    ' This is a linear duplicate check. SNarray holds at most 1001 distinct serial
                    ' numbers.
                    For iWLIdx = 0 To iNumOfRemoteSNs - 1
                        If (SNarray(iWLIdx) = rsn) Then
                            bDuplicatedSN = True
                        End If
                    Next iWLIdx
                    If bDuplicatedSN = False Then
                        SNarray(iNumOfRemoteSNs) = rsn
                        iNumOfRemoteSNs += 1
                    End If
                End If
            Next idx

            If (iNumOfRemoteSNs > 0) Then
                msg = sRemoteSN & ", "
                For idx = 0 To (iNumOfRemoteSNs - 1)
                    msg = msg & SNarray(idx) & ", "
                Next idx
            End If

        Catch ex As Exception
            ' Error code 65. The return value is still set by Finally.
            GerrorMessenger(ModNum, 65, ex.Message)
        Finally
            CheckKITSCsvParas = msg
        End Try

    End Function

#End Region

#Region " LiveData Cell "

    Public Sub RecordTestDataHead()

        Try
            ' The value is recorded only once, and later calls keep the first one. Any failure,
            ' including an empty A28, is ignored and nothing is recorded.
            If ThisWorkbook.m_hidden.GetVariable("Test Data Head") = "" Then
                ThisWorkbook.m_hidden.SetVariable("Test Data Head",
                                 m_LDSheet.Range(conTestDataHead).Value.ToString)
            End If
        Catch ex As Exception
        End Try

    End Sub

#End Region

#Region "Summary test data "
    ''' <summary>
    ''' Concatenates, with no separator, every row for FibreCount fibres times NumOfWavelength
    ''' wavelengths. Each row gives ReferenceA, PowerB, ReferenceB, PowerA, ReturnLossA and
    ''' ReturnLossB as "#0.00" (e.g. -3.4 gives "-3.40"), then the unformatted test time. Returns ""
    ''' on error.
    ''' </summary>
    Public Function SumTestData() As String

        Dim strData As String = ""
        SumTestData = ""

        Try
            For idx As Integer = 0 To ThisWorkbook.m_CableDetails.FibreCount - 1
                For idx2 As Integer = 1 To ThisWorkbook.m_Settings.NumOfWavelength
                    strData &= Format(ReferenceA.Range(idx * ThisWorkbook.m_Settings.NumOfWavelength + idx2, 1).Value, "#0.00")
                    strData &= Format(PowerB.Range(idx * ThisWorkbook.m_Settings.NumOfWavelength + idx2, 1).Value, "#0.00")
                    strData &= Format(ReferenceB.Range(idx * ThisWorkbook.m_Settings.NumOfWavelength + idx2, 1).Value, "#0.00")
                    strData &= Format(PowerA.Range(idx * ThisWorkbook.m_Settings.NumOfWavelength + idx2, 1).Value, "#0.00")
                    strData &= Format(ReturnLossA.Range(idx * ThisWorkbook.m_Settings.NumOfWavelength + idx2, 1).Value, "#0.00")
                    strData &= Format(ReturnLossB.Range(idx * ThisWorkbook.m_Settings.NumOfWavelength + idx2, 1).Value, "#0.00")
                    strData &= TestTime.Range(idx * ThisWorkbook.m_Settings.NumOfWavelength + idx2, 1).Value
                Next
            Next

            Return strData

        Catch ex As Exception
            GerrorMessenger(ModNum, 78, ex.Message)
        End Try


    End Function

#End Region

#Region " Miscellaneous "

    'This function greyout the pass/fail pass fail limit when changes of fibre length can make it invalid
    Public Sub GreyOutPassFailLimit(ByVal bGrey As Boolean)
        Dim offRange As Excel.Range
        Dim idx As Integer

        Try
            ' The flag is stored before recolouring, so it is kept even if recolouring fails.
            ThisWorkbook.m_CableDetails.bVaryFibreLength = bGrey
            If bGrey Then
                ' Only the first NumOfWavelength of the five pass/fail entries are recoloured.
                For idx = 0 To ThisWorkbook.m_Settings.NumOfWavelength - 1
                    PassFailParas(idx).LimitFormula.Interior.Color = RGB(210, 210, 210)
                Next
            Else
                'use the color of the first data row
                offRange = PassFailParas(1).LimitFormula
                offRange = offRange.Offset(1, 0)
                For idx = 0 To ThisWorkbook.m_Settings.NumOfWavelength - 1
                    PassFailParas(idx).LimitFormula.Interior.Color = offRange.Interior.Color
                Next
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' These six columns are not created by New, so they are only dropped here.
    ''' </summary>
    Public Sub ReleaseTempDataColumn()
        Power1 = Nothing
        Reference1 = Nothing
        Power2 = Nothing
        Reference2 = Nothing
        ReturnLoss1 = Nothing
        ReturnLoss2 = Nothing
    End Sub

    ''' <summary>
    ''' Creates every data column with no cell range, and ranges are assigned afterwards. Power1 to
    ''' ReturnLoss2 are left as Nothing.
    ''' </summary>
    Public Sub New(ByVal ws As Excel.Worksheet, ByVal ctlToolbar As Resources.ResourceManager)
        Try
            'Hosting excel sheet
            m_LDSheet = ws
            m_LDctlToolbar = ctlToolbar

            FibreID1 = New LiveDataDataColumn
            FibreID2 = New LiveDataDataColumn
            FibreLength = New LiveDataDataColumn
            NumberSplices = New LiveDataDataColumn
            NumberConnectors = New LiveDataDataColumn
            MemLocationA = New LiveDataDataColumn
            MemLocationB = New LiveDataDataColumn
            ID_TagA = New LiveDataDataColumn
            ID_TagB = New LiveDataDataColumn
            TestWavelength = New LiveDataDataColumn
            FibreMaxLoss = New LiveDataDataColumn
            ReferenceA = New LiveDataDataColumn
            PowerB = New LiveDataDataColumn
            LinkLossAtoB = New LiveDataDataColumn
            ReferenceB = New LiveDataDataColumn
            PowerA = New LiveDataDataColumn
            LinkLossBtoA = New LiveDataDataColumn
            LinkLossAverage = New LiveDataDataColumn
            ILMargin = New LiveDataDataColumn
            ReturnLossA = New LiveDataDataColumn
            ReturnLossB = New LiveDataDataColumn
            ORLMargin = New LiveDataDataColumn
            PassFailTest = New LiveDataDataColumn
            TestTime = New LiveDataDataColumn
            FormulaPart = New LiveDataDataColumn
            'This is only used for Networks
            MinMaxWavelen = New LiveDataDataColumn
            StatMinLoss = New LiveDataDataColumn
            StatAveLoss = New LiveDataDataColumn
            StatMaxLoss = New LiveDataDataColumn
            StatMinORL = New LiveDataDataColumn
            StatAveORL = New LiveDataDataColumn
            StatMaxORL = New LiveDataDataColumn

        Catch ex As Exception
            ' Error code 58.
            GerrorMessenger(ModNum, 58, ex.Message)
        End Try

    End Sub

#End Region

End Class
End Namespace
