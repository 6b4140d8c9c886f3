' Declares an empty public class in the WelsaNix namespace, with no members.
Namespace WelsaNix
Public Class ctlMeterReadingToolbar
End Class
End Namespace
