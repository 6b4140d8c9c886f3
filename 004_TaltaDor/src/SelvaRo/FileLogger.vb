' Keeps a measurement log in a file through Visual Basic's numbered-file functions: a header
' record at the start holds the settings and the point count, and one record per reading follows
' it. OpenLog creates the file and writes the header. SaveLogPoint appends a point and rewrites
' the header so its count stays current, and UnSaveLogPoint steps back over the last point.
' ReOpenLog opens an existing file read-only and restores the public settings from its header once
' the user confirms, and GetLogPoint then reads the points in order. The file number, the current
' position and the count are shared, so the write methods only make sense after OpenLog and
' GetLogPoint only after ReOpenLog.
Option Strict Off
Option Explicit On 

Imports System.IO




Namespace SelvaRo
Public Class FileLogger
    Implements IDisposable

    ''' <summary>
    ''' One reading as stored in the file. FilePut and FileGet move the fields in declaration order,
    ''' so the two must stay in step with each other and with files already written.
    ''' </summary>
    Private Class typDataPoint
        <VBFixedString(8)> _
            Public Index As String
        <VBFixedString(10)> _
            Public LogTime As String
        <VBFixedString(10)> _
            Public LogData As String
        <VBFixedString(2)> _
            Public EOL As String

        Public Sub FilePut(ByVal FileNumber As Integer)

            Microsoft.VisualBasic.FilePut(FileNumber, Index)
            Microsoft.VisualBasic.FilePut(FileNumber, LogTime)
            Microsoft.VisualBasic.FilePut(FileNumber, LogData)
            Microsoft.VisualBasic.FilePut(FileNumber, EOL)

        End Sub

        Public Sub FileGet(ByVal FileNumber As Integer)

            Microsoft.VisualBasic.FileGet(FileNumber, Index)
            Microsoft.VisualBasic.FileGet(FileNumber, LogTime)
            Microsoft.VisualBasic.FileGet(FileNumber, LogData)
            Microsoft.VisualBasic.FileGet(FileNumber, EOL)

        End Sub

    End Class

    ''' <summary>
    ''' Header record, written at position 1. The field order in FilePut and FileGet defines the
    ''' layout that ReOpenLog reads back.
    ''' </summary>
    Private Class typStartRec
        <VBFixedString(12)> _
            Public Version As String
        <VBFixedString(16)> _
            Public LogDate As String
        <VBFixedString(8)> _
            Public Lambda As String
        <VBFixedString(10)> _
            Public Count As String
        <VBFixedString(2)> _
            Public EOL1 As String
        <VBFixedString(3)> _
            Public Relative As String
        <VBFixedString(8)> _
            Public Reference As String
        <VBFixedString(80)> _
            Public Description As String
        <VBFixedString(2)> _
            Public EOL2 As String

        Public Sub FilePut(ByVal FileNumber As Integer)

            Microsoft.VisualBasic.FilePut(FileNumber, Version)
            Microsoft.VisualBasic.FilePut(FileNumber, LogDate)
            Microsoft.VisualBasic.FilePut(FileNumber, Lambda)
            Microsoft.VisualBasic.FilePut(FileNumber, Count)
            Microsoft.VisualBasic.FilePut(FileNumber, EOL1)
            Microsoft.VisualBasic.FilePut(FileNumber, Relative)
            Microsoft.VisualBasic.FilePut(FileNumber, Reference)
            Microsoft.VisualBasic.FilePut(FileNumber, Description)
            Microsoft.VisualBasic.FilePut(FileNumber, EOL2)

        End Sub

        Public Sub FileGet(ByVal FileNumber As Integer)

            Microsoft.VisualBasic.FileGet(FileNumber, Version)
            Microsoft.VisualBasic.FileGet(FileNumber, LogDate)
            Microsoft.VisualBasic.FileGet(FileNumber, Lambda)
            Microsoft.VisualBasic.FileGet(FileNumber, Count)
            Microsoft.VisualBasic.FileGet(FileNumber, EOL1)
            Microsoft.VisualBasic.FileGet(FileNumber, Relative)
            Microsoft.VisualBasic.FileGet(FileNumber, Reference)
            Microsoft.VisualBasic.FileGet(FileNumber, Description)
            Microsoft.VisualBasic.FileGet(FileNumber, EOL2)

        End Sub

    End Class

#Region "Class variables"

    ''' <summary>
    ''' File number from FreeFile. It stays 0 until OpenLog or ReOpenLog runs, and Dispose closes it
    ''' only when it is above 0.
    ''' </summary>
    Private m_File As Integer = 0
    ''' <summary>
    ''' Length from LOF, set only by ReOpenLog. GetLogPoint uses it as its end-of-data limit.
    ''' </summary>
    Private m_FileSize As Long
    ''' <summary>
    ''' Every read and write method checks this flag and silently does nothing while it is False.
    ''' </summary>
    Private m_Open As Boolean = False
    ''' <summary>
    ''' Number of points saved since OpenLog, mirrored into the header's Count field.
    ''' </summary>
    Private m_Count As Long = 0
    Private m_Point As New typDataPoint
    Private m_StartRec As New typStartRec
    ''' <summary>
    ''' How far Seek advances over one point record. It is measured on the first SaveLogPoint while
    ''' still 0, and UnSaveLogPoint steps back by it.
    ''' </summary>
    Private m_RecSize As Integer = 0

#End Region

#Region "Public variables"

    Public ReferencePower As Double
    Public RelativeMode As Boolean
    Public WaveLength As Integer
    Public LogDate As String
    Public LogSize As Integer
    Public Description As String

#End Region

#Region "Property procedures"

    ''' <summary>
    ''' The setter discards its value, so the count changes only through OpenLog, SaveLogPoint and
    ''' UnSaveLogPoint.
    ''' </summary>
    Public Property Count() As Long
        Get
            Count = m_Count
        End Get
        Set(ByVal Value As Long)
        End Set
    End Property

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Returns True only when the file was created and the header written; otherwise the logger is
    ''' left closed. The header takes WaveLength, RelativeMode, ReferencePower and Description as
    ''' they are set before the call.
    ''' </summary>
    Public Function OpenLog(ByVal strFile As String) As Boolean

        Dim LenDesc As Long
        Try
            OpenLog = False
            m_StartRec.Version = "KI-Log 2.0"
            m_StartRec.LogDate = Format(Today(), "dd-MMM-yyyy")
            m_StartRec.Lambda = CType(WaveLength, String)
            m_Count = 0
            m_StartRec.Count = CType(0, String)
            m_StartRec.EOL1 = vbCrLf
            m_StartRec.EOL2 = vbCrLf
            m_StartRec.Relative = IIf(RelativeMode, "Yes", "No")
            m_StartRec.Reference = CType(ReferencePower, String)
            LenDesc = CLng(Len(Description))
            ' Forces Description to exactly 80 characters; for example, a 5-character text gains
            ' 75 spaces. The public field itself is changed as well.
            If LenDesc > 80 Then Description = Left(Description, 80)
            If LenDesc < 80 Then Description = Description & Space(CInt(80 - LenDesc))
            m_StartRec.Description = Description

            ' Closes any previous log so the same logger can start a new file.
            If m_Open Then FileClose(m_File)
            m_File = FreeFile() ' Get unused file number.
            FileOpen(m_File, strFile, OpenMode.Output, OpenAccess.Write)
            ' Opening for Output and closing again creates the file, or empties an existing one,
            ' before it is reopened for record access.
            Write(m_File)
            FileClose(m_File)
            Try
                ' If writing the header fails, the inner handler closes the file number that was
                ' just opened.
                FileOpen(m_File, strFile, OpenMode.Random, OpenAccess.Write)
                m_StartRec.FilePut(m_File)
                m_Open = True
                OpenLog = True
            Catch ex As Exception
                FileClose(m_File)
                m_Open = False
            End Try
        Catch ex As Exception
            m_Open = False
        End Try

    End Function

    ''' <summary>
    ''' Stamps the reading with the current system time.
    ''' </summary>
    Public Sub LogPoint(ByVal Reading As Double)

        Dim strTime As String

        strTime = TimeString()
        SaveLogPoint(strTime, Reading)


    End Sub


    ''' <summary>
    ''' Does nothing unless a log is open. Errors are swallowed, so the caller gets no signal if a
    ''' write fails.
    ''' </summary>
    Public Sub SaveLogPoint(ByVal strTime As String, ByVal Reading As Double)

        Try
            Dim lngPosIn As Long

            If m_Open = False Then
                Exit Sub
            End If
            ' The index is zero-based because it is taken before m_Count is incremented.
            m_Point.Index = CType(m_Count, String)
            m_Point.LogTime = strTime
            ' Keeps two decimals; for example, 3.14159 becomes "3.14" and 12345.678 becomes
            ' "12345.68".
            m_Point.LogData = Format(Reading, "###0.00")
            m_Point.EOL = vbCrLf
            lngPosIn = Seek(m_File)
            m_Point.FilePut(m_File)
            m_Count += 1
            ' The record size is measured once, from how far Seek moved during the write.
            If m_RecSize = 0 Then m_RecSize = CType(Seek(m_File) - lngPosIn, Integer)
            lngPosIn = Seek(m_File)
            ' Returns to the header to store the new count, then moves back to the end so the next
            ' point is appended.
            Seek(m_File, 1)
            m_StartRec.Count = CType(m_Count, String)
            m_StartRec.FilePut(m_File)
            Seek(m_File, lngPosIn)
        Catch ex As Exception

        End Try

    End Sub


    ''' <summary>
    ''' Removes the last point only logically. The header count drops by one, and the position moves
    ''' back one record so that the next SaveLogPoint overwrites it. There is no effect when the
    ''' count is already 0.
    ''' </summary>
    Public Sub UnSaveLogPoint()

        Try
            Dim lngPosIn As Long

            If m_Open = False Then
                Exit Sub
            End If
            If m_Count <= 0 Then Exit Sub
            lngPosIn = Seek(m_File)
            m_Count -= 1
            Seek(m_File, 1)
            m_StartRec.Count = CType(m_Count, String)
            m_StartRec.FilePut(m_File)
            ' The position before the call minus one record is where the last point started.
            Seek(m_File, lngPosIn - m_RecSize)
        Catch ex As Exception

        End Try

    End Sub


    ''' <summary>
    ''' Returns the header's point count. It returns 0 when the file is rejected, the user cancels
    ''' or an error occurs, and in those cases the logger stays closed.
    ''' </summary>
    Public Function ReOpenLog(ByVal strFile As String) As Long


        Dim lngNumber As Long

        Try
            ReOpenLog = 0
            If m_Open Then FileClose(m_File)
            m_Open = False
            m_File = FreeFile() ' Get unused file number.
            FileOpen(m_File, strFile, OpenMode.Random, OpenAccess.Read)
            m_StartRec.FileGet(m_File)
            ' A file is rejected if its header count is not positive or its version text differs
            ' from the one OpenLog writes.
            If (Val(m_StartRec.Count) <= 0 Or Trim(m_StartRec.Version) <> "KI-Log 2.0") Then
                FileClose(m_File)
                WelsaNix.General.GerrorMessenger(13, 4, TaltaDor.ThisWorkbook.m_tester.LegacyError(1013041, 1))
                Exit Function
            End If
            ' Style 1 shows OK and Cancel, and the prompt shows the description, date and count
            ' for the user to confirm.
            lngNumber = MsgBox(Trim(Left(m_StartRec.Description, 78)) & vbCrLf & TaltaDor.ThisWorkbook.m_tester.LegacyError(1013041, 2) & m_StartRec.LogDate & TaltaDor.ThisWorkbook.m_tester.LegacyError(1013041, 3) & m_StartRec.Count, 1, TaltaDor.ThisWorkbook.m_tester.LegacyError(1013041, 4) & strFile)
            ' MsgBox returns 1 for OK; any other answer abandons the reopen.
            If lngNumber <> 1 Then
                FileClose(m_File)
                Exit Function
            End If

            ' Copies the header fields back into the public settings, so callers see the values
            ' the log was recorded with.
            WaveLength = CType(Val(m_StartRec.Lambda), Integer)
            LogDate = Trim(m_StartRec.LogDate)
            Description = Trim(m_StartRec.Description)
            ReferencePower = WelsaNix.General.DVal(m_StartRec.Reference)
            RelativeMode = Trim(m_StartRec.Relative) = "Yes"
            ReOpenLog = CType(Val(m_StartRec.Count), Long)
            m_FileSize = LOF(m_File)
            m_Open = True
        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' Reads the next point from the current position, which after ReOpenLog is just past the
    ''' header. Returns False when no log is open, when the position is past the file length or when
    ''' the read fails. The stop test uses the file length, not the header count, and the stored
    ''' Index is read but not returned.
    ''' </summary>
    Public Function GetLogPoint(ByRef strTime As String, ByRef dblPoint As Double) As Boolean

        GetLogPoint = False

        If m_Open = False Then
            Exit Function
        End If

        If Seek(m_File) > m_FileSize Then
            Exit Function
        End If

        Try
            m_Point.FileGet(m_File)
            strTime = m_Point.LogTime
            dblPoint = WelsaNix.General.DVal(m_Point.LogData)
            GetLogPoint = True
        Catch ex As Exception

        End Try

    End Function

#End Region


#Region " IDisposable Support "

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub


    ''' <summary>
    ''' When disposing is True, the open file number is closed and any error is ignored. The record
    ''' objects are released in either case.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            Try
                If m_File > 0 Then FileClose(m_File)
            Catch ex As Exception
            End Try
        End If

        m_Point = Nothing
        m_StartRec = Nothing
    End Sub

#End Region

End Class
End Namespace
