using System;
using System.Threading;
using LanreLix.kits;
using Xunit;

[Collection("meter")]
public class DriverTests
{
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
            Assert.Equal(1, meter.FindMeter());
            Assert.True(meter.LinkState());
            Assert.Equal(7123, meter.LocalSerialNo(true));
            Assert.Equal(2, meter.NumberOfWavelengths());
            Assert.Equal(1310, meter.Wavelength());
            Assert.Equal(-12.34, meter.Power(), 2);
            meter.Wavelength(1550.0);
            Assert.Equal(1550, meter.Wavelength());
            Assert.Equal(-14.56, meter.Power(), 2);
            meter.Reference(-7.77);
            Assert.Equal(-7.77, meter.Reference(), 2);
            meter.RelativeMode(true);
            Assert.True(meter.RelativeMode());
            meter.Hold(true);
            Assert.True(meter.Hold());
            Assert.Equal(0, meter.ToneDetect());
            Assert.True(meter.SupportReturnLoss());
            meter.Unlink();
            Assert.False(meter.LinkState());
        }
    }
}
