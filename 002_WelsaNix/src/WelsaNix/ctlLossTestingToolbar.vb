' Declares the public ctlLossTestingToolbar class in the WelsaNix namespace; its body adds no
' fields, methods or events.
Namespace WelsaNix
Public Class ctlLossTestingToolbar

End Class
End Namespace
