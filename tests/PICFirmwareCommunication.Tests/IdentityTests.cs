/*
 * Checks that a USB225 reports the model, serial, firmware version and date, hardware version and
 * item number given in the device block of ReadingTests.USB225.
 */
using ALDEVIA.Devices;
using Xunit;

namespace PICFirmwareCommunication.Tests
{
    public class IdentityTests
    {
        [Fact]
        public void IdentifiesTheInstrument()
        {
            var usb225 = DeviceFile.Detect<DeviceUSB225>(ReadingTests.USB225);

            Assert.Equal("USB225", usb225.GetModelNumber());
            Assert.Equal("1001", usb225.GetInstrumentSerialNumber());
            Assert.Equal("1.4.2", usb225.GetFirmwareVersion());
            // The version string splits into its three dotted parts as numbers.
            Assert.Equal(new[] { 1, 4, 2 }, new[] { usb225.GetFirmwareVersionMajor(), usb225.GetFirmwareVersionMinor(), usb225.GetFirmwareVersionPatch() });
            // Month and year come back from the interface as two-digit strings, and the day comes
            // back from the device as a number.
            Assert.Equal(new[] { "03", "12", "24" }, new[] { usb225.DCI.GetFirmwareMonth(), usb225.GetFirmwareDay().ToString(), usb225.DCI.GetFirmwareYear() });
            Assert.Equal("3", usb225.DCI.GetHardwareVersion());
            Assert.Equal("FSH03633", usb225.GetItemNumber());
        }
    }
}
