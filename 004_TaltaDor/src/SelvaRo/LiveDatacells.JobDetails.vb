' Copies job details between the live data sheet's job cells and the workbook's JobDetailInfo
' record. It also refreshes the sheet's terminal, meter and cable-diagram cells from the workbook
' settings, the tester's link state and the cable details. SaveJobDetails moves cell values into
' the record and LoadJobDetails writes them back, so the two form a round trip for the fields both
' handle. UpdateMeterNo, UpdateTerminals and UpdateDiagram each read thisWorkbook.m_Settings and
' write cells on m_LDSheet. Each method reports exceptions through GerrorMessenger with its own
' number, except the first block of UpdateDiagram, which discards them.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.Excel
Imports Excel = Microsoft.Office.Interop.Excel
Imports Microsoft.Vbe.Interop

Imports System.Windows.Forms

Imports KIDriver
Imports LorraTra
Imports LorraTra.General


Namespace SelvaRo
Partial Public Class LiveDatacells

    'Constants for Lookup Cells in Standards Sheet
    Private Const conStandard As String = "K24"
    ''' <summary>
    ''' These are fixed cell addresses on m_LDSheet that UpdateDiagram writes into. If the diagram
    ''' layout on the sheet moves, these addresses must move with it, or values will land in the
    ''' wrong cells.
    ''' </summary>
    Private Const conFibreCount As String = "J25"
    Private Const conFibreType As String = "L25"
    Private Const conMeterAtA As String = "I25"
    Private Const conMeterAtB As String = "O25"
    ''' <summary>
    ''' This cell receives the localized test-direction text chosen from TestDirections in
    ''' UpdateDiagram.
    ''' </summary>
    Private Const conMeterLink As String = "J26"
    Private Const conTerminalNameA As String = "I26"
    Private Const conTerminalNameB As String = "O26"
    Private Const conConnectorTypeA As String = "I28"
    Private Const conConnectorTypeB As String = "O28"
    ''' <summary>
    ''' UpdateDiagram clears both reference cells, then fills only one of them, depending on
    ''' ConnectedMeter and RefLocation.
    ''' </summary>
    Private Const conReferenceTypeA As String = "I29"
    Private Const conReferenceTypeB As String = "O29"
    Private Const conCableLength As String = "L28"
    Private Const conPropDelay As String = "L29"

    ''' <summary>
    ''' Copies each job cell into thisWorkbook.JobDetailInfo. Most fields are copied only when the
    ''' cell is not blank, so an emptied cell keeps the previously stored value instead of clearing
    ''' it. SourceType, MeterType and CalYN are not read here, although LoadJobDetails writes them
    ''' to the sheet.
    ''' </summary>
    Public Sub SaveJobDetails()

        Try

            ' Job Details
            If Not IsBlank(JobDetailCells.JobNo) Then thisWorkbook.JobDetailInfo.JobNo = JobDetailCells.JobNo.Value
            If Not IsBlank(JobDetailCells.Project) Then thisWorkbook.JobDetailInfo.Project = JobDetailCells.Project.Value
            ' TestDate is copied without a blank check, so an empty date cell overwrites the
            ' stored date.
            thisWorkbook.JobDetailInfo.TestDate = JobDetailCells.TestDate.Value
            If Not IsBlank(JobDetailCells.Subject) Then thisWorkbook.JobDetailInfo.Subject = JobDetailCells.Subject.Value
            If Not IsBlank(JobDetailCells.Stage) Then thisWorkbook.JobDetailInfo.Stage = JobDetailCells.Stage.Value
            ' ReportNo is also copied unconditionally, unlike its neighbours.
            thisWorkbook.JobDetailInfo.ReportNo = JobDetailCells.ReportNo.Value
            If Not IsBlank(JobDetailCells.Section) Then thisWorkbook.JobDetailInfo.Section = JobDetailCells.Section.Value
            If Not IsBlank(JobDetailCells.Duct) Then thisWorkbook.JobDetailInfo.Duct = JobDetailCells.Duct.Value
            If Not IsBlank(JobDetailCells.ChannLink) Then thisWorkbook.JobDetailInfo.ChannLink = JobDetailCells.ChannLink.Value
            If Not IsBlank(JobDetailCells.CircuitID) Then thisWorkbook.JobDetailInfo.CircuitID = JobDetailCells.CircuitID.Value
            If Not IsBlank(JobDetailCells.Cable) Then thisWorkbook.JobDetailInfo.Cable = JobDetailCells.Cable.Value
            If Not IsBlank(JobDetailCells.DrawingNo) Then thisWorkbook.JobDetailInfo.DrawingNo = JobDetailCells.DrawingNo.Value
            If Not IsBlank(JobDetailCells.Route) Then thisWorkbook.JobDetailInfo.Route = JobDetailCells.Route.Value
            If Not IsBlank(JobDetailCells.Sheath) Then thisWorkbook.JobDetailInfo.Sheath = JobDetailCells.Sheath.Value
            If Not IsBlank(JobDetailCells.Other) Then thisWorkbook.JobDetailInfo.Other = JobDetailCells.Other.Value
            If Not IsBlank(JobDetailCells.AddressA) Then thisWorkbook.JobDetailInfo.AddressA = JobDetailCells.AddressA.Value
            If Not IsBlank(JobDetailCells.AddressB) Then thisWorkbook.JobDetailInfo.AddressB = JobDetailCells.AddressB.Value


            ' Terminal A
            thisWorkbook.JobDetailInfo.TerminalA.TerminalName = JobDetailCells.TerminalA.TerminalName.Value
            If Not IsBlank(JobDetailCells.TerminalA.SheathID) Then thisWorkbook.JobDetailInfo.TerminalA.SheathID = JobDetailCells.TerminalA.SheathID.Value
            If Not IsBlank(JobDetailCells.TerminalA.SourceSN) Then thisWorkbook.JobDetailInfo.TerminalA.SourceSN = JobDetailCells.TerminalA.SourceSN.Value
            thisWorkbook.JobDetailInfo.TerminalA.MeterSN = JobDetailCells.TerminalA.MeterSN.Value
            If Not IsBlank(JobDetailCells.TerminalA.OperatorName) Then thisWorkbook.JobDetailInfo.TerminalA.OperatorName = JobDetailCells.TerminalA.OperatorName.Value

            ' Terminal B
            thisWorkbook.JobDetailInfo.TerminalB.TerminalName = JobDetailCells.TerminalB.TerminalName.Value
            If Not IsBlank(JobDetailCells.TerminalB.SheathID) Then thisWorkbook.JobDetailInfo.TerminalB.SheathID = JobDetailCells.TerminalB.SheathID.Value
            If Not IsBlank(JobDetailCells.TerminalB.SourceSN) Then thisWorkbook.JobDetailInfo.TerminalB.SourceSN = JobDetailCells.TerminalB.SourceSN.Value
            thisWorkbook.JobDetailInfo.TerminalB.MeterSN = JobDetailCells.TerminalB.MeterSN.Value
            If Not IsBlank(JobDetailCells.TerminalB.OperatorName) Then thisWorkbook.JobDetailInfo.TerminalB.OperatorName = JobDetailCells.TerminalB.OperatorName.Value

        Catch ex As Exception
            ' Errors here are reported under number 48, which keeps them distinct from the other
            ' methods in this file.
            GerrorMessenger(ModNum, 48, ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Reverse of SaveJobDetails: it writes each stored field into its cell only when the field is
    ''' not an empty string. An empty field therefore leaves whatever the cell already shows.
    ''' Terminal names are the exception and are always written.
    ''' </summary>
    Public Sub LoadJobDetails()

        Try

            ' Job Details
            If thisWorkbook.JobDetailInfo.JobNo <> "" Then JobDetailCells.JobNo.Value = thisWorkbook.JobDetailInfo.JobNo
            If thisWorkbook.JobDetailInfo.Project <> "" Then JobDetailCells.Project.Value = thisWorkbook.JobDetailInfo.Project
            ' TestDate is saved without a blank check but restored only when non-empty. A stored
            ' empty date therefore leaves the cell's old date on the sheet.
            If thisWorkbook.JobDetailInfo.TestDate <> "" Then JobDetailCells.TestDate.Value = thisWorkbook.JobDetailInfo.TestDate
            If thisWorkbook.JobDetailInfo.Subject <> "" Then JobDetailCells.Subject.Value = thisWorkbook.JobDetailInfo.Subject
            If thisWorkbook.JobDetailInfo.Stage <> "" Then JobDetailCells.Stage.Value = thisWorkbook.JobDetailInfo.Stage
            If thisWorkbook.JobDetailInfo.ReportNo <> "" Then JobDetailCells.ReportNo.Value = thisWorkbook.JobDetailInfo.ReportNo
            If thisWorkbook.JobDetailInfo.Section <> "" Then JobDetailCells.Section.Value = thisWorkbook.JobDetailInfo.Section
            If thisWorkbook.JobDetailInfo.Duct <> "" Then JobDetailCells.Duct.Value = thisWorkbook.JobDetailInfo.Duct
            If thisWorkbook.JobDetailInfo.ChannLink <> "" Then JobDetailCells.ChannLink.Value = thisWorkbook.JobDetailInfo.ChannLink
            If thisWorkbook.JobDetailInfo.CircuitID <> "" Then JobDetailCells.CircuitID.Value = thisWorkbook.JobDetailInfo.CircuitID
            If thisWorkbook.JobDetailInfo.Cable <> "" Then JobDetailCells.Cable.Value = thisWorkbook.JobDetailInfo.Cable
            If thisWorkbook.JobDetailInfo.DrawingNo <> "" Then JobDetailCells.DrawingNo.Value = thisWorkbook.JobDetailInfo.DrawingNo
            If thisWorkbook.JobDetailInfo.Route <> "" Then JobDetailCells.Route.Value = thisWorkbook.JobDetailInfo.Route
            If thisWorkbook.JobDetailInfo.Sheath <> "" Then JobDetailCells.Sheath.Value = thisWorkbook.JobDetailInfo.Sheath
            If thisWorkbook.JobDetailInfo.Other <> "" Then JobDetailCells.Other.Value = thisWorkbook.JobDetailInfo.Other
            If thisWorkbook.JobDetailInfo.AddressA <> "" Then JobDetailCells.AddressA.Value = thisWorkbook.JobDetailInfo.AddressA
            If thisWorkbook.JobDetailInfo.AddressB <> "" Then JobDetailCells.AddressB.Value = thisWorkbook.JobDetailInfo.AddressB


            ' Terminal A
            JobDetailCells.TerminalA.TerminalName.Value = thisWorkbook.JobDetailInfo.TerminalA.TerminalName
            ' The terminal name above is written even when empty. Every field from here on is
            ' skipped when empty.
            If thisWorkbook.JobDetailInfo.TerminalA.SheathID <> "" Then JobDetailCells.TerminalA.SheathID.Value = thisWorkbook.JobDetailInfo.TerminalA.SheathID
            If thisWorkbook.JobDetailInfo.TerminalA.SourceType <> "" Then JobDetailCells.TerminalA.SourceType.Value = thisWorkbook.JobDetailInfo.TerminalA.SourceType
            If thisWorkbook.JobDetailInfo.TerminalA.SourceSN <> "" Then JobDetailCells.TerminalA.SourceSN.Value = thisWorkbook.JobDetailInfo.TerminalA.SourceSN
            If thisWorkbook.JobDetailInfo.TerminalA.MeterType <> "" Then JobDetailCells.TerminalA.MeterType.Value = thisWorkbook.JobDetailInfo.TerminalA.MeterType
            If thisWorkbook.JobDetailInfo.TerminalA.CalYN <> "" Then JobDetailCells.TerminalA.CalYN.Value = thisWorkbook.JobDetailInfo.TerminalA.CalYN
            If thisWorkbook.JobDetailInfo.TerminalA.OperatorName <> "" Then JobDetailCells.TerminalA.OperatorName.Value = thisWorkbook.JobDetailInfo.TerminalA.OperatorName

            ' Terminal B
            JobDetailCells.TerminalB.TerminalName.Value = thisWorkbook.JobDetailInfo.TerminalB.TerminalName
            If thisWorkbook.JobDetailInfo.TerminalB.SheathID <> "" Then JobDetailCells.TerminalB.SheathID.Value = thisWorkbook.JobDetailInfo.TerminalB.SheathID
            If thisWorkbook.JobDetailInfo.TerminalB.SourceType <> "" Then JobDetailCells.TerminalB.SourceType.Value = thisWorkbook.JobDetailInfo.TerminalB.SourceType
            If thisWorkbook.JobDetailInfo.TerminalB.SourceSN <> "" Then JobDetailCells.TerminalB.SourceSN.Value = thisWorkbook.JobDetailInfo.TerminalB.SourceSN
            If thisWorkbook.JobDetailInfo.TerminalB.MeterType <> "" Then JobDetailCells.TerminalB.MeterType.Value = thisWorkbook.JobDetailInfo.TerminalB.MeterType
            If thisWorkbook.JobDetailInfo.TerminalB.CalYN <> "" Then JobDetailCells.TerminalB.CalYN.Value = thisWorkbook.JobDetailInfo.TerminalB.CalYN
            If thisWorkbook.JobDetailInfo.TerminalB.OperatorName <> "" Then JobDetailCells.TerminalB.OperatorName.Value = thisWorkbook.JobDetailInfo.TerminalB.OperatorName

        Catch ex As Exception
            GerrorMessenger(ModNum, 49, ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Runs only while the net meter link is up; with no link, the serial-number cells keep their
    ''' current values. The local meter's serial goes to the terminal given by ConnectedMeter, and
    ''' the remote unit's serial goes into the opposite terminal's SourceSN. Any ConnectedMeter
    ''' value other than 1 is treated as the meter being at terminal B.
    ''' </summary>
    Public Sub UpdateMeterNo()

        Try

            If thisWorkbook.m_tester.netMeter.LinkState Then
                If thisWorkbook.m_Settings.ConnectedMeter = 1 Then
                    JobDetailCells.TerminalA.MeterSN.Value = thisWorkbook.m_tester.MeterSerialNo
                    JobDetailCells.TerminalB.SourceSN.Value = GetRemoteSN()
                Else
                    JobDetailCells.TerminalB.MeterSN.Value = thisWorkbook.m_tester.MeterSerialNo
                    JobDetailCells.TerminalA.SourceSN.Value = GetRemoteSN()
                End If
            End If

        Catch ex As Exception
            GerrorMessenger(ModNum, 50, ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Writes the full terminal names into the job cells, then writes truncated copies into columns
    ''' A and B of the row above m_DataRow. For example, with m_DataRow 10 and NumCharDisplay 8,
    ''' "Exchange North" goes to A9 as "Exchange".
    ''' </summary>
    Public Sub UpdateTerminals()

        With thisWorkbook.m_Settings
            Try
                JobDetailCells.TerminalA.TerminalName.Value = .TerminalA.TerminalName
                JobDetailCells.TerminalB.TerminalName.Value = .TerminalB.TerminalName

                ' Update Terminal Names
                Dim rangeTermNames As Excel.Range
                ' This depends on m_DataRow being at least 2. A value of 1 gives address "A0",
                ' which makes Range throw; the exception is reported under 51.
                rangeTermNames = m_LDSheet.Range("A" & (m_DataRow - 1))
                If Not rangeTermNames Is Nothing Then
                    rangeTermNames.Value = Left(.TerminalA.TerminalName, .NumCharDisplay)
                    rangeTermNames.Offset(0, 1).Value = Left(.TerminalB.TerminalName, .NumCharDisplay)
                End If

            Catch ex As Exception
                GerrorMessenger(ModNum, 51, ex.Message)
            End Try
        End With

    End Sub

    ''' <summary>
    ''' The standard and propagation-delay cells are reset before the guarded block. They therefore
    ''' show blank and "--" whenever no standard is selected or the lookup fails.
    ''' </summary>
    Public Sub UpdateDiagram()
        ' updates Cable diagram details.
        m_LDSheet.Range(conStandard).Value = ""
        m_LDSheet.Range(conPropDelay).Value = "--"

        Try
            ' A negative iStandardIndex means no standard is selected, so both cells keep their
            ' reset values.
            If thisWorkbook.m_Settings.PassFail.iStandardIndex >= 0 Then
                Dim Standard As LTStandards = thisWorkbook.m_uimanager.GetStandard(thisWorkbook.m_Settings.PassFail.iStandardIndex)
                ' add a space before the std name to detect the tilting from the table
                If thisWorkbook.m_Settings.PassFail.PassFailFormula = 0 Then m_LDSheet.Range(conStandard).Value = "   " & Standard.StandardName
                ' Only a positive delay replaces "--". The "#.#" format rounds to one decimal and
                ' drops a leading zero, so 4.87 shows as "4.9" and 0.5 shows as ".5".
                If thisWorkbook.m_CableDetails.PropagationDelay > 0.0# Then m_LDSheet.Range(conPropDelay).Value = Format(thisWorkbook.m_CableDetails.PropagationDelay, "#.#")
            End If
        Catch ex As Exception
        End Try

        Try
            ' This second block runs even when the standard lookup above failed, because that
            ' block discards its own exceptions.
            m_LDSheet.Range(conFibreCount).Value = thisWorkbook.m_CableDetails.FibreCount
            m_LDSheet.Range(conFibreType).Value = thisWorkbook.m_CableDetails.FibreType
            m_LDSheet.Range(conConnectorTypeA).Value = thisWorkbook.m_CableDetails.ConnectorTypeA
            m_LDSheet.Range(conConnectorTypeB).Value = thisWorkbook.m_CableDetails.ConnectorTypeB
            m_LDSheet.Range(conCableLength).Value = thisWorkbook.m_CableDetails.FibreCableLength

            With thisWorkbook.m_Settings
                m_LDSheet.Range(conTerminalNameA).Value = Left(.TerminalA.TerminalName, .NumCharDisplay)
                m_LDSheet.Range(conTerminalNameB).Value = Left(.TerminalB.TerminalName, .NumCharDisplay)
            End With

            ' Both terminal cells start with the unlinked colour. When the meter link is up, they
            ' are recoloured with the A and B meter colours.
            m_LDSheet.Range(conTerminalNameA).Interior.ColorIndex = conMeterUnlinkColor
            m_LDSheet.Range(conTerminalNameB).Interior.ColorIndex = conMeterUnlinkColor
            If thisWorkbook.m_tester.netMeter.LinkState Then
                m_LDSheet.Range(conTerminalNameA).Interior.ColorIndex = ColorAMeter
                m_LDSheet.Range(conTerminalNameB).Interior.ColorIndex = ColorBMeter
            End If
            m_LDSheet.Range(conMeterLink).Value = m_LDctlToolbar.GetString("MeterLinkNone.Text")
            ' Both 'at' cells are cleared so that only the terminal chosen below shows the meter
            ' marker.
            m_LDSheet.Range(conMeterAtA).Value = ""     ' for now will reset 'At ?'
            m_LDSheet.Range(conMeterAtB).Value = ""
            m_LDSheet.Range(conReferenceTypeA).Value = ""   ' for now will reset 'Ref'
            m_LDSheet.Range(conReferenceTypeB).Value = ""


            ' Only the last decimal digit of TestDirections is used, and 3 is treated like 0. For
            ' example, 13 gives 3, which becomes 0 and shows two-way; 21 gives 1, which shows A to
            ' B; 5 falls to Case Else and shows none.
            Dim iTestDirection As Integer = thisWorkbook.m_Settings.TestDirections Mod 10
            If iTestDirection = 3 Then iTestDirection = 0
            Select Case iTestDirection
                Case 0
                    m_LDSheet.Range(conMeterLink).Value = m_LDctlToolbar.GetString("MeterLink2Way.Text")

                Case 1
                    m_LDSheet.Range(conMeterLink).Value = m_LDctlToolbar.GetString("MeterLinkAtoB.Text")

                Case 2
                    m_LDSheet.Range(conMeterLink).Value = m_LDctlToolbar.GetString("MeterLinkBtoA.Text")

                Case Else
                    m_LDSheet.Range(conMeterLink).Value = m_LDctlToolbar.GetString("MeterLinkNone.Text")
            End Select

            ' update 'at' fields
            Dim iTerminalCell As String = conReferenceTypeA
            ' The meter marker goes to the terminal where the meter is connected. A RefLocation of
            ' 2 puts the reference label at that same terminal; any other value puts it at the far
            ' terminal. For example, ConnectedMeter 1 with RefLocation 0 labels the B cell.
            If thisWorkbook.m_Settings.ConnectedMeter = 1 Then
                m_LDSheet.Range(conMeterAtA).Value = m_LDctlToolbar.GetString("LiveDataMsg18.Text") ' meter is at 'at'
                If thisWorkbook.m_Settings.RefLocation <> 2 Then iTerminalCell = conReferenceTypeB
            Else
                m_LDSheet.Range(conMeterAtB).Value = m_LDctlToolbar.GetString("LiveDataMsg18.Text") ' meter is at 'at'
                If thisWorkbook.m_Settings.RefLocation = 2 Then iTerminalCell = conReferenceTypeB
            End If
            ' The label combines the current ReferenceType value with the localized suffix text.
            m_LDSheet.Range(iTerminalCell).Value = ReferenceType.Value & " " & m_LDctlToolbar.GetString("LiveDataMsg24.Text")

        Catch ex As Exception
            ' Failures in the diagram block are reported under number 59. Cells written before the
            ' failure keep their new values.
            GerrorMessenger(ModNum, 59, ex.Message)
        End Try

    End Sub

End Class
End Namespace
