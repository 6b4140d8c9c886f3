Imports System.Diagnostics
Imports System.IO

' Runs the meter stand-in (stubs/meter/meter.py) on a description the test gives, linked as serial
' port 1 in a folder of its own, and points the driver's port setting at that folder.
Friend NotInheritable Class MeterStandIn
    Implements IDisposable

    Friend Shared ReadOnly Root As String = FindRoot(AppDomain.CurrentDomain.BaseDirectory)
    Private ReadOnly process As Process
    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), "kits-" & Guid.NewGuid().ToString("N"))

    Friend Sub New(ByVal description As String)
        Directory.CreateDirectory(dir)
        File.WriteAllText(Path.Combine(dir, "meter.json"), description)
        process = Process.Start(New ProcessStartInfo("python3",
            String.Format("""{0}"" ""{1}"" --link ""{2}""", Path.Combine(Root, "stubs", "meter", "meter.py"),
                          Path.Combine(dir, "meter.json"), Path.Combine(dir, "COM1"))) With
            {.UseShellExecute = False, .RedirectStandardOutput = True})
        ' "meter stand-in ready on /dev/pts/N (linked as ...)"
        Device = process.StandardOutput.ReadLine().Split(" "c)(4)
        Environment.SetEnvironmentVariable("KIRS232_PORT_NAME", Path.Combine(dir, "COM{0}"))
    End Sub

    ' The pseudo-terminal the meter answers on.
    Friend ReadOnly Device As String

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not process.HasExited Then process.Kill() : process.WaitForExit()
        Directory.Delete(dir, True)
    End Sub

    Private Shared Function FindRoot(ByVal d As String) As String
        While Not File.Exists(Path.Combine(d, "KITS.slnx"))
            d = Path.GetDirectoryName(d)
        End While
        Return d
    End Function
End Class
