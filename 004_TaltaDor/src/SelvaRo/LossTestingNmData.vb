' Groups nine worksheet column objects that make up one loss-testing data block and exposes them
' through the ILossTestingNmData interface. The combined Range is either given directly or built
' as the union of the column ranges, so each column's range must be set before Range is assigned
' Nothing. Dispatch with a worksheet range hands each column only the cells of the target that
' fall inside it. Dispatch with a control name clears the whole block or one side's columns. The
' record-level members Open, Save, Print, Clear, Insert and Delete do nothing in this class.
Option Strict Off
Option Explicit On

Imports Excel = Microsoft.Office.Interop.Excel

Namespace SelvaRo
Public Class LossTestingNmData
    Implements LossTestingNm.ILossTestingNmData

    ''' <summary>
    ''' Combined area of all nine columns, used by the control-name Dispatch to clear the whole
    ''' block.
    ''' </summary>
    Private m_Range As Excel.Range
    ''' <summary>
    ''' Stored and returned as given; nothing in this class reads it.
    ''' </summary>
    Private m_Rows As Integer


    Public ReferenceA As LossTestingDataColumn
    Public ReferenceB As LossTestingDataColumn
    Public PowerA As LossTestingDataColumn
    Public PowerB As LossTestingDataColumn
    Public LinkLossAtoB As LossTestingDataColumn
    Public LinkLossBtoA As LossTestingDataColumn
    Public LinkLossAverage As LossTestingDataColumn
    Public ReturnLossA As LossTestingDataColumn
    Public ReturnLossB As LossTestingDataColumn

    Public Sub Open() Implements LossTestingNm.ILossTestingNmData.Open
        'Not implemented in column based object
    End Sub

    Public Sub Save() Implements LossTestingNm.ILossTestingNmData.Save
        'Not implemented in column based object
    End Sub

    Public Sub Print() Implements LossTestingNm.ILossTestingNmData.Print
        'Not implemented in column based object
    End Sub

    Public Sub Clear() Implements LossTestingNm.ILossTestingNmData.Clear
        'Not implemented in column based object
    End Sub

    Public Sub Insert() Implements LossTestingNm.ILossTestingNmData.Insert
        'Not implemented in column based object
    End Sub

    Public Sub Delete() Implements LossTestingNm.ILossTestingNmData.Delete
        'Not implemented in column based object
    End Sub

    Public Property Range() As Excel.Range Implements LossTestingNm.ILossTestingNmData.Range
        Get
            Range = m_Range
        End Get
        Set(ByVal Value As Excel.Range)
            ' If Union throws, the assignment never happens and m_Range keeps its previous value.
            Try
                ' Passing Nothing asks for the block area to be rebuilt from the columns, so every
                ' column's Range must already be set.
                If Value Is Nothing Then
                    m_Range = General.Application.Union( _
                        ReferenceA.Range, _
                        ReferenceB.Range, _
                        PowerA.Range, _
                        PowerB.Range, _
                        LinkLossAtoB.Range, _
                        LinkLossBtoA.Range, _
                        LinkLossAverage.Range, _
                        ReturnLossA.Range, _
                        ReturnLossB.Range)
                Else
                    m_Range = Value
                End If
            Catch e1 As ArgumentException
                'Probably ranges on different worksheets
            End Try
        End Set
    End Property

    Public Property Rows() As Integer Implements LossTestingNm.ILossTestingNmData.Rows
        Get
            Rows = m_Rows
        End Get
        Set(ByVal Value As Integer)
            m_Rows = Value
        End Set
    End Property

    ''' <summary>
    ''' Each Intersect returns Nothing when the target misses that column, so the column is skipped.
    ''' For example, a target row spanning the PowerA and PowerB columns sends PowerA only its own
    ''' cell and PowerB only its own cell. A single Try surrounds all nine steps, so an exception
    ''' stops the columns still to come.
    ''' </summary>
    Public Sub Dispatch(ByVal Target As Excel.Range) Implements LossTestingNm.ILossTestingNmData.Dispatch
        Dim nullRange As Excel.Range

        'The associated range is passed in as an argument
        Try
            'ReferenceA
            nullRange = General.Application.Intersect(Target, ReferenceA.Range)
            If Not nullRange Is Nothing Then
                ReferenceA.Dispatch(nullRange)
            End If

            'ReferenceB
            nullRange = General.Application.Intersect(Target, ReferenceB.Range)
            If Not nullRange Is Nothing Then
                ReferenceB.Dispatch(nullRange)
            End If

            'PowerA
            nullRange = General.Application.Intersect(Target, PowerA.Range)
            If Not nullRange Is Nothing Then
                PowerA.Dispatch(nullRange)
            End If

            'PowerB
            nullRange = General.Application.Intersect(Target, PowerB.Range)
            If Not nullRange Is Nothing Then
                PowerB.Dispatch(nullRange)
            End If

            'LinkLossAtoB
            nullRange = General.Application.Intersect(Target, LinkLossAtoB.Range)
            If Not nullRange Is Nothing Then
                LinkLossAtoB.Dispatch(nullRange)
            End If

            'LinkLossBtoA
            nullRange = General.Application.Intersect(Target, LinkLossBtoA.Range)
            If Not nullRange Is Nothing Then
                LinkLossBtoA.Dispatch(nullRange)
            End If

            'LinkLossAverage
            nullRange = General.Application.Intersect(Target, LinkLossAverage.Range)
            If Not nullRange Is Nothing Then
                LinkLossAverage.Dispatch(nullRange)
            End If

            'ReturnLossA
            nullRange = General.Application.Intersect(Target, ReturnLossA.Range)
            If Not nullRange Is Nothing Then
                ReturnLossA.Dispatch(nullRange)
            End If

            'ReturnLossB
            nullRange = General.Application.Intersect(Target, ReturnLossB.Range)
            If Not nullRange Is Nothing Then
                ReturnLossB.Dispatch(nullRange)
            End If
        Catch e1 As ArgumentException
            'Probably ranges on different worksheets
        Catch e2 As ArgumentNullException
            'ignore
        Catch e3 As ArgumentOutOfRangeException
            'ignore
        End Try
    End Sub

    ''' <summary>
    ''' The names are looked up through General.m_tester.LegacyError each time. The first Case that
    ''' matches wins, and an unmatched name does nothing. The two whole-block cases need m_Range to
    ''' have been set first.
    ''' </summary>
    Public Sub Dispatch(ByVal CtrlName As String) Implements LossTestingNm.ILossTestingNmData.Dispatch
        'Called with the name of the control that invoked the calling subroutine
        Select Case CtrlName
            Case General.m_tester.LegacyError(1002243, 28)
                m_Range.ClearContents()
            Case General.m_tester.LegacyError(1002243, 30)
                m_Range.ClearContents()
            Case General.m_tester.LegacyError(1002243, 31)
                ' This case clears the A-side reference and power columns together with both
                ' return-loss columns. The link-loss columns are left untouched.
                PowerA.Range.ClearContents()
                ReferenceA.Range.ClearContents()
                ReturnLossA.Range.ClearContents()
                ReturnLossB.Range.ClearContents()
            Case General.m_tester.LegacyError(1002243, 32)
                ' This case mirrors the previous one for the B side and also clears both
                ' return-loss columns.
                PowerB.Range.ClearContents()
                ReferenceB.Range.ClearContents()
                ReturnLossA.Range.ClearContents()
                ReturnLossB.Range.ClearContents()
        End Select
    End Sub

    'End Interface Support ****************************************************

    Public Sub New()
        ' Each column starts with no range of its own. The owner must assign column ranges before
        ' using Range or Dispatch.
        ReferenceA = New LossTestingDataColumn
        ReferenceB = New LossTestingDataColumn
        PowerA = New LossTestingDataColumn
        PowerB = New LossTestingDataColumn
        LinkLossAtoB = New LossTestingDataColumn
        LinkLossBtoA = New LossTestingDataColumn
        LinkLossAverage = New LossTestingDataColumn
        ReturnLossA = New LossTestingDataColumn
        ReturnLossB = New LossTestingDataColumn
    End Sub
End Class
End Namespace
