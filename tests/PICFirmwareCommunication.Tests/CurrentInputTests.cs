/*
 * Exercises an IDC250's current-input, I/O-function and DAC-calibration settings on a device
 * detected from a device file built with the Instrument helper of AnalogOutputTests. Each test
 * writes through a channel or I/O method and reads the value back, often through the profile the
 * channel uses. It also checks the change event, and checks that a refused value throws without
 * overwriting the stored one.
 */
using System;
using ALDEVIA.Devices;
using Xunit;
using static PICFirmwareCommunication.Tests.AnalogOutputTests;

namespace PICFirmwareCommunication.Tests
{
    public class CurrentInputTests
    {
        [Fact]
        public void IDC250CurrentInputIsSetForTheChannelsProfile()
        {
            // Channel 0 of this device reads back through profile 3, so the assertions below
            // expect channel writes to land in that profile.
            var idc250 = DeviceFile.Detect<DeviceIDC250>(Instrument("IDC250", "14"));
            int? changedChannel = null;
            idc250.ChannelXCurrentInputChanged += (s, e) => changedChannel = e.ChannelNumber;

            idc250.SetChannelXCurrentInput(0, "Current Output");

            Assert.Equal("Current Output", idc250.GetProfileXCurrentInput(3));
            Assert.Equal(0, changedChannel);
            // A refused input must throw ArgumentException, and the next assertion checks that it
            // leaves "Current Output" in place.
            Assert.Throws<ArgumentException>(() => idc250.SetChannelXCurrentInput(0, "Current Input"));
            Assert.Equal("Current Output", idc250.GetChannelXCurrentInput(0));
        }

        [Fact]
        public void IDC250MapsAFunctionToOneIONumber()
        {
            var idc250 = DeviceFile.Detect<DeviceIDC250>(Instrument("IDC250", "14"));
            int? changedIO = null;
            idc250.IOFunctionMappingChanged += (s, e) => changedIO = e.IONumber;

            idc250.SetIOFunction(2, "Hold Reading");

            Assert.Equal("Hold Reading", idc250.GetIOFunctionForIONumber(2));
            // An I/O number that no function was set on reads as "No Function Mapped".
            Assert.Equal("No Function Mapped", idc250.GetIOFunctionForIONumber(1));
            Assert.Equal(2, changedIO);
            Assert.Throws<ArgumentException>(() => idc250.SetIOFunction(1, "Toggle Zero"));
        }

        [Fact]
        public void IDC250DACCalibrationSharesOneSlotBetweenTheDirections()
        {
            // Profile 3 has three loading points.
            var idc250 = DeviceFile.Detect<DeviceIDC250>(Instrument("IDC250", "14", "03 17 03 = 03\n"));

            idc250.DACMaxVoltageIsEnabled = true;
            idc250.SetChannelXDACOutputRange(0, "4mA - 20mA");
            idc250.SetChannelXDACCalibrationPoint(0, new DACCalibrationPoint { PointIndex = 2, BitCount = 40000, Direction = CalibrationDirections.Positive });
            idc250.SetChannelXDACCalibrationPoint(0, new DACCalibrationPoint { PointIndex = 1, BitCount = 50000, Direction = CalibrationDirections.Negative });

            Assert.True(idc250.DACMaxVoltageIsEnabled);
            Assert.Equal(20, idc250.GetDACMaxVoltage(0));
            // The last positive point is the first negative one: slots 0-2, then 2-4.
            Assert.Equal(40000u, idc250.GetChannelXDACCalibrationPoint(0, 0, CalibrationDirections.Negative).BitCount);
            // With three loading points, negative index 1 is slot 3, the one written with 50000
            // above. Reading it through profile 3 shows that the channel write went to that
            // profile.
            Assert.Equal(50000u, idc250.GetProfileXDACCalibrationPoint(3, 1, CalibrationDirections.Negative).BitCount);
            // Positive index 1 is slot 1, which nothing wrote, so it reads 0.
            Assert.Equal(0u, idc250.GetChannelXDACCalibrationPoint(0, 1, CalibrationDirections.Positive).BitCount);
        }
    }
}
