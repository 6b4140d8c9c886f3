' Assembles, as text, a spreadsheet formula for the maximum allowed loss on one row for wavelength
' index i. It adds an optional K factor to fibre, splice, connector and device terms, each a
' pass/fail setting times a count. Counts taken from cells enter as references, so the sheet
' recalculates them, while the device count enters as a fixed number.
Imports LanreLix.DriverStructures
Imports LanreLix.Constants
Imports KIDrivers.DriverFunctions
Imports WelsaNix.General
Imports KIDrivers
Imports Excel = Microsoft.Office.Interop.Excel
Imports TaltaDor.O2T

Namespace TaltaDor
Partial Public Class LiveDatacells

#Region "Build Test Result Formula"
    ''' <summary>
    ''' Builds the default Test Result formula based on User Settings.
    ''' </summary>
    Private Function BuildTestResultMaxLoss(ByVal i As Integer, ByVal iRow As Integer) As String
        Dim Formula As String = ""
        ' Returned as it stands if any step throws, after the error is reported.
        BuildTestResultMaxLoss = ""
        Try

            ' Raw connector count less two; for example, 1 connector gives -1, which selects the
            ' zero connector term below.
            Dim NumConnectors As Integer = CInt(NumberConnectors.Range(iRow, 1).Value) - 2
            Dim bConn, bKnoKn As Boolean
            Dim dKFac As Double = BuildKFactor(bKnoKn, bConn)
            If dKFac > 0 Then
                Formula &= ThisWorkbook.f.Num(dKFac) & "+"
            End If
            Formula &= ThisWorkbook.f.Num(ThisWorkbook.m_Settings.PassFail.WL(i).FA)
            Formula &= ThisWorkbook.f.UnitConvert
            Formula &= "*" & FilterRow(FibreLength.Range(iRow, 1).address) & "+"
            Formula &= ThisWorkbook.f.Num(ThisWorkbook.m_Settings.PassFail.SL) & "*" & _
                FilterRow(NumberSplices.Range(iRow, 1).address) & "+"
            ' With both flags True, as left by BuildKFactor, every connector is counted; otherwise
            ' two are excluded.
            If bConn And bKnoKn Then
                Formula &= ThisWorkbook.f.Num(ThisWorkbook.m_Settings.PassFail.CL) & "*" & _
                    FilterRow(NumberConnectors.Range(iRow, 1).address) & "+"
            ElseIf NumConnectors >= 0 Then
                Formula &= ThisWorkbook.f.Num(ThisWorkbook.m_Settings.PassFail.CL) & "*(" & _
                    FilterRow(NumberConnectors.Range(iRow, 1).address) & "-2)+"
            Else
                Formula &= ThisWorkbook.f.Num(ThisWorkbook.m_Settings.PassFail.CL) & "*0+"
            End If
            ' The device count is written as a constant, so later changes need the formula
            ' rebuilt.
            Formula &= ThisWorkbook.f.Num(ThisWorkbook.m_Settings.PassFail.DL) & "*" & CStr(ThisWorkbook.m_CableDetails.NumberOfDevices)
            BuildTestResultMaxLoss = Formula
        Catch ex As Exception
            GerrorMessenger(ModNum, 94, ex.Message)
        End Try
    End Function
#End Region

End Class
End Namespace
