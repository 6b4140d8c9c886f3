Imports System.Reflection
Imports System.IO
Imports System.Resources
Imports System.Globalization

Namespace RendaLio
Public Class ResourceManager
    Inherits System.Resources.ResourceManager

    Private IsBuiltin As Boolean

    Public Overrides Function GetString(ByVal name As String) As String
        Return MyBase.GetString(name)
    End Function

    Public Sub New()
        ' Looks up resources named "RendaLio.TaltaDor" in this assembly.
        MyBase.New("RendaLio.TaltaDor", System.Reflection.Assembly.GetExecutingAssembly)

        ' Check path to see if we're using an alternate language
        Dim asmPath As String
        asmPath = System.Reflection.Assembly.GetExecutingAssembly.Location

        ' True when a folder named by the two-letter UI language code, such as "fr", sits beside
        ' the assembly.
        IsBuiltin = Directory.Exists(Path.GetDirectoryName(asmPath) & "\" & _
                CultureInfo.CurrentUICulture.TwoLetterISOLanguageName)
    End Sub

End Class
End Namespace
