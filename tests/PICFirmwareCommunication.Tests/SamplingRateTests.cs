/*
 * Checks sampling rates. Each channel has its own list of allowed rates, and a rate outside it is
 * refused without changing the stored one. A rate set on a QIA128 profile reads back under the
 * same profile number.
 */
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
            // 800 is in channel 1's list but not channel 0's, so it throws.
            Assert.Throws<ArgumentException>(() => usb225.SetChannelXSamplingRate(0, "800"));

            Assert.Equal("400", usb225.GetChannelXSamplingRate(0));
            // A device detected anew from the same file must still read 400, so the rate cannot be
            // held only in the first device object.
            Assert.Equal("400", ((DeviceUSB225)new DeviceRepository().DetectDevices().First()).GetChannelXSamplingRate(0));
        }

        [Fact]
        public void ReadsAQIA128ProfileRateBackByTheSameProfileNumber()
        {
            var qia128 = DeviceFile.Detect<DeviceQIA128>("[device]\nserial = FT8\nprotocol = qia\nmodel = QIA128\n01 06 = 02\n01 0a 00 = 03\n01 0a 01 = 00\n");

            qia128.SetProfileXSamplingRate(0, "500");

            Assert.Equal("500", qia128.GetProfileXSamplingRate(0));
        }
    }
}
