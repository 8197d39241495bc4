/*
 * Checks how calibration loading points are read and stored and how ADC values become readings on
 * them. Most tests start from the ReadingTests.USB225 text with other adc values and points
 * swapped in. They set points or directions, then check the readings and, through DetectAgain,
 * that the values reached the simulated device. Others cover a gen0 virtual board, linearization
 * over intermediate points and an IDC250 alarm threshold under a scale factor.
 */
using System.Collections.Generic;
using System.Linq;
using ALDEVIA.Devices;
using Xunit;

namespace PICFirmwareCommunication.Tests
{
    public class CalibrationTests
    {
        /// <summary>Profile 0's negative direction in slots 2 and 3: 0 at the offset, -500 a full span below.</summary>
        private const string NegativePoints = @"03 18 00 02 = float 0
03 19 00 02 = uint 2147483648
03 18 00 03 = float -500
03 19 00 03 = uint 1979711488
";

        /// <summary>
        /// Replace only takes effect while ReadingTests.USB225 contains exactly "adc 0 =
        /// 2189426688"; otherwise the adc value asked for is silently dropped.
        /// </summary>
        private static DeviceUSB225 Detect(string adc, string lines = "") =>
            DeviceFile.Detect<DeviceUSB225>(ReadingTests.USB225.Replace("adc 0 = 2189426688", "adc 0 = " + adc) + lines);

        /// <summary>
        /// A new repository detects the same device state again, because SimulatedDevices keeps
        /// each device until the file's path or text changes, so values read here came from the
        /// device.
        /// </summary>
        private static DeviceUSB225 DetectAgain() => (DeviceUSB225)new DeviceRepository().DetectDevices().First();

        [Fact]
        public void ReadsAndSetsTheCalibrationPointsOfAChannel()
        {
            var usb225 = Detect("2189426688");

            Assert.Equal(2, usb225.GetChannelXNumberOfLoadingPoints(0));
            Assert.Equal(new[] { 0f, 1000f }, usb225.GetChannelXAllLoadingPointsForDirection(0, CalibrationDirections.Positive).Select(p => p.Load));
            Assert.Empty(usb225.GetChannelXAllLoadingPointsForDirection(0, CalibrationDirections.Negative));
            usb225.SetChannelXLoadingPoint(0, new LoadingPoint { PointIndex = 1, Direction = CalibrationDirections.Positive, Load = 2000, ADCValue = 2315255808 });

            // 2189426688 lies 41943040 above 2147483648, a quarter of the 167772160 up to
            // 2315255808, so the point of 2000 gives 500.
            Assert.Equal(500, usb225.GetChannelXReading(0), 6);
            var point = DetectAgain().GetChannelXLoadingPoint(0, 1, CalibrationDirections.Positive);
            Assert.Equal(2000f, point.Load);
            Assert.Equal(2315255808u, point.ADCValue);
        }

        [Fact]
        public void StoresTheNegativePointsAfterThePositiveOnesAndReadsBelowTheOffsetOnTheirLine()
        {
            // The adc line holds two values, taken one after the other by the two readings below.
            var usb225 = Detect("2105540608 2189426688", "03 0b 00 = 01\n" + NegativePoints);

            Assert.Equal(new[] { 0f, -500f }, usb225.GetChannelXAllLoadingPointsForDirection(0, CalibrationDirections.Negative).Select(p => p.Load));
            // 2105540608 is 41943040 below the 2147483648 offset, a quarter of the 167772160 span
            // down to the -500 point at 1979711488, hence -125.
            Assert.Equal(-125, usb225.GetChannelXReading(0), 6);
            Assert.Equal(250, usb225.GetChannelXReading(0), 6);
            usb225.SetChannelXLoadingPoint(0, new LoadingPoint { PointIndex = 1, Direction = CalibrationDirections.Negative, Load = -1000, ADCValue = 1979711488 });

            // With the negative point at -1000 on the same ADC value, a quarter of the span now
            // reads -250.
            Assert.Equal(-250, usb225.GetChannelXReading(0), 6);
            var again = DetectAgain();
            Assert.Equal(-1000f, again.GetChannelXLoadingPoint(0, 1, CalibrationDirections.Negative).Load);
            Assert.Equal(1000f, again.GetChannelXLoadingPoint(0, 1, CalibrationDirections.Positive).Load);
        }

        [Fact]
        public void SettingTwoDirectionsBringsInTheNegativePoints()
        {
            var usb225 = Detect("2105540608", NegativePoints);

            // Without the extra preset of the previous test, the negative points count only once
            // the channel has two directions.
            usb225.SetChannelXNumberOfDirections(0, 2);

            Assert.Equal(new[] { 0f, -500f }, usb225.GetChannelXAllLoadingPointsForDirection(0, CalibrationDirections.Negative).Select(p => p.Load));
            Assert.Equal(-125, usb225.GetChannelXReading(0), 6);
        }

        [Theory]
        [InlineData("QIA128")]
        [InlineData("IDC250")]
        [InlineData("QIA131")]
        public void GivesTheLoadingPointsOfTheDirectionAskedFor(string model)
        {
            // dynamic lets the same calls run on whichever device class the model gives, bound at
            // run time.
            dynamic device = DeviceFile.Detect<Device>("[device]\nserial = FT3\nprotocol = qia\nmodel = " + model
                + "\n01 0a 00 = 00\n03 17 00 = 02\n03 18 00 00 = float 0\n03 18 00 01 = float 1000\n");

            IEnumerable<LoadingPoint> positive = device.GetProfileXAllLoadingPointsForDirection(0, CalibrationDirections.Positive);
            IEnumerable<LoadingPoint> negative = device.GetProfileXAllLoadingPointsForDirection(0, CalibrationDirections.Negative);

            Assert.Equal(new[] { 0f, 1000f }, positive.Select(p => p.Load));
            Assert.Empty(negative);
        }

        [Theory]
        [InlineData("QIA131")]
        [InlineData("IDC250")]
        public void CountsTheLoadingPointsOfTheProfileAskedFor(string model)
        {
            // Channel 0 is on profile 3, which holds 4 points while profile 0 holds 2, so a count
            // taken through the channel's profile gives 4.
            dynamic device = DeviceFile.Detect<Device>("[device]\nserial = FT3\nprotocol = qia\nmodel = " + model + "\n01 06 = 02\n01 0a 00 = 03\n03 17 00 = 02\n03 17 03 = 04\n");

            Assert.Equal(2, device.GetProfileXNumberOfLoadingPoints(0));
        }

        [Fact]
        public void Gen0BoardConvertsOnTheLineOfAPointJustSet()
        {
            var repository = new DeviceRepository();
            repository.MakeVirtualDevice("USB220", "555");
            var board = Assert.IsType<DeviceUSBGeneric>(repository.Devices.Single());

            board.SetChannelXLoadingPoint(0, new LoadingPoint { PointIndex = 1, Direction = CalibrationDirections.Positive, Load = 200, ADCValue = 5000 });

            // The mock board is calibrated 0 at ADC 0 and reads 5000 first.
            Assert.Equal(200, board.GetChannelXReading(0), 6);
        }

        [Fact]
        public void LinearizationFollowsTheIntermediatePoints()
        {
            // Points 0, 400 at 2231369728 and 1000 at 2315255808: 2189426688 is a quarter of the
            // straight line to 1000, giving 250, but halfway up the first segment to 400, giving
            // 200 with linearization on.
            var usb225 = Detect("2189426688", "03 17 00 = 03\n03 18 00 01 = float 400\n03 19 00 01 = uint 2231369728\n03 18 00 02 = float 1000\n03 19 00 02 = uint 2315255808\n");

            Assert.Equal(250, usb225.GetChannelXReading(0), 6);
            usb225.UseLinearization = true;
            Assert.Equal(200, usb225.GetChannelXReading(0), 6);
            usb225.UseLinearization = false;
            Assert.Equal(250, usb225.GetChannelXReading(0), 6);
        }
    
        [Fact]
        public void KeepsTheAlarmThresholdOfAScaledIDC250Channel()
        {
            var idc250 = DeviceFile.Detect<DeviceIDC250>("[device]\nserial = FT3\nprotocol = qia\nmodel = IDC250\n01 06 = 01\n01 0a 00 = 00\n03 17 00 = 02\n"
                + "03 18 00 00 = float 0\n03 19 00 00 = uint 2147483648\n03 18 00 01 = float 1000\n03 19 00 01 = uint 2315255808\n");

            // With a scale factor of 2 in place, the threshold of 500 must come back as 500 to 3
            // decimal places.
            idc250.SetChannelXScaleFactor(0, 2);
            idc250.SetChannelXAlarmXThresholdXValue(0, 1, 0, 500);

            Assert.Equal(500, idc250.GetChannelXAlarmXThresholdXValue(0, 1, 0), 3);
        }
    }
}
