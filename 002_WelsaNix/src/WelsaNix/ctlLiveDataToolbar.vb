' Declares the ctlLiveDataToolbar class, which has no members, within WelsaNix.
Namespace WelsaNix
Public Class ctlLiveDataToolbar

End Class
End Namespace
