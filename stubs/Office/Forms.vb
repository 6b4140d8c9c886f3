' Stands in for the MSForms controls (Microsoft.Vbe.Interop.Forms) the add-in places on sheets as OLE objects.
Namespace Microsoft.Vbe.Interop.Forms
    ''' <summary>Font of a control.</summary>
    Public Class ControlFont
        Public Property Name As String = "Tahoma"
        Public Property Size As Decimal = 8
        Public Property Bold As Boolean
        Public Property Italic As Boolean
        Public Property Underline As Boolean
    End Class

    ''' <summary>What every control has; the name is the name of the OLE object that holds it.</summary>
    Public MustInherit Class Control
        Friend Holder As Global.Microsoft.Office.Interop.Excel.OLEObject
        Private m_Name As String = ""
        Public Property Caption As String = ""
        Public Property Enabled As Boolean = True
        Public Property Locked As Boolean
        Public Property BackColor As Integer = &HFFFFFF
        Public Property ForeColor As Integer
        Public ReadOnly Property Font As New ControlFont

        Public Property Name As String
            Get
                Return If(Holder Is Nothing, m_Name, Holder.Name)
            End Get
            Set(value As String)
                If Holder Is Nothing Then m_Name = value Else Holder.Name = value
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return Holder Is Nothing OrElse Holder.Visible
            End Get
            Set(value As Boolean)
                ' With no holding OLE object the value is dropped and Visible stays True, while
                ' MSForms lets a control on a form be hidden.
                If Holder IsNot Nothing Then Holder.Visible = value
            End Set
        End Property
    End Class

    Public Class CommandButton
        Inherits Control
        Public Property WordWrap As Boolean
        Public Event Click()

        ''' <summary>A click on the button.</summary>
        Public Sub RaiseClick()
            If Enabled Then RaiseEvent Click()
        End Sub
    End Class

    Public Class Label
        Inherits Control
    End Class

    Public Class TextBox
        Inherits Control
        Private m_Text As String = ""
        Public Event Change()

        Public Property Text As String
            Get
                Return m_Text
            End Get
            Set(value As String)
                If value Is Nothing Then value = ""
                If value = m_Text Then Return
                m_Text = value
                RaiseEvent Change()
            End Set
        End Property

        Public Property Value As Object
            Get
                Return Text
            End Get
            Set(value As Object)
                Text = CStr(value)
            End Set
        End Property
    End Class

    Public Class CheckBox
        Inherits Control
        Private m_Value As Boolean
        Public Event Click()

        ''' <summary>Setting a new value raises Click, as a click or a macro does in Excel.</summary>
        Public Property Value As Object
            Get
                Return m_Value
            End Get
            Set(value As Object)
                ' Only True or False is kept here, whereas an MSForms check box also takes Null as
                ' a third state.
                Dim v As Boolean = CBool(value)
                If v = m_Value Then Return
                m_Value = v
                RaiseEvent Click()
            End Set
        End Property
    End Class

    ''' <summary>A text box with a list to choose its text from.</summary>
    Public Class ComboBox
        Inherits TextBox
        Private ReadOnly m_List As New List(Of String)

        Public Sub AddItem(pvargItem As Object, Optional pvargIndex As Object = Nothing)
            If pvargIndex Is Nothing Then m_List.Add(CStr(pvargItem)) Else m_List.Insert(CInt(pvargIndex), CStr(pvargItem))
        End Sub

        Public Sub RemoveItem(pvargIndex As Object)
            m_List.RemoveAt(CInt(pvargIndex))
        End Sub

        Public Sub Clear()
            m_List.Clear()
            Text = ""
        End Sub

        Public ReadOnly Property ListCount As Integer
            Get
                Return m_List.Count
            End Get
        End Property

        Public Property List(Optional pvargIndex As Object = Nothing) As Object
            Get
                ' With no index this stub gives a one-dimensional array of the items, while
                ' MSForms gives a two-dimensional array of rows by columns.
                If pvargIndex Is Nothing Then Return m_List.ToArray()
                Return m_List(CInt(pvargIndex))
            End Get
            Set(value As Object)
                m_List(CInt(pvargIndex)) = CStr(value)
            End Set
        End Property

        ''' <summary>Index of the text in the list, -1 when not in it.</summary>
        Public Property ListIndex As Integer
            Get
                Return m_List.IndexOf(Text)
            End Get
            Set(value As Integer)
                Text = If(value < 0, "", m_List(value))
            End Set
        End Property
    End Class

    Public Class SpinButton
        Inherits Control
        Private m_Value As Integer
        Public Property Min As Integer
        Public Property Max As Integer = 100
        Public Property SmallChange As Integer = 1
        Public Event Change()
        Public Event SpinUp()
        Public Event SpinDown()

        Public Property Value As Integer
            Get
                Return m_Value
            End Get
            Set(value As Integer)
                value = Math.Max(Math.Min(Min, Max), Math.Min(Math.Max(Min, Max), value))
                If value = m_Value Then Return
                m_Value = value
                RaiseEvent Change()
            End Set
        End Property

        ''' <summary>A click on the up arrow.</summary>
        Public Sub RaiseSpinUp()
            If Not Enabled Then Return
            Value += SmallChange
            RaiseEvent SpinUp()
        End Sub

        ''' <summary>A click on the down arrow.</summary>
        Public Sub RaiseSpinDown()
            If Not Enabled Then Return
            Value -= SmallChange
            RaiseEvent SpinDown()
        End Sub
    End Class

    Public Class Frame
        Inherits Control
    End Class

    Public Class MultiPage
        Inherits Control
        ''' <summary>The page shown.</summary>
        Public Property SelectedItem As Page
    End Class

    Public Class Page
        Inherits Control
    End Class

    Public Class UserForm
        Inherits Control
        ''' <summary>The controls on the form, in order.</summary>
        Public ReadOnly Property Controls As New List(Of Control)
    End Class
End Namespace
