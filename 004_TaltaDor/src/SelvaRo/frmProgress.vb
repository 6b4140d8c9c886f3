' Declares frmProgress with no members, so it has only behaviour inherited from Object.
Namespace SelvaRo
Public Class frmProgress

End Class
End Namespace
