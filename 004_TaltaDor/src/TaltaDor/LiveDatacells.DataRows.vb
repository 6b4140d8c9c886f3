Imports Microsoft.Office.Interop
Imports LanreLix
Imports WelsaNix
Imports WelsaNix.General

Namespace TaltaDor
Partial Public Class LiveDatacells

    ''' <summary>
    ''' This rebuilds the rows for NumFibre fibres from StartFibre. It copies the template block,
    ''' fills defaults on each fibre's first row, clears readings and tags, resets the time cells
    ''' and numbers the fibre IDs. Each stage has its own handler, so a failure in one is reported
    ''' and the next stage still runs.
    ''' </summary>
    Public Sub LDRebuildDataRows(ByVal StartFibre As Integer, ByVal NumFibre As Integer)

        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim TestCell As Excel.Range

        '*******************************************************************************************
        '*   LIVEDATA - REBUILD DATA ROWS
        '*
        '*      Purpose : Moves pre-programed rows for manual test region and inserts them in
        '*                approciate row positions as they are required.  Fill in various fields as
        '*                they are know i.e. fiber id, conduit id, etc.
        '*
        '*      Input   : StartFibre     - Starting fiber number for refresh
        '*                NumFibre       - Number of fibers to refresh
        '*
        '*      Output  : None
        '*
        '*      Date    : January 10, 2003
        '*
        '*******************************************************************************************

        Try

            '*** Update Test Data Range in event sheet was manually altered

            Call UpdateTestDataRange()

            '*** Need to update constants based on which cable type is used

            If StartFibre = 1 Then Call BuildFormula()

            '*** Move data rows.  This procedure is only done on the start of a cable run or when drop
            '*** wavelength data is being rebuilt for landscape figure mode with summary screen turned on

            If StartFibre = 1 And NumFibre = 1 Then
                j = ThisWorkbook.m_Settings.NumOfWavelength
                GoTo EndOfMove
            End If

            '*** This code actually moves the rows and puts them back in correct order ascending from
            '*** Index.  I use cut and paste for the data rows because using assignment statement drops a
            '*** formula in column I since I dont know why we have to use paste special.

            '** Grab all data row from library

            m_LDSheet.Rows(m_DataRow & ":" & m_DataRow + ThisWorkbook.m_Settings.NumOfWavelength - 1).EntireRow.copy()

            '*** Work out when to stop moving rows for each cable

            i = StartFibre
            j = NumFibre
            ' The first fibre's block is the copied template itself, so a run from fibre 1 pastes
            ' from fibre 2 onward and pastes one fibre fewer.
            If StartFibre = 1 Then
                i = 2
                j = j - 1
            End If

            ' Fibre counts become row offsets from m_DataRow, and each fibre takes NumOfWavelength
            ' rows. With 2 wavelengths, StartFibre 1 and NumFibre 4 give i = 2 and j = 8, so rows
            ' m_DataRow+2 to m_DataRow+7 are pasted. StartFibre 3 and NumFibre 2 give i = 4 and j
            ' = 8.
            i = (i - 1) * ThisWorkbook.m_Settings.NumOfWavelength
            j = i + (j * ThisWorkbook.m_Settings.NumOfWavelength)

            '** Paste in data rows

            m_LDSheet.Rows(m_DataRow + i & ":" & m_DataRow + j - 1).EntireRow.PasteSpecial()
            KitsWorkbook.Application.CutCopyMode = False            'Must turn this off or get prompt error
            m_LDSheet.Range("A4").Select()                          'Unhide a row changed the selection

        Catch ex As Exception
            GerrorMessenger(ModNum, 7, ex.Message)
        End Try

EndOfMove:

        Try
            '*** Added to index existing columns based on user application range

            '*** Fill in data columns on row by row basis, code is done in this way because
            '*** autofill results in blank rows between wavelength - not sure why this occurs

            If StartFibre = 1 Then i = 0
            ' Stepping by NumOfWavelength writes only the first row of each fibre's block. With i
            ' = 0, j = 8 and 2 wavelengths, k is 1, 3, 5, 7. Range(k, 1) counts from the top of
            ' the column range.
            For k = i + 1 To j Step ThisWorkbook.m_Settings.NumOfWavelength
                FibreLength.Range(k, 1).Value = FibreLengthPara.Value
                NumberSplices.Range(k, 1).Value = TotalSplicesPara.Value
                NumberConnectors.Range(k, 1).Value = NumConnectorsPara.Value
            Next

            '*** Dont fill MEM Location since user will overwrite these values
            '*** Dont fill ID Tags since user can optionally overwrite these values

            '*** Dont fill Date/Time since this will print differently based on connection type
            '*** Dont fill reference/Loss values

            '** We leave MemLocation cells blank so meter reads dont overwrite our warning flags like
            '** if reading was dropped but fiber reading was on and this reading will be overwritten

            '*** Added clear range method to speed up activity

            m_LDSheet.Range(MemLocationA.Range(i + 1, 1), MemLocationA.Range(j, 1)).ClearContents()
            m_LDSheet.Range(MemLocationB.Range(i + 1, 1), MemLocationB.Range(j, 1)).ClearContents()
            m_LDSheet.Range(ID_TagA.Range(i + 1, 1), ID_TagA.Range(j, 1)).ClearContents()
            m_LDSheet.Range(ID_TagB.Range(i + 1, 1), ID_TagB.Range(j, 1)).ClearContents()
            m_LDSheet.Range(ReferenceA.Range(i + 1, 1), ReferenceA.Range(j, 1)).ClearContents()
            m_LDSheet.Range(PowerB.Range(i + 1, 1), PowerB.Range(j, 1)).ClearContents()
            m_LDSheet.Range(ReferenceB.Range(i + 1, 1), ReferenceB.Range(j, 1)).ClearContents()
            m_LDSheet.Range(PowerA.Range(i + 1, 1), PowerA.Range(j, 1)).ClearContents()
            m_LDSheet.Range(ReturnLossA.Range(i + 1, 1), ReturnLossA.Range(j, 1)).ClearContents()
            m_LDSheet.Range(ReturnLossB.Range(i + 1, 1), ReturnLossB.Range(j, 1)).ClearContents()

            m_LDSheet.Range(TestTime.Range(i + 1, 1), TestTime.Range(j, 1)).ClearContents()

            '*** Restore interior green color on time stamp for next download, this color was messed with when
            '*** download logic found a new station

            For k = i + 1 To j Step 1
                ' Every row of the block, not only the first, has its comment removed and its
                ' colour reset.
                TestCell = TestTime.Range(k, 1)

                '*** Courtesy Setting Comment to nothing, removes red triangles
                If Not TestCell.Comment Is Nothing Then TestCell.Comment.Delete()
                TestCell.Interior.ColorIndex = ColorKITSOutput
            Next

        Catch ex As Exception
            GerrorMessenger(ModNum, 8, ex.Message)
        End Try

        '*** May want to add fiber ID's here as well since its alot of cells.  This sits outside
        '*** error hanlder since some sites have 400 fibers and if there is old code that throws error,
        '*** you can end up with 200 error messeges on screen at once that can not be contolled easily

        Try
            ' IDs are written only when consecutive numbering is on, and otherwise the existing
            ' IDs stay.
            If ThisWorkbook.m_CableDetails.FibreIDConsecutive Then

                ' Added option to increment fibre id's from start value entered by user.

                If StartFibre = 1 Then
                    FibreID1.Range(1, 1).Value = ThisWorkbook.m_CableDetails.FibreIDStart1
                    FibreID2.Range(1, 1).Value = ThisWorkbook.m_CableDetails.FibreIDStart2

                    ' Fibre 1 already got the start values, so the loop begins at the second
                    ' fibre.
                    i = 1
                Else
                    i = 0
                End If

                For i = i To NumFibre - 1

                    ' This is the offset of the fibre's first row. StartFibre 3, i = 0 and 2
                    ' wavelengths give j = 4, so row 5 of the column gets the ID.
                    j = ((StartFibre - 1) + i) * ThisWorkbook.m_Settings.NumOfWavelength

                    ' The zero-based fibre number is passed, so fibre 1 is index 0.
                    FibreID1.Range(1 + j, 1).value = NumberIncrement((StartFibre + i - 1), ThisWorkbook.m_CableDetails.FibreIDStart1)
                    FibreID2.Range(1 + j, 1).value = NumberIncrement((StartFibre + i - 1), ThisWorkbook.m_CableDetails.FibreIDStart2)

                Next

            End If

            '** Finally Set Horizontal Alignment

            TestTime.Range.HorizontalAlignment = Excel.Constants.xlRight

        Catch ex As Exception
            GerrorMessenger(ModNum, 9, ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' This writes memory location m's readings into the rows for index k. D selects which
    ''' reference and power columns receive single-ended readings.
    ''' </summary>
    Public Function FillMemDataCells(ByVal m As Integer, ByVal k As Integer, ByVal D As Integer, _
            ByVal dl As DownloadSettings, ByVal bFirstError As Boolean, ByVal FieldOverwrite As Boolean, ByVal iMem As Integer) As Boolean

        '*******************************************************************************************
        '*   LIVEDATA - FILL MEM DATA CELLS
        '*
        '*      Purpose : Fills data from MEM location into live data rows.  Other funciton in the
        '*                setup function in mdlEvents handeles filling in standard rows with formula.
        '*
        '*      Input   : m                 - MEM Iteration
        '*                k                 - Index Iteration
        '*                D                 - Terminal both ways test station
        '*                bFirstError       - First time function returns FALSE or error occurs in this function
        '*
        '*      Date    : January 10, 2003
        '*
        '*******************************************************************************************

        '*** copy displayed data on screen to new column and recalibrate referenced data

        Dim knum As Integer
        Dim UseReference As Boolean
        Dim i As Integer
        Dim j As Byte
        Dim w As Integer
        Dim iFound As Integer
        Dim wavelength As Double
        Dim mem As Integer
        Dim memCell As LanreLix.netMemCell

        Dim Result As Boolean = False

        Try

            UseReference = (ThisWorkbook.m_Settings.RefLocation <> 0) And ThisWorkbook.m_Settings.UseReference
            ' i is the first sheet row of index k's block. With 2 wavelengths, k = 3 gives i = 5,
            ' and knum then adds the matched offset iFound.
            i = ((k - 1) * ThisWorkbook.m_Settings.NumOfWavelength) + 1

            memCell = ThisWorkbook.m_tester.netMeter.MemLoc(CDbl(m))
            mem = memCell.GetMemType()
            Dim NumWavelengths As Byte = memCell.GetCount()
            ' An empty memory cell returns True, because having nothing to write is not a failure.
            If NumWavelengths <= 0 Then
                Result = True
                GoTo FillMemDataCells_Exit
            End If

            ' Validate Master Meter

            With ThisWorkbook.m_Settings

                ' With ConnectedMeter 1 the remote serial belongs to terminal B, otherwise to
                ' terminal A. The first serial seen is stored and written to the sheet. A later
                ' mismatch stops the fill only when secure data is on, and the function then
                ' returns False.
                If ThisWorkbook.m_Settings.ConnectedMeter = 1 Then

                    If .TerminalB.MeterSN = "" Then

                        ' A serial that converts to False, such as zero, is not stored.
                        If memCell.GetRemoteSerialNo() Then

                            .TerminalB.MeterSN = memCell.GetRemoteSerialNo.ToString
                            Call UpdateSNonSheet(2, .TerminalB.MeterSN, False)

                        End If

                    ElseIf Not .TerminalB.MeterSN = CStr(memCell.GetRemoteSerialNo) Then
                        ' GoTo leaves the Try block, so Finally still runs and Result stays False.
                        If ThisWorkbook.m_SecureData.bSecureData Then GoTo FillMemDataCells_Exit

                    End If

                Else

                    If .TerminalA.MeterSN = "" Then

                        If memCell.GetRemoteSerialNo() Then

                            .TerminalA.MeterSN = memCell.GetRemoteSerialNo.ToString
                            Call UpdateSNonSheet(1, .TerminalA.MeterSN, False)

                        End If

                    ElseIf Not .TerminalA.MeterSN = CStr(memCell.GetRemoteSerialNo) Then

                        If ThisWorkbook.m_SecureData.bSecureData Then GoTo FillMemDataCells_Exit

                    End If

                End If

            End With

            Dim bUse As Boolean
            For j = 0 To NumWavelengths - 1
                wavelength = memCell.GetWavelength(j)

                bUse = False
                For w = 0 To ThisWorkbook.m_Settings.NumOfWavelength - 1
                    ' A wavelength matches when it is within 5 either way. The first matching
                    ' download entry decides, so if that entry is not flagged for download the
                    ' reading is dropped even when a later entry also matches.
                    If Math.Abs(dl.Wavelength(w) - wavelength) < 5 Then
                        If dl.Download(w) Then bUse = True
                        Exit For                            'This exits the m_Settings.Wavelengths loop
                    End If
                Next
                ' iFound stays -1 when no sheet row matches, and that reading is then skipped.
                iFound = -1
                For w = 0 To ThisWorkbook.m_Settings.NumOfWavelength - 1
                    ' This finds which row of the fibre's block carries the wavelength. CInt
                    ' rounds the sheet value before the comparison.
                    If Math.Abs(CInt(TestWavelength.Range(i + w, 1).Value) - wavelength) < 5 Then
                        iFound = w
                        Exit For                            'This exits the m_Settings.Wavelengths loop
                    End If
                Next

                ' Shared routine could not find wave length in Sheet Table
                If (Not bUse) Or (iFound = -1) Then
                    Continue For
                End If

                ' Memory types 0 and 1 write nothing. All skips come before EnableEvents is turned
                ' off, so Continue For never leaves events disabled.
                If (mem = 0) Or (mem = 1) Then
                    Continue For
                End If

                '** This is the write row being inputed on screen.  Sheets which include full return loss testing
                '** generate two rows for each wavelength.  This code places primary data into the first row and
                '** return loss data into the second row for each wavelenght.  The KFG files store return loss data
                '** as separate test iterations to eliminate the need to have to products

                knum = i + iFound                       'This is definatly the Primary return loss pass

                '** Added code to put driver in events mode while updating fields

                KitsApplication.EnableEvents = False
                If ThisWorkbook.m_Settings.ConnectedMeter = 1 Then
                    ' The location is written as m + 1 on the block's first row i, not on the
                    ' wavelength row knum.
                    MemLocationA.Range(i, 1).Value = CStr(m + 1)
                Else
                    MemLocationB.Range(i, 1).Value = CStr(m + 1)
                End If


                '*** Live data cable sheets has an input for Tag ID field.  It needs to update with the Tag ID
                '*** each time a Tag ID change is exported from the OTDR.

                '*** With firmware change that allows reading of entire event tabel, the upgrade of "Upper Cable"
                '*** sites should not longer update the job info sheet each time a new cable is added or a change
                '*** is made to Fiber ID.

                If ThisWorkbook.m_hidden.GetVariable("Firmware Version") = "2000" And FieldOverwrite Then

                    Dim sID As String = memCell.GetTag()

                    If ThisWorkbook.m_Settings.ConnectedMeter = 1 Then
                        ID_TagA.Range(i, 1).Value = sID
                    Else
                        ID_TagB.Range(i, 1).Value = sID
                    End If

                    ' Updated to Handle release 5 Firmware

                    Dim UpdatedTimeStamp As String = GetDateTime(memCell.GetDate, memCell.GetTime)
                    TestTime.Range(knum, 1).Value = UpdatedTimeStamp

                End If

                ' TimeStamp will be filled by ImportEvents()
                If mem = 6 Then

                    ' With ConnectedMeter 1, local reference and power go to the A columns and
                    ' remote readings go to B. Otherwise the mapping flips. TestColumn gates every
                    ' write.
                    If ThisWorkbook.m_Settings.ConnectedMeter = 1 Then
                        If TestColumn(2) Then ReferenceA.Range(knum, 1).Value = memCell.GetLocalReference(j)
                        If TestColumn(1) Then PowerB.Range(knum, 1).Value = memCell.GetRemotePowerReading(j)

                        If TestColumn(3) Then ReferenceB.Range(knum, 1).Value = memCell.GetRemoteReference(j)
                        If TestColumn(0) Then PowerA.Range(knum, 1).Value = memCell.GetLocalPowerReading(j)

                        If ThisWorkbook.m_Settings.UseORLReading Then
                            ' Return loss is stored as a magnitude, so the sign reported by the
                            ' meter never reaches the sheet.
                            If TestColumn(4) Then ReturnLossA.Range(knum, 1).Value = Math.Abs(memCell.GetLocalReturnLoss(j))
                            If TestColumn(5) Then ReturnLossB.Range(knum, 1).Value = Math.Abs(memCell.GetRemoteReturnLoss(j))
                        End If

                    Else
                        If TestColumn(2) Then ReferenceA.Range(knum, 1).Value = memCell.GetRemoteReference(j)
                        If TestColumn(0) Then PowerA.Range(knum, 1).Value = memCell.GetRemotePowerReading(j)

                        If TestColumn(3) Then ReferenceB.Range(knum, 1).Value = memCell.GetLocalReference(j)
                        If TestColumn(1) Then PowerB.Range(knum, 1).Value = memCell.GetLocalPowerReading(j)

                        If ThisWorkbook.m_Settings.UseORLReading Then
                            If TestColumn(4) Then ReturnLossA.Range(knum, 1).Value = Math.Abs(memCell.GetRemoteReturnLoss(j))
                            If TestColumn(5) Then ReturnLossB.Range(knum, 1).Value = Math.Abs(memCell.GetLocalReturnLoss(j))
                        End If

                    End If

                ElseIf mem = 3 Then

                    ' This memory type carries only local return loss. It goes to column A with
                    ' ConnectedMeter 1, otherwise to column B.
                    If ThisWorkbook.m_Settings.UseORLReading Then
                        If ThisWorkbook.m_Settings.ConnectedMeter = 1 Then
                            With ReturnLossA.Range
                                If TestColumn(4) Then .Item(knum, 1).Value = Math.Abs(memCell.GetLocalReturnLoss(j))
                            End With
                        Else
                            With ReturnLossB.Range
                                If TestColumn(5) Then .Item(knum, 1).Value = Math.Abs(memCell.GetLocalReturnLoss(j))
                            End With
                        End If
                    End If

                Else

                    '*** Updated data matrix to copy references as well

                    If UseReference Then
                        ' The reference goes to A when D = 1 and RefLocation = 1, or when D is not
                        ' 1 and RefLocation is not 1. Every other combination writes B.
                        ' UseReference is already False when RefLocation is 0.
                        If (D = 1 And (ThisWorkbook.m_Settings.RefLocation = 1)) Or (D <> 1 And Not (ThisWorkbook.m_Settings.RefLocation = 1)) Then
                            With ReferenceA.Range
                                If TestColumn(2) Then .Item(knum, 1).Value = memCell.GetLocalReference(j)
                            End With
                        Else
                            With ReferenceB.Range
                                If TestColumn(3) Then .Item(knum, 1).Value = memCell.GetLocalReference(j)
                            End With
                        End If
                    End If

                    If ThisWorkbook.m_Settings.UseLossReading Then
                        ' D = 1 writes PowerB, and any other value writes PowerA.
                        If D = 1 Then
                            With PowerB.Range
                                If TestColumn(1) Then .Item(knum, 1).Value = memCell.GetLocalPowerReading(j)
                            End With
                        Else
                            With PowerA.Range
                                If TestColumn(0) Then .Item(knum, 1).Value = memCell.GetLocalPowerReading(j)
                            End With
                        End If
                    End If
                End If

                '** Added code to put driver in events mode while updating fields

                KitsApplication.EnableEvents = True

            Next
            ' The result is True only once every wavelength is processed. An exception returns
            ' False and is reported only when bFirstError is set.
            Result = True

        Catch ex As Exception
            KitsApplication.EnableEvents = True
            If bFirstError Then GerrorMessenger(ModNum, 10, ex.Message)

        Finally
            ' This releases the reference on success, on failure and on the early exits through
            ' GoTo.
            memCell = Nothing

        End Try

FillMemDataCells_Exit:

        Return Result

    End Function

    ''' <summary>
    ''' Dir 1 and 2 set the A and B meter serials, and 3 and 4 set the A and B source serials.
    ''' LoadMappingSwap exchanges A and B. Any other Dir writes nothing.
    ''' </summary>
    Public Sub UpdateSNonSheet(ByRef Dir As Integer, ByVal sSN As String, ByVal LoadMappingSwap As Boolean)

        Try

            If LoadMappingSwap Then
                Select Case Dir
                    Case 1 : JobDetailCells.TerminalB1.MeterSN.Value = sSN
                    Case 2 : JobDetailCells.TerminalA1.MeterSN.Value = sSN
                    Case 3 : JobDetailCells.TerminalB1.SourceSN.Value = sSN
                    Case 4 : JobDetailCells.TerminalA1.SourceSN.Value = sSN
                    Case Else : Exit Sub
                End Select
            Else
                Select Case Dir
                    Case 1 : JobDetailCells.TerminalA1.MeterSN.Value = sSN
                    Case 2 : JobDetailCells.TerminalB1.MeterSN.Value = sSN
                    Case 3 : JobDetailCells.TerminalA1.SourceSN.Value = sSN
                    Case 4 : JobDetailCells.TerminalB1.SourceSN.Value = sSN
                End Select
            End If

        Catch excp As Exception
            GerrorMessenger(ModNum, 87, excp.Message)

        End Try

    End Sub

    Private Sub UpdateDataCell(ByRef DataCell As Object, ByVal dDataValue As Double)
        Try

            ' The values -99 and -99.99 are never written, so the cell keeps its old content.
            If dDataValue = -99 Then Exit Sub
            If dDataValue = -99.99 Then Exit Sub

            DataCell.Value = dDataValue

        Catch ex As Exception
            GerrorMessenger(ModNum, 82, ex.Message)
        End Try
    End Sub

    Private Sub UpdateTextCell(ByRef DataCell As Object, ByVal sDataValue As String)
        Try
            ' An empty string leaves the cell unchanged.
            If sDataValue = "" Then Exit Sub
            DataCell.Value = sDataValue
        Catch ex As Exception
            GerrorMessenger(ModNum, 83, ex.Message)
        End Try
    End Sub


End Class
End Namespace
