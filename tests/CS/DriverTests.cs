/*
 * Drives the netMeter driver against a meter process that MeterStandIn starts from a JSON
 * description, and checks each value read back against that description. Every test links with
 * FindMeter, then reads, changes and reads again, and ends with Unlink so the next test starts
 * unlinked. The port the driver opens comes from the process-wide KIRS232_PORT_NAME variable.
 * MeterStandIn sets that variable, and the no-meter test sets it by hand.
 */
using System;
using System.Threading;
using LanreLix.kits;
using Xunit;

/// <summary>
/// Test classes in one xUnit collection never run in parallel. All three test classes share
/// "meter", so no two meter processes or port settings overlap.
/// </summary>
[Collection("meter")]
public class DriverTests
{
    /// <summary>
    /// The driver's answers are checked against these values. The power entries pair with the
    /// wavelengths by index, so 1310 reads -12.34 and 1550 reads -14.56.
    /// </summary>
    const string Meter = @"{""instrument_type"": 4, ""serial_number"": 7123, ""firmware"": 1040,
        ""return_loss_supported"": true, ""wavelengths"": [1310, 1550], ""current_wavelength"": 1310,
        ""power"": [-12.34, -14.56], ""reference"": -3.2, ""return_loss"": 45.1, ""tone_hz"": 0,
        ""source_devices"": [1310, 1550], ""current_device"": 2, ""remote_serial_number"": 7456}";

    [Fact]
    public void PowerMeterCallsReachTheMeter()
    {
        using (new MeterStandIn(Meter))
        {
            var meter = new netMeter();
            // FindMeter returns 1 while the meter process is linked, and 0 when no port can be
            // reached.
            Assert.Equal(1, meter.FindMeter());
            Assert.True(meter.LinkState());
            Assert.Equal(7123, meter.LocalSerialNo(true));
            Assert.Equal(2, meter.NumberOfWavelengths());
            Assert.Equal(1310, meter.Wavelength());
            // Assert.Equal with a third argument compares the doubles rounded to that many decimal
            // places.
            Assert.Equal(-12.34, meter.Power(), 2);
            meter.Wavelength(1550.0);
            Assert.Equal(1550, meter.Wavelength());
            Assert.Equal(-14.56, meter.Power(), 2);
            // From 1550, WavelengthDown steps back to 1310, and WavelengthUp then returns to 1550.
            meter.WavelengthDown();
            Assert.Equal(1310, meter.Wavelength());
            meter.WavelengthUp();
            Assert.Equal(1550, meter.Wavelength((byte)0));
            meter.Reference(-7.77);
            Assert.Equal(-7.77, meter.Reference(), 2);
            meter.RelativeMode(true);
            Assert.True(meter.RelativeMode());
            meter.Hold(true);
            Assert.True(meter.Hold());
            // The tone_hz of 0 in the description comes back as 0.
            Assert.Equal(0, meter.ToneDetect());
            Assert.True(meter.SupportReturnLoss());
            meter.Unlink();
            // Unlink drops the link, so LinkState turns false again.
            Assert.False(meter.LinkState());
        }
    }

    [Fact]
    public void ReturnLossAndSourceDevices()
    {
        using (new MeterStandIn(Meter))
        {
            var meter = new netMeter();
            meter.FindMeter();
            // The return-loss value of 45.1 is read while the mode is switched on.
            meter.ReturnLossMode(true);
            Assert.True(meter.ReturnLossMode());
            Assert.Equal(45.1, meter.ReturnLoss(), 2);
            meter.ReturnLossMode(false);
            // There are two source devices. current_device 2 selects the second wavelength, 1550,
            // and CurrentDevice(1) selects the first, 1310.
            Assert.Equal(2, meter.DeviceCount());
            Assert.Equal(2, meter.CurrentDevice());
            Assert.Equal(1550, meter.DeviceWavelength());
            meter.CurrentDevice(1);
            Assert.Equal(1310, meter.DeviceWavelength());
            meter.Unlink();
        }
    }

    [Fact]
    public void AutotestBuffersAreTransferred()
    {
        // The description holds one one-way entry at 1310 and one two-way entry at 1550, each
        // two-way entry with a local and a remote block.
        using (new MeterStandIn(@"{""instrument_type"": 4, ""firmware"": 1040, ""wavelengths"": [1310, 1550],
            ""autotest_one_way"": true, ""autotest_two_way"": true, ""return_loss_supported"": true,
            ""one_way"": [{""wavelength"": 1310, ""remote_serial"": 7456, ""source_power"": -5.02, ""reading"": -7.81, ""reference"": -5.1}],
            ""two_way"": [{""wavelength"": 1550,
              ""local"": {""source_power"": -4.9, ""reference"": -5.05, ""rl_offset"": 0.35, ""reading"": -7.62, ""return_loss"": 42.1},
              ""remote"": {""source_power"": -5.1, ""reference"": -5.2, ""rl_offset"": 0.4, ""reading"": -7.7, ""return_loss"": 41.85}}]}"))
        {
            var meter = new netMeter();
            meter.FindMeter();
            Assert.True(meter.AutoTestMode());
            Assert.True(meter.AutoTestTwoWayMode());
            netATData oneWay = meter.AutoTestData();
            Assert.Equal(1310, oneWay.Wavelength());
            Assert.Equal(-7.81, oneWay.PowerReading(), 2);
            Assert.Equal(-5.02, oneWay.SourcePower(), 2);
            Assert.Equal(7456, oneWay.RemoteSerialNo());
            // Device 1 maps to the single two-way entry. Its info gives the local reference -5.05
            // and the remote reference -5.2.
            netATData info = meter.AutoTest2WayInfo(1);
            Assert.Equal(1550, info.Wavelength());
            Assert.Equal(-5.05, info.Reference(), 2);
            Assert.Equal(-5.2, info.RemoteReference(), 2);
            // The data block for the same entry carries local -7.62 and remote -7.7 readings and
            // the local return loss of 42.1.
            netATData data = meter.AutoTest2WayData(1);
            Assert.Equal(1, data.WavelengthNumber());
            Assert.True(data.GetCurrent(true));
            Assert.Equal(-7.62, data.PowerReading(), 2);
            Assert.Equal(-7.7, data.RemotePowerReading(), 2);
            Assert.Equal(42.1, data.LocalReturnLoss(), 2);
            // Device 2 has no two-way entry, so its info block is refused.
            Assert.False(meter.AutoTest2WayInfo(2).GetCurrent());
            meter.Unlink();
        }
    }

    [Fact]
    public void MemoryCellsInTheEepromLayout()
    {
        // There are three memory cells: a type 6 cell with local and remote blocks, an empty type
        // 0 cell, and a type 5 cell with two wavelengths.
        using (new MeterStandIn(@"{""instrument_type"": 4, ""firmware"": 1040, ""memory"": [
            {""type"": 6, ""remote_serial"": 7460, ""bimaster"": true, ""values"": [{""wavelength"": 1310,
              ""local"": {""source_power"": -4.8, ""reference"": -5.0, ""reading"": -6.95, ""return_loss"": 40.2, ""rl_offset"": 0.5},
              ""remote"": {""source_power"": -5.0, ""reference"": -5.15, ""reading"": -7.05, ""return_loss"": 39.6, ""rl_offset"": 0.45}}]},
            {""type"": 0},
            {""type"": 5, ""remote_serial"": 7456, ""values"": [
              {""wavelength"": 1310, ""source_power"": -5.02, ""reading"": -7.81, ""reference"": -5.1},
              {""wavelength"": 1383, ""source_power"": -5.2, ""reading"": -8.05, ""reference"": -5.25}]}]}"))
        {
            var meter = new netMeter();
            meter.FindMeter();
            // The empty cell still counts, so MemCount is 3.
            Assert.Equal(3, meter.MemCount());
            LanreLix.netMemCell cell = meter.MemLoc(0);
            Assert.Equal(6, cell.GetMemType());
            Assert.Equal(7460u, cell.GetRemoteSerialNo());
            // The value index picks an entry from the cell's values list, counted from 0.
            Assert.Equal(-6.95, cell.GetLocalPowerReading(0), 2);
            Assert.Equal(-7.05, cell.GetRemotePowerReading(0), 2);
            Assert.Equal(40.2, cell.GetLocalReturnLoss(0), 2);
            Assert.Equal(-5.15, cell.GetRemoteReference(0), 2);
            Assert.Equal(0, meter.MemLoc(1).GetMemType());
            cell = meter.MemLoc(2);
            Assert.Equal(5, cell.GetMemType());
            Assert.Equal(2, cell.GetCount());
            Assert.Equal(1383, cell.GetWavelength(1));
            Assert.Equal(-8.05, cell.GetLocalPowerReading(1), 2);
            Assert.Equal(-5.25, cell.GetLocalReference(1), 2);
            // An index past the last cell gives null, not an exception.
            Assert.Null(meter.MemLoc(3));
            meter.Unlink();
        }
    }

    [Fact]
    public void MemoryCellsInTheFirmware2000Layout()
    {
        // instrument_type 1 with firmware 2010 leads the driver to report series 2000. In that
        // layout each cell also carries a time and a tag.
        using (new MeterStandIn(@"{""instrument_type"": 1, ""firmware"": 2010, ""memory"": [
            {""type"": 5, ""date"": ""2024-06-18"", ""time"": ""9:12"", ""tag"": ""RACK7"", ""remote_serial"": 21600, ""values"": [
              {""wavelength"": 850, ""source_power"": -20.0, ""reading"": -22.41, ""reference"": -20.1},
              {""wavelength"": 1300, ""source_power"": -19.5, ""reading"": -21.98, ""reference"": -19.62}]}]}"))
        {
            var meter = new netMeter();
            meter.FindMeter();
            Assert.Equal(2000, meter.KISeries());
            Assert.Equal(1, meter.MemCount());
            LanreLix.netMemCell cell = meter.MemLoc(0);
            Assert.Equal(5, cell.GetMemType());
            Assert.Equal("18624", cell.GetDate());
            Assert.Equal("9:12", cell.GetTime());
            Assert.Equal("RACK7", cell.GetTag());
            Assert.Equal(21600u, cell.GetRemoteSerialNo());
            Assert.Equal(850, cell.GetWavelength(0));
            Assert.Equal(1300, cell.GetWavelength(1));
            Assert.Equal(-21.98, cell.GetLocalPowerReading(1), 2);
            Assert.Equal(-19.62, cell.GetLocalReference(1), 2);
            meter.Unlink();
        }
    }

    [Fact]
    public void TimerRaisesDataReadyAndALostLinkRaisesDisconnect()
    {
        // The variable is kept so the meter process can be killed partway through the test.
        using (var standIn = new MeterStandIn(Meter))
        {
            var meter = new netMeter();
            var ready = new ManualResetEvent(false);
            bool disconnected = false;
            // Both handlers are attached through kiDevice.pEvents, reached by the type and not by
            // the meter instance.
            LanreLix.kiDevice.pEvents.DataReadyEvent += n => ready.Set();
            LanreLix.kiDevice.pEvents.DisconnectEvent += n => disconnected = true;
            meter.FindMeter();
            meter.TimerInterval(50);
            // With a 50 ms interval, the wait of up to 5 s only has to see the first DataReady.
            meter.TimerOn(true);
            Assert.True(ready.WaitOne(5000));
            // The timer stops before the process is killed. After that, only the explicit Power
            // call meets the dead link.
            meter.TimerOn(false);
            standIn.Stop();
            meter.Power();
            // The flag is read straight after Power returns, so the disconnect has already been
            // raised by then.
            Assert.True(disconnected);
            Assert.False(meter.LinkState());
        }
    }

    [Fact]
    public void NoMeterIsFoundWithoutError()
    {
        // Nothing creates the kits-none folder, so no port under that template can be opened.
        Environment.SetEnvironmentVariable("KIRS232_PORT_NAME", System.IO.Path.Combine(System.IO.Path.GetTempPath(), "kits-none", "COM{0}"));
        var meter = new netMeter();
        Assert.Equal(0, meter.FindMeter());
        Assert.False(meter.LinkState());
        // With no link, TimerOn(true) leaves the timer off.
        meter.TimerOn(true);
        Assert.False(meter.TimerOn());
    }
}
