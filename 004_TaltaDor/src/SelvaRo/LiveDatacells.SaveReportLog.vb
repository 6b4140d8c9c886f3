' Keeps the worksheet's live test-data cells: it writes them to a text log, empties them and sets
' whether they can be edited. SaveReportLog takes a file number the caller has already opened. It
' writes bracketed sections of Key=Value lines in a fixed order, then one comma-separated row for
' each fibre and wavelength, taken from the named cell ranges. It closes the file whether or not
' the writing succeeded. ClearTestData empties the measurement ranges, and Unlock sets their
' Locked flag from a preference. Each routine reports errors through GerrorMessenger with its own
' code instead of passing them to the caller.
Option Strict Off
Option Explicit On

Imports excel = Microsoft.Office.Interop.Excel
Imports VB = Microsoft.VisualBasic
Namespace SelvaRo
Partial Public Class LiveDatacells

#Region " Variables Declaration "

#End Region

#Region " Private Services "

    '======================================================================================
	'Subroutine 	: SaveReportLog
	'Arguments 	: ByVal iLogFile as Integer
	'Called By	: SaveReportData()
	'Overview   : Writes the report data log to the open file and closes it.
	'
	'Modification History
	'	
	'======================================================================================
	Private Sub SaveReportLog(ByVal iLogFile As Integer)

		' In the formula section i counts wavelengths from 0; in the test-data section i counts
		' fibres from 0 and j counts wavelengths from 1.
		Dim i As Integer
		Dim j As Integer
		Dim szTemp As String
		Dim szText As String

		Try
			
			'Header And Project Detail
			'-------------------------
			WriteLine(iLogFile, "KITS Report Data Log 4.10")
			WriteLine(iLogFile, "")						
			' Each section is a bracketed header, then Key=Value lines, then a blank line. Because
			' this is the VB file-number WriteLine, each string is written inside double quotes,
			' so a reader of the log must remove the quotes.
			WriteLine(iLogFile, "[Project Data]")
			WriteLine(iLogFile, "Job No=" & JobDetailCells.JobNo.Value)
			WriteLine(iLogFile, "Project=" & JobDetailCells.Project.Value)
			WriteLine(iLogFile, "Date=" & JobDetailCells.TestDate.Value)
			WriteLine(iLogFile, "Subject=" & JobDetailCells.Subject.Value)
			WriteLine(iLogFile, "Stage=" & JobDetailCells.Stage.Value)
			WriteLine(iLogFile, "Report No=" & JobDetailCells.ReportNo.Value)						
			WriteLine(iLogFile, "Section=" & JobDetailCells.Section.Value)
			WriteLine(iLogFile, "Duct=" & JobDetailCells.Duct.Value)
			WriteLine(iLogFile, "Channel/Perm Link=" & JobDetailCells.ChannLink.Value)
			WriteLine(iLogFile, "Circuit ID=" & JobDetailCells.CircuitID.Value)
			WriteLine(iLogFile, "Cable=" & JobDetailCells.Cable.Value)
			WriteLine(iLogFile, "Drawing No=" & JobDetailCells.DrawingNo.Value)
			WriteLine(iLogFile, "Route=" & JobDetailCells.Route.Value)
			WriteLine(iLogFile, "Sheath=" & JobDetailCells.Sheath.Value)
			WriteLine(iLogFile, "Other=" & JobDetailCells.Other.Value)
			WriteLine(iLogFile, "Address A=" & JobDetailCells.AddressA.Value)
			WriteLine(iLogFile, "Address B=" & JobDetailCells.AddressB.Value)
			WriteLine(iLogFile, "")			


			'Terminal A Data
			'---------------
			WriteLine(iLogFile, "[A Terminal]")
			' Terminal A and Terminal B use the same keys, so only the section header tells a
			' reader which terminal a value belongs to.
			WriteLine(iLogFile, "Terminal ID=" & JobDetailCells.TerminalA.TerminalName.Value)
			WriteLine(iLogFile, "Sheath ID=" & JobDetailCells.TerminalA.SheathID.Value)
			WriteLine(iLogFile, "Source Type=" & JobDetailCells.TerminalA.SourceType.Value)
			WriteLine(iLogFile, "Source SN=" & JobDetailCells.TerminalA.SourceSN.Value)
			WriteLine(iLogFile, "Meter Type=" & JobDetailCells.TerminalA.MeterType.Value)
			WriteLine(iLogFile, "Meter SN=" & JobDetailCells.TerminalA.MeterSN.Value)
			WriteLine(iLogFile, "CAL Y/N=" & JobDetailCells.TerminalA.CalYN.Value)
			WriteLine(iLogFile, "Operator Name=" & JobDetailCells.TerminalA.OperatorName.Value)
			WriteLine(iLogFile, "")					


			'Terminal B Data
			'---------------
			WriteLine(iLogFile, "[B Terminal]")
			WriteLine(iLogFile, "Terminal ID=" & JobDetailCells.TerminalB.TerminalName.Value)
			WriteLine(iLogFile, "Sheath ID=" & JobDetailCells.TerminalB.SheathID.Value)
			WriteLine(iLogFile, "Source Type=" & JobDetailCells.TerminalB.SourceType.Value)
			WriteLine(iLogFile, "Source SN=" & JobDetailCells.TerminalB.SourceSN.Value)
			WriteLine(iLogFile, "Meter Type=" & JobDetailCells.TerminalB.MeterType.Value)
			WriteLine(iLogFile, "Meter SN=" & JobDetailCells.TerminalB.MeterSN.Value)
			WriteLine(iLogFile, "CAL Y/N=" & JobDetailCells.TerminalB.CalYN.Value)
			WriteLine(iLogFile, "Operator Name=" & JobDetailCells.TerminalB.OperatorName.Value)
			WriteLine(iLogFile, "")						

			'Formula Data Section Header
			'---------------------------
			WriteLine(iLogFile, "[Formula Data]")		
			WriteLine(iLogFile, "Fiber Count=" & m_CableDetails.FibreCount)
			WriteLine(iLogFile, "Fiber ID Start A=" & m_CableDetails.FibreIDStart1)
			WriteLine(iLogFile, "Fiber ID Start B=" & m_CableDetails.FibreIDStart2)
			' The Boolean is stored as 1 or 0, not as True or False.
			WriteLine(iLogFile, "Fiber ID Consecutive=" & VB.IIf(m_CableDetails.FibreIDConsecutive, 1, 0))			
			WriteLine(iLogFile, "Fiber Type=" & m_CableDetails.FibreType)
			WriteLine(iLogFile, "A Connector Type=" & m_CableDetails.ConnectorTypeA)
			WriteLine(iLogFile, "B Connector Type=" & m_CableDetails.ConnectorTypeB)								
			WriteLine(iLogFile, "Reference Method=" & m_CableDetails.ReferenceMethod)
			WriteLine(iLogFile, "Fiber Length=" & m_CableDetails.FibreCableLength)
			WriteLine(iLogFile, "Total Splices=" & m_CableDetails.TotalSplices)						
			WriteLine(iLogFile, "Number of Connectors=" & m_CableDetails.NumberOfConnectors)
			WriteLine(iLogFile, "Number of Devices=" & m_CableDetails.NumberOfDevices)			
			With m_Settings
				WriteLine(iLogFile, "Number of Wavelength=" & .NumOfWavelength)
				WriteLine(iLogFile, "Pass Fail Formula=" & .PassFail.PassFailFormula)				'Pass/Fail Formula
				WriteLine(iLogFile, "Standard Selected=" & .PassFail.iStandardIndex)				'Standard Selected
				WriteLine(iLogFile, "Splice Loss=" & .PassFail.SL)				'Splice Loss
				WriteLine(iLogFile, "Connector Loss=" & .PassFail.CT)			'Connector Loss
				WriteLine(iLogFile, "Connector Loss Other=" & .PassFail.CL)			'Connector Loss Other
				WriteLine(iLogFile, "Device Loss=" & .PassFail.DL)			'Device Loss
				WriteLine(iLogFile, "Uncertainty=" & .PassFail.UA)			'Uncertainty

				' Labels exist for only four wavelengths, and Case Else leaves the loop. With
				' NumOfWavelength = 6 only the 1st to 4th entries are written, and with 0 none
				' are. PassFailParas and PassFail.WL must hold an entry for each index the loop
				' reaches.
				For i = 0 To .NumOfWavelength - 1
					Select Case (i)
						Case 0
							szText = "1st "
						Case 1
							szText = "2nd "
						Case 2
							szText = "3rd "
						Case 3
							szText = "4th "
						Case Else
							Exit For
					End Select
					' The wavelength is read from the PassFailParas cell, while every limit on the
					' following lines comes from the settings.
					WriteLine(iLogFile, szText & "Wavelength=" & PassFailParas(i).Wavelength.Value)
					WriteLine(iLogFile, szText & "Fiber Attenuation=" & .PassFail.WL(i).FA)
					WriteLine(iLogFile, szText & "Max Loss=" & .PassFail.WL(i).ML)		'maximum loss
					WriteLine(iLogFile, szText & "ORL Loss=" & .PassFail.WL(i).OL)		'ORL Loss
					WriteLine(iLogFile, szText & "Simple Limit=" & .PassFail.WL(i).SimpleLimit)
					WriteLine(iLogFile, szText & "ORL Limit=" & .PassFail.WL(i).SimpleLimitR)
				Next
			End With

			'Implicit Parameters Section Header
			'----------------------------------
			WriteLine(iLogFile, "")
			' The wavelength loop writes no closing blank line, so one is written here before the
			' next header.
			WriteLine(iLogFile, "[Implicit Params]")
			WriteLine(iLogFile, "Test Directions=" & m_Settings.TestDirections)
			WriteLine(iLogFile, "Num Char Display=" & m_Settings.NumCharDisplay)
			WriteLine(iLogFile, "")

			'Test Data Section Header
			'------------------------
			WriteLine(iLogFile, "[Test Data]")
			'Test Data Body
			With m_Settings
				' The ranges hold one row per fibre per wavelength, grouped by fibre, so the row
				' is j + i * NumOfWavelength. With 3 wavelengths, the second fibre (i = 1) at its
				' second wavelength (j = 2) is row 2 + 3 = 5. A FibreCount of 0 writes no rows.
				For i = 0 To m_CableDetails.FibreCount - 1 'For Each DataRow

					For j = 1 To .NumOfWavelength

						' Range(row, 1) is counted from the range's own top-left cell, so row 1 is
						' the range's first cell, not sheet row 1. Option Strict Off allows the
						' late-bound .value.
						szTemp = FibreIndex1.Range(j + (i * .NumOfWavelength), 1).value                'FibreIndex1
						szTemp = szTemp & ", " & FibreIndex2.Range(j + (i * .NumOfWavelength), 1).value                'FibreIndex2
						szTemp = szTemp & ", " & TestWavelength.Range(j + (i * .NumOfWavelength), 1).value             'Test Wavelength
						' The fields do not follow A/B grouping: Reference A, then Power B, then
						' Reference B, then Power A. Any parser must keep this order.
						szTemp = szTemp & ", " & ReferenceA.Range(j + (i * .NumOfWavelength), 1).value                 'Reference A
						szTemp = szTemp & ", " & PowerB.Range(j + (i * .NumOfWavelength), 1).value                     'Power B
						szTemp = szTemp & ", " & ReferenceB.Range(j + (i * .NumOfWavelength), 1).value                 'Reference B
						szTemp = szTemp & ", " & PowerA.Range(j + (i * .NumOfWavelength), 1).value                     'Power A
						szTemp = szTemp & ", " & ReturnLossA.Range(j + (i * .NumOfWavelength), 1).value                'Return Loss A
						szTemp = szTemp & ", " & ReturnLossB.Range(j + (i * .NumOfWavelength), 1).value                'Return Loss B
						szTemp = szTemp & ", " & TestTime.Range(j + (i * .NumOfWavelength), 1).value                   'Test Time
						' The whole row is a single string, so WriteLine puts one pair of quotes
						' around all of it, and the commas stay inside that quoted text.
						WriteLine(iLogFile, szTemp)
					Next							
				Next
			End With


			'End data log file
			WriteLine(iLogFile, "")
			' [End] is only reached when every earlier write succeeded. A log without it was cut
			' short by an exception.
			WriteLine(iLogFile, "[End]")
						
		Catch ex As Exception
			' Code 28 marks a failure in this routine. The exception is not rethrown, so the
			' caller cannot tell that the log is incomplete.
			GerrorMessenger(ModNum, 28, ex.Message)
		Finally
			' Runs on success and on failure alike, so the file number is always released and the
			' caller must not write to it after this call.
			FileClose(iLogFile)
		End Try

	End Sub

    '======================================================================================
	'Subroutine 	: ClearTestData() 
	'Arguments 	: None
	'Called By	: CreateFileNewClick
	'Overview   : This subroutine clear all test data.
	'
	'Modification History
	' 1. 2002/04/17 Changed to reflect the new test data structure 
	'	
	'======================================================================================
    Private Sub ClearTestData()

        ' Only NullReferenceException is caught, for example from a range that was never assigned.
        ' The first failure skips every clear after it, and any other exception type goes on to
        ' the caller.
        Try

			'Clear A - Reference
			PowerA.Range.ClearContents()
			ReferenceA.Range.ClearContents()
            ReturnLossA.Range.ClearContents()
            PowerA.Range.ClearComments()
            ReferenceA.Range.ClearComments()
            ReturnLossA.Range.ClearComments()

            'Clear B - Reference
            PowerB.Range.ClearContents()
            ReferenceB.Range.ClearContents()
            ReturnLossB.Range.ClearContents()

            ' Comments are removed only from the power, reference and return-loss ranges, and
            ' TestTime loses only its contents. FibreIndex1, FibreIndex2 and TestWavelength are
            ' not touched, so the fibre and wavelength layout survives a clear.
            PowerB.Range.ClearComments()
            ReferenceB.Range.ClearComments()
            ReturnLossB.Range.ClearComments()
            TestTime.Range.ClearContents()

        Catch ex As NullReferenceException
            GerrorMessenger(ModNum, 29, ex.Message)

        End Try

    End Sub

#End Region

#Region " Public Services "

    '======================================================================================
	'Subroutine 	: Unlock
	'Arguments 	: None
	'Called By	: 
	'Overview   : Unlock cells for updating
	'
	'
	'Modification History
	' (01) 2002/04/21 Rewritten
	'	
	'======================================================================================
	Public Sub Unlock()

		Try
			
			' Each range is tested for Nothing on its own, so a missing range is skipped without
			' stopping the ones after it. Locked takes the preference value directly: True locks
			' the entry cells and False leaves them editable. In Excel this has an effect only
			' while the sheet is protected.
			If Not ReferenceA.Range Is Nothing Then     'Reference Meter Entry
				ReferenceA.Range.Locked = m_Prefs.ProtectManualEntry
			End If

            If Not ReferenceB.Range Is Nothing Then     'Reference Meter Entry
                ReferenceB.Range.Locked = m_Prefs.ProtectManualEntry
            End If

			If Not PowerA.Range Is Nothing Then     'Power Meter Entry
				PowerA.Range.Locked = m_Prefs.ProtectManualEntry
			End If

            If Not PowerB.Range Is Nothing Then     'Power Meter Entry
                PowerB.Range.Locked = m_Prefs.ProtectManualEntry
            End If

            If Not ReturnLossA.Range Is Nothing Then     'Return Loss Entry
                ReturnLossA.Range.Locked = m_Prefs.ProtectManualEntry
            End If

            If Not ReturnLossB.Range Is Nothing Then     'Return Loss Entry
                ReturnLossB.Range.Locked = m_Prefs.ProtectManualEntry
            End If


		Catch ex As Exception
			' Code 30 marks a failure in this routine. The ranges already set keep their new
			' Locked value.
			GerrorMessenger(ModNum, 30, ex.Message)
		End Try
		
	End Sub

#End Region

End Class

End Namespace
