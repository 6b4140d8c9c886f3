' Declares the class ctlDataLoggingToolbar in namespace WelsaNix, with no members.
Namespace WelsaNix
Public Class ctlDataLoggingToolbar

End Class
End Namespace
