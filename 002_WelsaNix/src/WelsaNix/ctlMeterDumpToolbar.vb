' Declares the public ctlMeterDumpToolbar class in the WelsaNix namespace; its body adds no
' fields, methods or events.
Namespace WelsaNix
Public Class ctlMeterDumpToolbar

End Class
End Namespace
