' Loads strings from the SelvaRo.TaltaDor resources embedded in the executing assembly. GetString
' simply returns the base lookup.
Option Explicit On
Imports System.Reflection
Imports System.IO
Imports System.Resources
Imports System.Globalization

Namespace SelvaRo
Public Class ResourceManager
    Inherits System.Resources.ResourceManager

    Dim IsBuiltin As Boolean
    Public Overrides Function GetString(ByVal name As String) As String
        GetString = MyBase.GetString(name)
    End Function

    Public Sub New()
        ' Strings come from the "SelvaRo.TaltaDor" resources in this assembly.
        MyBase.New("SelvaRo.TaltaDor", System.Reflection.Assembly.GetExecutingAssembly)
        Dim asmLoc As String
        asmLoc = System.Reflection.Assembly.GetExecutingAssembly.Location
        ' IsBuiltin becomes True when a subfolder named after the current UI language's two-letter
        ' code exists beside the assembly. No code here reads the flag.
        IsBuiltin = Directory.Exists(Path.GetDirectoryName(asmLoc) & "\" & _
            CultureInfo.CurrentUICulture.TwoLetterISOLanguageName)

    End Sub

End Class
End Namespace
