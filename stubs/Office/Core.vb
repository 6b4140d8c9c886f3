' Stands in for Office's command bars (Microsoft.Office.Core): the bars, buttons and popups the add-in adds.
Imports System.Runtime.InteropServices

Namespace Microsoft.Office.Core
    Public Enum MsoControlType
        msoControlButton = 1
        msoControlPopup = 10
    End Enum
    Public Enum MsoButtonStyle
        msoButtonAutomatic = 0
        msoButtonIcon = 1
        msoButtonCaption = 2
        msoButtonIconAndCaption = 3
    End Enum
    Public Enum MsoBarPosition
        msoBarLeft = 0
        msoBarTop = 1
        msoBarRight = 2
        msoBarBottom = 3
        msoBarFloating = 4
        msoBarMenuBar = 6
    End Enum

    ''' <summary>The application's bars, by name or 1-based index.</summary>
    Public Class CommandBars
        Implements IEnumerable
        Private ReadOnly m_Bars As New List(Of CommandBar)

        Public Sub New()
            ' Only this one bar exists in the stub. Excel has many built-in bars, such as
            ' "Standard" or "Cell", and asking for one of those by name throws here.
            Add("Worksheet Menu Bar", MsoBarPosition.msoBarMenuBar)
        End Sub

        Default Public ReadOnly Property Item(Index As Object) As CommandBar
            Get
                If TypeOf Index Is String Then
                    For Each b In m_Bars
                        If String.Equals(b.Name, CStr(Index), StringComparison.OrdinalIgnoreCase) Then Return b
                    Next
                    Throw New COMException("Invalid procedure call or argument")
                End If
                ' An index outside 1 to Count surfaces as the list's ArgumentOutOfRangeException,
                ' not as a COM error as in Office.
                Return m_Bars(CInt(Index) - 1)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return m_Bars.Count
            End Get
        End Property

        Public Function Add(Optional Name As Object = Nothing, Optional Position As Object = Nothing, Optional MenuBar As Object = Nothing, Optional Temporary As Object = Nothing) As CommandBar
            Dim b As New CommandBar(Me) With {.Name = If(TypeOf Name Is String, CStr(Name), "Custom " & (m_Bars.Count + 1))}
            If TypeOf Position Is Integer OrElse TypeOf Position Is MsoBarPosition Then b.Position = CType(Position, MsoBarPosition)
            For Each o In m_Bars
                If String.Equals(o.Name, b.Name, StringComparison.OrdinalIgnoreCase) Then Throw New COMException("Invalid procedure call or argument")
            Next
            m_Bars.Add(b)
            Return b
        End Function

        Friend Sub Remove(b As CommandBar)
            m_Bars.Remove(b)
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return m_Bars.ToArray().GetEnumerator()
        End Function
    End Class

    Public Class CommandBar
        Private ReadOnly m_Parent As CommandBars
        Public Property Name As String
        Public Property Visible As Boolean
        Public Property Enabled As Boolean = True
        Public Property Position As MsoBarPosition = MsoBarPosition.msoBarTop
        Public ReadOnly Property Controls As New CommandBarControls(Me)

        ''' <summary>The bar's accessible children: its controls, and after them the bar's options button.</summary>
        Public ReadOnly Property accChildCount As Integer
            Get
                Return Controls.Count + 1
            End Get
        End Property

        Friend Sub New(parent As CommandBars)
            m_Parent = parent
        End Sub

        Public Sub Delete()
            m_Parent.Remove(Me)
        End Sub
    End Class

    ''' <summary>The controls of a bar or popup, by caption or 1-based index.</summary>
    Public Class CommandBarControls
        Implements IEnumerable
        Private ReadOnly m_Items As New List(Of CommandBarControl)
        Friend ReadOnly Parent As Object

        Friend Sub New(parent As Object)
            Me.Parent = parent
        End Sub

        Default Public ReadOnly Property Item(Index As Object) As CommandBarControl
            Get
                If TypeOf Index Is String Then
                    For Each c In m_Items
                        If String.Equals(c.Caption.Replace("&", ""), CStr(Index).Replace("&", ""), StringComparison.OrdinalIgnoreCase) Then Return c
                    Next
                    Throw New COMException("Invalid procedure call or argument")
                End If
                Return m_Items(CInt(Index) - 1)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return m_Items.Count
            End Get
        End Property

        ''' <summary>
        ''' Id is ignored, so every control starts blank. In Office, an Id adds the built-in control
        ''' with that Id, along with its action.
        ''' </summary>
        Public Function Add(Optional Type As Object = Nothing, Optional Id As Object = Nothing, Optional Parameter As Object = Nothing, Optional Before As Object = Nothing, Optional Temporary As Object = Nothing) As CommandBarControl
            Dim c As CommandBarControl
            If TypeOf Type Is Integer AndAlso CInt(Type) = MsoControlType.msoControlPopup OrElse TypeOf Type Is MsoControlType AndAlso CType(Type, MsoControlType) = MsoControlType.msoControlPopup Then
                c = New CommandBarPopup()
            Else
                c = New CommandBarButton()
            End If
            c.Owner = Me
            If TypeOf Parameter Is String Then c.Parameter = CStr(Parameter)
            If TypeOf Before Is Integer AndAlso CInt(Before) >= 1 AndAlso CInt(Before) <= m_Items.Count Then
                m_Items.Insert(CInt(Before) - 1, c)
            Else
                m_Items.Add(c)
            End If
            Return c
        End Function

        Friend Sub Remove(c As CommandBarControl)
            m_Items.Remove(c)
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return m_Items.ToArray().GetEnumerator()
        End Function
    End Class

    Public MustInherit Class CommandBarControl
        Friend Owner As CommandBarControls
        Public Property Caption As String = ""
        Public Property TooltipText As String = ""
        Public Property Enabled As Boolean = True
        Public Property Visible As Boolean = True
        Public Property BeginGroup As Boolean
        Public Property Tag As String = ""
        Public Property Parameter As String = ""
        ' What a built-in control of Excel does when executed.
        Friend BuiltIn As Action

        Public ReadOnly Property Parent As Object
            Get
                Return Owner.Parent
            End Get
        End Property

        Public Sub Delete(Optional Temporary As Object = Nothing)
            Owner.Remove(Me)
        End Sub

        ''' <summary>Does what a click on the control does.</summary>
        Public Overridable Sub Execute()
        End Sub
    End Class

    Public Class CommandBarButton
        Inherits CommandBarControl
        Public Property Style As MsoButtonStyle
        Public Property FaceId As Integer
        Public Property State As Integer

        Public Event Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean)

        Public Overrides Sub Execute()
            If Not Enabled Then Return
            Dim cancel As Boolean = False
            RaiseEvent Click(Me, cancel)
            If Not cancel AndAlso BuiltIn IsNot Nothing Then BuiltIn()
        End Sub
    End Class

    Public Class CommandBarPopup
        Inherits CommandBarControl
        Public ReadOnly Property Controls As CommandBarControls

        Public Sub New()
            Controls = New CommandBarControls(Me)
        End Sub
    End Class
End Namespace
