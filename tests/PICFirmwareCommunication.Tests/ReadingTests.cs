/*
 * Reads USB225 channels in engineering units, placing each ADC value on the straight line through
 * its profile's two calibration points. For channel 0, 2189426688 minus the zero point 2147483648
 * is 41943040. That is a quarter of the 167772160 span to the 1000 lb point, so the channel reads
 * 250. Channel 1's ADC value equals profile 2's top point and reads 100 degrees C.
 */
using System;
using ALDEVIA.Devices;
using Xunit;

namespace PICFirmwareCommunication.Tests
{
    public class ReadingTests
    {
        /// <summary>
        /// A USB225: channel 0 on profile 0 (lb, 0 to 1000 over 2147483648 to 2315255808, 20 Hz),
        /// channel 1 on profile 2 (an RTD in degrees C, 0 to 100 over ADC 11744050 to 13036080).
        /// </summary>
        internal const string USB225 = @"[device]
serial = FT1
description = USB225 FT230X
protocol = qia
model = USB225
item number = FSH03633
instrument serial = 1001
firmware = 1.4.2
firmware date = 2024-03-12
hardware = 3
adc 0 = 2189426688
adc 1 = 13036080
adc 4 = 11744050
01 0a 00 = 00
01 0a 01 = 02
03 0c 00 = 14
03 17 00 = 02
03 18 00 00 = float 0
03 19 00 00 = uint 2147483648
03 18 00 01 = float 1000
03 19 00 01 = uint 2315255808
03 1e 00 = 04
03 0c 02 = 33
03 17 02 = 02
03 18 02 00 = float 0
03 19 02 00 = uint 11744050
03 18 02 01 = float 100
03 19 02 01 = uint 13036080
";

        [Fact]
        public void ReadsChannelsZeroAndOneInEngineeringUnits()
        {
            var usb225 = DeviceFile.Detect<DeviceUSB225>(USB225);

            Assert.Equal(250, usb225.GetChannelXReading(0), 6);
            Assert.Equal(100, usb225.GetChannelXReading(1), 6);
            Assert.Equal(UnitsOfMeasure.lb, usb225.GetChannelXUnitOfMeasure(0));
            Assert.Equal(UnitsOfMeasure.C, usb225.GetChannelXUnitOfMeasure(1));

            usb225 = DeviceFile.Detect<DeviceUSB225>(USB225.Replace("adc 0 = 2189426688", "adc 0 = 2231369728"));
            // 2231369728 is 83886080 above the zero point, half the span, so the channel reads
            // 500.
            Assert.Equal(500, usb225.GetChannelXReading(0), 6);
        }

        [Fact]
        public void ScalesChannelTwoAgainstTheFullPositiveRange()
        {
            var usb225 = DeviceFile.Detect<DeviceUSB225>(USB225 + "adc 2 = 1073741823\n");

            // Channel 2 has no profile-selection preset, and its ADC value of 1073741823 is
            // expected to read 1.25.
            Assert.Equal(1.25, usb225.GetChannelXReading(2), 6);
        }

        [Fact]
        public void ReadsNoValueWithoutCalibrationPoints()
        {
            var usb225 = DeviceFile.Detect<DeviceUSB225>(USB225.Replace("03 17 00 = 02", "03 17 00 = 00").Replace("03 17 02 = 02", "03 17 02 = 00"));

            // With both loading-point counts set to zero, channel 0 must read NaN but channel 1
            // negative infinity, so the two channels differ for the same missing calibration.
            Assert.Equal(double.NaN, usb225.GetChannelXReading(0));
            Assert.Equal(double.NegativeInfinity, usb225.GetChannelXReading(1));
        }
    }
}
