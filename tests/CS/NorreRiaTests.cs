/*
 * Runs NorreRia.Main against a meter process and compares the CSV it saves through the save dialog
 * line by line. It also runs Main with no reachable meter and checks the single message shown.
 */
using System;
using System.ComponentModel;
using System.IO;
using Xunit;

[Collection("meter")]
public class NorreRiaTests
{
    [Fact]
    public void DumpsEachCellOneRowPerWavelength()
    {
        string csv = Path.GetTempFileName();
        // There are four cells; the third is empty.
        using (new MeterStandIn(@"{""instrument_type"": 4, ""firmware"": 1040, ""memory"": [
            {""type"": 6, ""remote_serial"": 7456, ""values"": [{""wavelength"": 1310,
              ""local"": {""source_power"": -4.9, ""reference"": -5.05, ""reading"": -7.62, ""return_loss"": 42.1, ""rl_offset"": 0.35},
              ""remote"": {""source_power"": -5.1, ""reference"": -5.2, ""reading"": -7.7, ""return_loss"": 41.85, ""rl_offset"": 0.4}}]},
            {""type"": 3, ""values"": [{""wavelength"": 1550, ""return_loss"": 38.75, ""rl_offset"": 0.42}]},
            {""type"": 0},
            {""type"": 5, ""remote_serial"": 7456, ""values"": [
              {""wavelength"": 1310, ""source_power"": -5.02, ""reading"": -7.81, ""reference"": -5.1},
              {""wavelength"": 1550, ""source_power"": -5.4, ""reading"": -8.33, ""reference"": -5.45}]}]}"))
        using (new DialogDriver(csv))
            NorreRia.NorreRia.Main();
        // Each wavelength of a cell gets a row, numbered by its 1-based cell position, so the
        // empty third cell leaves a gap before 4. Remote columns and Remote S/N are filled only
        // for the type 6 cell.
        Assert.Equal(new[] {
            "Fiber, Lambda, Reading, Ref, ORL, Remote Reading, Remote Ref, Remote ORL, Remote S/N",
            "1,1310nm,-7.62,-5.05,42.1,-7.7,-5.2,41.85,7456",
            "2,1550nm,,,38.75,,,,",
            "4,1310nm,-7.81,-5.1,,,,,",
            "4,1550nm,-8.33,-5.45,,,,," }, File.ReadAllLines(csv));
        File.Delete(csv);
    }

    [Fact]
    public void WithNoMeterShowsItsNotFoundMessage()
    {
        Environment.SetEnvironmentVariable("KIRS232_PORT_NAME", Path.Combine(Path.GetTempPath(), "kits-none", "COM{0}"));
        using (var user = new DialogDriver(null))
        {
            NorreRia.NorreRia.Main();
            // The one message shown is the system text for error code 1167, created the same way
            // so the comparison matches.
            Assert.Equal(new[] { new Win32Exception(1167).Message }, user.Messages);
        }
    }
}
