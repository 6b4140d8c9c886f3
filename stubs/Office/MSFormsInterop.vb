' Stands in for the MSForms type library as imported under the namespace Interop.MSForms, and for
' Interop.MIDRIVESLib's font dialog, which the add-in's frmLabelSetup and frmMemorySetup name.
Namespace Interop.MSForms
    Public Class UserForm
        Inherits Global.Microsoft.Vbe.Interop.Forms.UserForm
    End Class

    Public Class CommandButton
        Inherits Global.Microsoft.Vbe.Interop.Forms.CommandButton
    End Class

    Public Class MultiPage
        Inherits Global.Microsoft.Vbe.Interop.Forms.MultiPage
    End Class

    Public Class CheckBox
        Inherits Global.Microsoft.Vbe.Interop.Forms.CheckBox
    End Class

    Public Class ComboBox
        Inherits Global.Microsoft.Vbe.Interop.Forms.ComboBox
    End Class

    Public Class SpinButton
        Inherits Global.Microsoft.Vbe.Interop.Forms.SpinButton
    End Class

    Public Class TextBox
        Inherits Global.Microsoft.Vbe.Interop.Forms.TextBox
    End Class

    Public Class Label
        Inherits Global.Microsoft.Vbe.Interop.Forms.Label
    End Class

    Public Class Frame
        Inherits Global.Microsoft.Vbe.Interop.Forms.Frame
    End Class
End Namespace

Namespace Interop.MIDRIVESLib
    Public Class FontDlg
    End Class
End Namespace
