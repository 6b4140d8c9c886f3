/*
 * Runs LanraRia's save-as-CSV entry point against meter processes, with DialogDriver playing the
 * user. The tests check the lines of the written file, the check trailer near its end and the
 * messages shown when nothing is saved.
 */
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text.RegularExpressions;
using Xunit;

[Collection("meter")]
public class LanraRiaTests
{
    /// <summary>
    /// SaveCsvMain and its Main are non-public, so they are found by reflection in the assembly
    /// that holds Tester and invoked with empty arguments.
    /// </summary>
    static void SaveCsv() =>
        typeof(Tester).Assembly.GetType("LanraRia.SaveCsvMain")
            .GetMethod("Main", BindingFlags.NonPublic | BindingFlags.Static).Invoke(null, new object[] { new string[0] });

    static string[] SaveCsv(string meter)
    {
        // The temp file is the name DialogDriver types into the save dialog.
        string csv = Path.GetTempFileName();
        using (new MeterStandIn(meter))
        using (new DialogDriver(csv))
            SaveCsv();
        // The lines are read before the file is deleted, and they are returned so each test can
        // check its rows.
        string[] lines = File.ReadAllLines(csv);
        // The add-in's check accepts the trailer.
        Assert.Equal(1, new TaltaDor.SecureData().FileAuthenticate(csv));
        File.Delete(csv);
        // The second-to-last line is the trailer: a space and xcheck with ten lowercase hex
        // digits.
        Assert.Matches(new Regex("^ \\{xcheck: [0-9a-f]{10}\\}$"), lines[lines.Length - 2]);
        return lines;
    }

    [Fact]
    public void Saves7000SeriesMemoryWithTheTrailer()
    {
        string[] lines = SaveCsv(@"{""instrument_type"": 4, ""serial_number"": 7123, ""firmware"": 1040, ""memory"": [
            {""type"": 2, ""values"": [{""wavelength"": 1550, ""reading"": -17.42, ""reference"": -3.6}]},
            {""type"": 3, ""values"": [{""wavelength"": 1310, ""return_loss"": 38.75, ""rl_offset"": 0.42}]}]}");
        Assert.StartsWith("Save csv output from KI Meter. SN: 7123 ", lines[0]);
        Assert.Equal(34, lines[2].Split(',').Length);
        // Type 2 row: cell number, five empty fields, wavelength, reading and reference. With the
        // 24 trailing commas it makes 34 fields, the same as the header.
        Assert.Equal("1,,,,,,1550,-17.42,-3.6," + new string(',', 24), lines[3]);
        // Type 3 row: reading and reference stay empty, and the return loss 38.75 lands in field
        // ten.
        Assert.Equal("2,,,,,,1310,,,38.75" + new string(',', 24), lines[4]);
        Assert.Equal("", lines[5]);
    }

    [Fact]
    public void Saves2000SeriesMemoryWithDateTimeAndTag()
    {
        string[] lines = SaveCsv(@"{""instrument_type"": 1, ""serial_number"": 21544, ""firmware"": 2010, ""memory"": [
            {""type"": 2, ""date"": ""2024-06-17"", ""time"": ""14:05"", ""tag"": ""PNL 12"",
             ""values"": [{""wavelength"": 850, ""reading"": -21.37, ""reference"": -10.0}]}]}");
        Assert.StartsWith("Save csv output from KI2X00. SN: 21544 ", lines[0]);
        Assert.Equal(22, lines[2].Split(',').Length);
        // The time 14:05 is written as 14:5 and the reference -10.0 as -10.
        Assert.Equal("1,17624,14:5,Meter,PNL 12,0,850,-21.37,-10,0" + new string(',', 14), lines[3]);
    }

    [Fact]
    public void HarmlessCasesWriteNothing()
    {
        // The file name is only built, never created, so its absence at the end shows nothing was
        // written.
        string csv = Path.Combine(Path.GetTempPath(), "kits-" + Guid.NewGuid().ToString("N") + ".csv");
        Environment.SetEnvironmentVariable("KIRS232_PORT_NAME", Path.Combine(Path.GetTempPath(), "kits-none", "COM{0}"));
        using (var user = new DialogDriver(csv))
        {
            SaveCsv();
            using (new MeterStandIn(@"{""instrument_type"": 4, ""firmware"": 1040}"))
                SaveCsv();
            // One message is recorded per run, in order: none for no meter, then one for a meter
            // with no memory.
            Assert.Equal(new[] { "Save Csv cannot find connected meter.", "No memory data in the connected meter." }, user.Messages);
        }
        // With a null name, DialogDriver cancels any save dialog, so a lone empty cell must not
        // produce a file.
        using (new MeterStandIn(@"{""instrument_type"": 4, ""firmware"": 1040, ""memory"": [{""type"": 0}]}"))
        using (var user = new DialogDriver(null))
            SaveCsv();
        Assert.False(File.Exists(csv));
    }
}
