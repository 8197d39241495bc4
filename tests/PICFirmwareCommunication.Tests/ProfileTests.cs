/*
 * Checks that channel settings are stored in the profile the channel has selected, so a write
 * through a channel reads back through that profile number. It also checks the default profile of
 * a channel whose selection byte is ff, calibration dates read back unchanged, and EEPROM reads
 * and writes.
 */
using System;
using ALDEVIA.Devices;
using Xunit;

namespace PICFirmwareCommunication.Tests
{
    public class ProfileTests
    {
        [Fact]
        public void KeepsNamesNumbersAndCalibrationDateInTheProfileTheChannelUses()
        {
            var usb225 = DeviceFile.Detect<DeviceUSB225>(ReadingTests.USB225);
            var calibrated = new DateTime(2024, 5, 17, 14, 30, 5);

            // Channel 1 selects profile 2, so the channel writes below must show up under profile
            // 2.
            Assert.Equal(2, usb225.GetDeviceChannelSelectedProfileNoCache(1));
            usb225.SetChannelXProfileName(1, "Fz");
            usb225.SetChannelXNumber(1, 7);
            usb225.SetChannelXProfileNumber(0, 5);
            usb225.SetChannelXCalibrationDateAndTime(1, calibrated);

            Assert.Equal("Fz", usb225.GetProfileXProfileName(2));
            // Channel 0 is on profile 0, which had no name written, so it reads "None".
            Assert.Equal("None", usb225.GetChannelXProfileName(0));
            Assert.Equal(new[] { 5, 7 }, new[] { usb225.GetChannelXProfileNumber(0), usb225.GetProfileXNumber(2) });
            Assert.Equal(calibrated, usb225.GetProfileXCalibrationDateAndTime(2));
        }

        [Fact]
        public void ReadsBackACalibrationDateOfTheYears2000To2009()
        {
            var usb225 = DeviceFile.Detect<DeviceUSB225>(ReadingTests.USB225);
            var calibrated = new DateTime(2008, 6, 7, 8, 9, 10);

            usb225.SetChannelXCalibrationDateAndTime(0, calibrated);

            // A calibration year from 2000 to 2009 must read back exactly as it was written.
            Assert.Equal(calibrated, usb225.GetProfileXCalibrationDateAndTime(0));
        }

        [Fact]
        public void GivesAChannelWithoutAProfileItsDefault()
        {
            // An ff selection byte for channel 1 counts as no profile.
            var usb225 = DeviceFile.Detect<DeviceUSB225>(ReadingTests.USB225.Replace("01 0a 01 = 02", "01 0a 01 = ff"));

            // The USB225 still puts channel 1 on profile 2, and its ADC value equals that
            // profile's top point, so it reads 100.
            Assert.Equal(2, usb225.GetDeviceChannelSelectedProfileNoCache(1));
            Assert.Equal(100, usb225.GetChannelXReading(1), 6);
        }

        [Fact]
        public void GivesAQIA128ChannelWithoutAProfileTheDefaultOnThatChannel()
        {
            var qia128 = DeviceFile.Detect<DeviceQIA128>("[device]\nserial = FT8\nprotocol = qia\nmodel = QIA128\n01 06 = 02\n01 0a 00 = 03\n01 0a 01 = ff\n");

            // On a QIA128 the default for channel 1 is 0, not the USB225's 2, while channel 0
            // keeps its stored 3.
            Assert.Equal(new[] { 3, 0 }, new[] { qia128.GetDeviceChannelSelectedProfileNoCache(0), qia128.GetDeviceChannelSelectedProfileNoCache(1) });
        }

        [Fact]
        public void ReadsAndWritesTheEeprom()
        {
            var usb225 = DeviceFile.Detect<DeviceUSB225>(ReadingTests.USB225 + "eeprom 100 = 01 02 03\n");

            usb225.SetEEPROMAddress(0x101, 0xAB);

            // Only 0x101 changes; 0x103 had no preset byte and reads 0xFF.
            Assert.Equal(new byte[] { 0x01, 0xAB, 0x03, 0xFF }, usb225.ReadEEPROMAddress(0x100, 4));
        }
    }
}
