using System;
using System.Diagnostics;
using System.IO;

/// <summary>
/// Runs the meter stand-in (stubs/meter/meter.py) on a description the test gives, linked as serial
/// port 1 in a folder of its own, and points the driver's port setting at that folder.
/// </summary>
sealed class MeterStandIn : IDisposable
{
    public static readonly string Root = FindRoot(AppDomain.CurrentDomain.BaseDirectory);
    readonly Process process;
    readonly string dir = Path.Combine(Path.GetTempPath(), "kits-" + Guid.NewGuid().ToString("N"));

    public MeterStandIn(string description)
    {
        Directory.CreateDirectory(dir);
        File.WriteAllText(Path.Combine(dir, "meter.json"), description);
        process = Process.Start(new ProcessStartInfo("python3",
            $"\"{Path.Combine(Root, "stubs", "meter", "meter.py")}\" \"{Path.Combine(dir, "meter.json")}\" --link \"{Path.Combine(dir, "COM1")}\"")
        { UseShellExecute = false, RedirectStandardOutput = true });
        process.StandardOutput.ReadLine();
        Environment.SetEnvironmentVariable("KIRS232_PORT_NAME", Path.Combine(dir, "COM{0}"));
    }

    public void Stop()
    {
        if (!process.HasExited) { process.Kill(); process.WaitForExit(); }
    }

    public void Dispose()
    {
        Stop();
        Directory.Delete(dir, true);
    }

    static string FindRoot(string dir)
    {
        while (!File.Exists(Path.Combine(dir, "KITS.slnx"))) dir = Path.GetDirectoryName(dir);
        return dir;
    }
}
