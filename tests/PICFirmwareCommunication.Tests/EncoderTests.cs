/*
 * Checks a QTA144's encoder through the ISupportEncoderReading interface, on a device file with
 * preset encoder counts. The tests cover pulses per rotation, sampling rate, angle and rpm, and
 * the encoder's on/off state.
 */
using ALDEVIA.Devices;
using Xunit;

namespace PICFirmwareCommunication.Tests
{
    public class EncoderTests
    {
        [Fact]
        public void ReadsAngleAndRpmFromTheCountsWithTheStoredPulsesPerRotation()
        {
            var qta144 = DeviceFile.Detect<DeviceQTA144>(DetectionTests.QTA144 + "01 0a 00 = 00\n03 14 00 = 03\nencoder = 200 -300\n");
            ISupportEncoderReading encoder = qta144;

            qta144.SetChannelXPulsesPerRotation(0, 800);

            Assert.Equal(800, qta144.GetChannelXPulsesPerRotation(0));
            Assert.Equal("100", encoder.GetChannelXEncoderSamplingRate(0));
            var clockwise = encoder.GetEncoderReadings();
            // With 800 pulses per rotation and the 100 Hz rate read above, 200 counts are 200/800
            // of 360 = 90 degrees. They are also 200·100/800 = 25 rotations a second, or 1500 rpm.
            Assert.Equal((90.0, 1500.0), (clockwise.ClockwiseAngle, clockwise.ClockwiseRPM));
            // A counter-clockwise count (second pair) also fills the clockwise fields.
            var counterClockwise = encoder.GetEncoderReadings();
            // The -300 count gives 300/800 of 360 = 135 degrees and 300·100/800·60 = 2250 rpm.
            Assert.Equal((135.0, 2250.0), (counterClockwise.ClockwiseAngle, counterClockwise.ClockwiseRPM));
        }

        [Fact]
        public void GivesThePulsesPerRotationAndSwitchesTheEncoderThroughItsInterface()
        {
            ISupportEncoderReading encoder = DeviceFile.Detect<DeviceQTA144>(DetectionTests.QTA144 + "01 0a 00 = 00\n03 13 00 = 03 e8\n01 3d 00 = 01\n");

            // The stored bytes 03 e8 are 1000 in hexadecimal.
            Assert.Equal(1000u, encoder.GetChannelXEncoderPPR(0));
            Assert.True(encoder.ChannnelXEncoderIsEnabled(0));
            encoder.SetChannelXEncoderState(0, false);
            Assert.False(encoder.ChannnelXEncoderIsEnabled(0));
        }
    }
}
