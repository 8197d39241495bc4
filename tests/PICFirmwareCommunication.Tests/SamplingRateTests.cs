using System;
using System.Linq;
using ALDEVIA.Devices;
using Xunit;

namespace PICFirmwareCommunication.Tests
{
    public class SamplingRateTests
    {
        [Fact]
        public void SetsASamplingRateOfThePossibleValuesAndRefusesAnother()
        {
            var usb225 = DeviceFile.Detect<DeviceUSB225>(ReadingTests.USB225);

            Assert.Equal(new[] { "2.5", "5", "10", "16.6", "20", "50", "60", "100", "400", "1200", "2400", "4800" }, usb225.GetChannelXSamplingRatePossibleValues(0));
            Assert.Equal(new[] { "10", "100", "400", "800" }, usb225.GetChannelXSamplingRatePossibleValues(1));
            Assert.Equal("20", usb225.GetChannelXSamplingRate(0));
            usb225.SetChannelXSamplingRate(0, "400");
            Assert.Throws<ArgumentException>(() => usb225.SetChannelXSamplingRate(0, "800"));

            Assert.Equal("400", usb225.GetChannelXSamplingRate(0));
            Assert.Equal("400", ((DeviceUSB225)new DeviceRepository().DetectDevices().First()).GetChannelXSamplingRate(0));
        }
    }
}
