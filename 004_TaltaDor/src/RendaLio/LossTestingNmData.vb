' Models a worksheet section as named data columns that each hold an Excel range, and routes sheet
' events to them. LossTestingDataColumn builds a vertical range from a column letter, top row and
' row count through the shared KitsApplication object, and keeps whatever range it is given.
' LossTestingNm only nests three interfaces for the header, data and results sections, and three
' classes implement them. LossTestingNmData owns nine columns whose ranges must be assigned before
' its Range setter can union them or its Dispatch methods can intersect or clear them. Changed
' cells are split by column through Intersect, and control names pick which column groups get
' cleared.
#Region "Imports"

Imports Microsoft.Office.Interop
Imports System.Windows.Forms

#End Region

Namespace RendaLio
Public Class LossTestingDataColumn
    ''' <summary>
    ''' Builds the range from the top cell down Rows cells, e.g. ("B", "5", 3) gives B5 and
    ''' Offset(2, 0) = B7, so B5:B7; Rows of 1 yields just B5, and Rows of 0 gives Offset(-1, 0), so
    ''' B4:B5. The result is only returned, so a caller must assign it to Range itself.
    ''' </summary>
    Function [Column](ByVal strCol As String, ByVal strTopRow As String, ByVal Rows As Integer) As Excel.Range
        ' Define a column of data
        Dim Cell1 As Excel.Range

        Cell1 = TaltaDor.General.KitsApplication.Range(strCol & strTopRow)
        [Column] = TaltaDor.General.KitsApplication.Range(Cell1, Cell1.Offset(Rows - 1, 0))
    End Function

    ''' <summary>
    ''' Backing store for Range; stays Nothing until assigned, and LossTestingNmData reads it
    ''' through Range for Union, Intersect and ClearContents.
    ''' </summary>
    Dim m_Range As Excel.Range

    Property Range() As Excel.Range
        ' Intent: Set or return column data as a range
        Set(ByVal Value As Excel.Range)

            m_Range = Value
        End Set
        Get

            Range = m_Range
        End Get
    End Property

    ''' <summary>
    ''' Called by LossTestingNmData.Dispatch with only the cells of a changed range that overlap
    ''' this column.
    ''' </summary>
    Sub Dispatch(ByVal Target As Excel.Range)
        ' Intent: Dispatch changes to a data item
    End Sub
End Class
Public Class LossTestingNm
    ' -------------------------------------------------------------
    ' Intent: Provide WorkSheet Behavior For the LossTesting Sheet
    '         Implemeted as several classes to provde for better grouping
    '         of actions and Dispatch for Change, Selection and Calculate
    ' -------------------------------------------------------------
    Public Interface ILossTestingNmHeader
        Sub Open()
        Sub Save()
        Sub Print()
        Sub Clear()
    End Interface
    ''' <summary>
    ''' Unlike the header contract, the data contract adds Insert and Delete, two Dispatch overloads
    ''' (changed cells or a control name), and Range and Rows properties.
    ''' </summary>
    Public Interface ILossTestingNmData
        Sub Open()
        Sub Save()
        Sub Print()
        Sub Clear()
        Sub Insert()
        Sub Delete()
        Sub Dispatch(ByVal Target As Excel.Range)
        Sub Dispatch(ByVal CtrlName As String)
        Property Range() As Excel.Range
        Property Rows() As Integer
    End Interface
    Public Interface ILossTestingNmResults
        Sub Open()
        Sub Save()
        Sub Print()
        Sub Clear()
        Sub Insert()
        Sub Delete()
    End Interface
End Class
Public Class LossTestingNmHeader
    Implements LossTestingNm.ILossTestingNmHeader
    ' -------------------------------------------------------------
    ' Intent: Provide WorkSheet Behavior For the LossTesting Header
    ' -------------------------------------------------------------
    Sub Open() Implements LossTestingNm.ILossTestingNmHeader.Open
    End Sub
    Sub Save() Implements LossTestingNm.ILossTestingNmHeader.Save
    End Sub
    Sub Print() Implements LossTestingNm.ILossTestingNmHeader.Print
    End Sub
    Sub Clear() Implements LossTestingNm.ILossTestingNmHeader.Clear
    End Sub
End Class
Public Class LossTestingNmResults
    Implements LossTestingNm.ILossTestingNmResults
    ' -------------------------------------------------------------
    ' Intent: Provide WorkSheet Behavior For the LossTesting Results
    ' -------------------------------------------------------------
    Public PassFail As LossTestingDataColumn
    ''' <summary>
    ''' Unlike the data columns, PassFail and MinMargin are declared without New, so they stay
    ''' Nothing until a caller assigns them.
    ''' </summary>
    Public MinMargin As LossTestingDataColumn

    Sub Open() Implements LossTestingNm.ILossTestingNmResults.Open
    End Sub
    Sub Save() Implements LossTestingNm.ILossTestingNmResults.Save
    End Sub
    Sub Print() Implements LossTestingNm.ILossTestingNmResults.Print
    End Sub
    Sub Clear() Implements LossTestingNm.ILossTestingNmResults.Clear
    End Sub
    Sub Insert() Implements LossTestingNm.ILossTestingNmResults.Insert
    End Sub
    Sub Delete() Implements LossTestingNm.ILossTestingNmResults.Delete
    End Sub
End Class
Public Class LossTestingNmData
    Implements LossTestingNm.ILossTestingNmData
    ' -------------------------------------------------------------
    ' Intent: Provide WorkSheet Behavior For the LossTesting Data
    ' -------------------------------------------------------------
    Public ReferenceA As New LossTestingDataColumn
    ''' <summary>
    ''' Each column object exists once this class is constructed, but its Range is Nothing until a
    ''' caller assigns it.
    ''' </summary>
    Public ReferenceB As New LossTestingDataColumn
    Public PowerA As New LossTestingDataColumn
    Public PowerB As New LossTestingDataColumn
    Public LinkLossAtoB As New LossTestingDataColumn
    Public LinkLossBtoA As New LossTestingDataColumn
    Public LinkLossAverage As New LossTestingDataColumn
    Public ReturnLossA As New LossTestingDataColumn
    Public ReturnLossB As New LossTestingDataColumn


    Sub Open() Implements LossTestingNm.ILossTestingNmData.Open
    End Sub
    Sub Save() Implements LossTestingNm.ILossTestingNmData.Save
    End Sub
    Sub Print() Implements LossTestingNm.ILossTestingNmData.Print
    End Sub
    Sub Clear() Implements LossTestingNm.ILossTestingNmData.Clear
    End Sub
    Sub Insert() Implements LossTestingNm.ILossTestingNmData.Insert
        ' -----------------------------------
        ' Intent: Insert Data based on form input
    End Sub
    Sub Delete() Implements LossTestingNm.ILossTestingNmData.Delete
        ' -----------------------------------
        ' Intent: Delete Data base on form input
    End Sub
    ''' <summary>
    ''' Holds either the range given to the setter or the union of all nine column ranges.
    ''' </summary>
    Dim m_Range As Excel.Range
    Property Range() As Excel.Range Implements LossTestingNm.ILossTestingNmData.Range
        ' Intent: Find indices for the range object to test
        Set(ByVal Value As Excel.Range)
            Try
                ' Passing Nothing asks for the union of the nine column ranges, so they should be
                ' assigned first; if that call raises an ArgumentException it is swallowed and
                ' m_Range keeps its previous value.
                If Value Is Nothing Then
                    m_Range = TaltaDor.General.KitsApplication.Union(ReferenceA.Range, ReferenceB.Range, PowerA.Range, PowerB.Range, LinkLossAtoB.Range, LinkLossBtoA.Range, LinkLossAverage.Range, _
                        ReturnLossA.Range, ReturnLossB.Range)
                Else
                    m_Range = Value
                End If
            Catch ArgEx As ArgumentException
                ' Ignore it
            End Try
        End Set
        Get
            ' Return the patern of indices covered by the range object
            Range = m_Range
        End Get
    End Property

    Dim m_Rows As Integer
    ''' <summary>
    ''' Stored on its own; setting Rows neither reads nor resizes Range.
    ''' </summary>
    Property Rows() As Integer Implements LossTestingNm.ILossTestingNmData.Rows
        ' Intent: Return number of rows in Range
        Set(ByVal Value As Integer)
            m_Rows = Value
        End Set
        Get
            Rows = m_Rows
        End Get
    End Property
    ''' <summary>
    ''' Splits a changed range among the nine columns in fixed order from ReferenceA to ReturnLossB,
    ''' so a target spanning several columns dispatches to each of them; e.g. with ReferenceA at
    ''' B5:B7, a target B6:C6 sends just B6 to ReferenceA.
    ''' </summary>
    Sub Dispatch(ByVal Target As Excel.Range) Implements LossTestingNm.ILossTestingNmData.Dispatch
        ' Intent: Process change to a Column
        ' Bail if unexpected data passed in 
        Try
            Dim Intersection As Excel.Range
            ' Bail if unexpected data passed in
            Intersection = TaltaDor.General.KitsApplication.Intersect(Target, Me.ReferenceA.Range)
            ' Intersect returns Nothing when the target misses the column, so that column is
            ' skipped.
            If Not Intersection Is Nothing Then ReferenceA.Dispatch(Intersection)
            Intersection = TaltaDor.General.KitsApplication.Intersect(Target, Me.ReferenceB.Range)
            If Not Intersection Is Nothing Then ReferenceB.Dispatch(Intersection)
            Intersection = TaltaDor.General.KitsApplication.Intersect(Target, Me.PowerA.Range)
            If Not Intersection Is Nothing Then PowerA.Dispatch(Intersection)
            Intersection = TaltaDor.General.KitsApplication.Intersect(Target, Me.PowerB.Range)
            If Not Intersection Is Nothing Then PowerB.Dispatch(Intersection)
            Intersection = TaltaDor.General.KitsApplication.Intersect(Target, Me.LinkLossAtoB.Range)
            If Not Intersection Is Nothing Then LinkLossAtoB.Dispatch(Intersection)
            Intersection = TaltaDor.General.KitsApplication.Intersect(Target, Me.LinkLossBtoA.Range)
            If Not Intersection Is Nothing Then LinkLossBtoA.Dispatch(Intersection)
            Intersection = TaltaDor.General.KitsApplication.Intersect(Target, Me.LinkLossAverage.Range)
            If Not Intersection Is Nothing Then LinkLossAverage.Dispatch(Intersection)
            Intersection = TaltaDor.General.KitsApplication.Intersect(Target, Me.ReturnLossA.Range)
            If Not Intersection Is Nothing Then ReturnLossA.Dispatch(Intersection)
            Intersection = TaltaDor.General.KitsApplication.Intersect(Target, Me.ReturnLossB.Range)
            If Not Intersection Is Nothing Then ReturnLossB.Dispatch(Intersection)
        Catch ArgEx As System.ArgumentException
            ' Exceptions are only written to debug output, so any column after the one that threw
            ' is not dispatched for this event.
            Debug.WriteLine("LossTestingNmData Dispatch: " & ArgEx.Message)
        Catch ArgOORx As System.ArgumentOutOfRangeException
            Debug.WriteLine("LossTestingNmData Dispatch: " & ArgOORx.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Compares CtrlName with strings returned by LegacyError for fixed arguments; the first
    ''' matching case wins, and a name matching none does nothing.
    ''' </summary>
    Sub Dispatch(ByVal CtrlName As String) Implements LossTestingNm.ILossTestingNmData.Dispatch
        Select Case CtrlName
            ' Both of the first two cases clear the whole combined m_Range, so Range must have
            ' been set beforehand.
            Case TaltaDor.ThisWorkbook.m_tester.LegacyError(1002243, 28)
                Me.m_Range.ClearContents
            Case TaltaDor.ThisWorkbook.m_tester.LegacyError(1002243, 30)
                Me.m_Range.ClearContents
            ' Clears the A-side reference and power columns, and both return-loss columns.
            Case TaltaDor.ThisWorkbook.m_tester.LegacyError(1002243, 31)
                Me.PowerA.Range.ClearContents
                Me.ReferenceA.Range.ClearContents
                Me.ReturnLossA.Range.ClearContents
                Me.ReturnLossB.Range.ClearContents
            ' B-side counterpart of the previous case; both return-loss columns are cleared here
            ' as well.
            Case TaltaDor.ThisWorkbook.m_tester.LegacyError(1002243, 32)
                Me.PowerB.Range.ClearContents
                Me.ReferenceB.Range.ClearContents
                Me.ReturnLossA.Range.ClearContents
                Me.ReturnLossB.Range.ClearContents
        End Select
    End Sub
End Class
End Namespace
