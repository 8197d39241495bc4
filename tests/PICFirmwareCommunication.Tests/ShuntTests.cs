/*
 * Checks shunt settings. A USB225 chooses among named values through ISupportShuntWithOptions and
 * refuses any other. A QIA123 switches its shunt on and off, raising an event for each change.
 */
using System;
using ALDEVIA.Devices;
using Xunit;

namespace PICFirmwareCommunication.Tests
{
    public class ShuntTests
    {
        [Fact]
        public void SetsTheShuntOfAUSB225AmongItsValues()
        {
            ISupportShuntWithOptions shunt = DeviceFile.Detect<DeviceUSB225>(DetectionTests.USB225 + "01 0b 00 = 01\n");

            Assert.Equal(new[] { "Off", "150 kΩ", "60.4 kΩ", "43 kΩ" }, shunt.GetAvailableShuntValues());
            // The preset shunt byte 01 selects the second entry of the list.
            Assert.Equal("150 kΩ", shunt.GetShuntValue());
            shunt.SetShuntValue("60.4 kΩ");
            Assert.Equal("60.4 kΩ", shunt.GetShuntValue());
            // A value not in the list throws and leaves 60.4 kΩ in place.
            Assert.Throws<ArgumentException>(() => shunt.SetShuntValue("100 kΩ"));
            Assert.Equal("60.4 kΩ", shunt.GetShuntValue());
        }

        [Fact]
        public void SwitchesTheShuntOfAQIA123AndTellsItsListeners()
        {
            var device = DeviceFile.Detect<DeviceQIA123>("[device]\nserial = FT5\ndescription = QIA123 FT230X\nprotocol = qia\nmodel = QIA123\ninstrument serial = 5005\n");
            int changes = 0;
            device.ShuntStateChanged += (s, e) => changes++;

            Assert.False(device.ShuntIsEnabled);
            device.ShuntIsEnabled = true;
            Assert.True(device.ShuntIsEnabled);
            device.ShuntIsEnabled = false;
            Assert.False(device.ShuntIsEnabled);
            // Two changes, on and then off, must raise exactly two events.
            Assert.Equal(2, changes);
        }
    }
}
