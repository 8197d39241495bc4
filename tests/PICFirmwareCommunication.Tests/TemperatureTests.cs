/*
 * Tests board temperature readings and sensor-health classification by feeding device text blocks
 * through DeviceFile, then querying the detected devices through ISupportTemperature and
 * ISupportSensorHealth. Each device model turns the same raw register text into a result in its
 * own way.
 */
using System.Linq;
using ALDEVIA.Devices;
using Xunit;

namespace PICFirmwareCommunication.Tests
{
    public class TemperatureTests
    {
        /// <summary>
        /// Builds one device section with an FT serial, the qia protocol and the model name, and
        /// appends the extra register lines.
        /// </summary>
        private static string Block(string model, int serial, string extra) =>
            $"[device]\nserial = FT{serial}\ndescription = {model} FT230X\nprotocol = qia\nmodel = {model}\ninstrument serial = {serial}\n{extra}\n";

        [Fact]
        public void ReadsTheBoardTemperatureOfAUSB225()
        {
            // The raw value 896 gives 721.875 mV, so (760 − 721.875) / 1.55 ≈ 24.5968.
            ISupportTemperature device = DeviceFile.Detect<DeviceUSB225>(DetectionTests.USB225 + "temperature = 896\n");

            // (760 − 3300·raw/4096 mV) / 1.55
            Assert.Equal(24.5968, device.GetDeviceTemperature(), 4);
        }

        [Fact]
        public void QIA128AndIDC250TakeTheBoardReadingTheirOwnWay()
        {
            DeviceFile.Attach(Block("QIA128", 9101, "temperature = 16777215") + Block("IDC250", 9102, "temperature = 31"));
            // The indexed asserts rely on detection returning devices in the order they were
            // attached.
            var devices = new DeviceRepository().DetectDevices().Cast<ISupportTemperature>().ToList();

            Assert.Equal(3960, devices[0].GetDeviceTemperature(), 6);
            Assert.Equal(31, devices[1].GetDeviceTemperature());
        }

        [Fact]
        public void JudgesSensorHealthByEachModelsExcitationLimits()
        {
            string currents = "01 18 00 = uint {0}\n01 18 01 = uint {1}\n01 18 02 = uint {2}\n01 18 03 = uint {3}";
            // Each pair straddles a model's limits: QIA125 accepts 1130 to 1690, and IAA105
            // accepts 93 to 3775. Values below the range read as open circuit, and values above it
            // read as short circuit.
            DeviceFile.Attach(Block("QIA125", 9104, string.Format(currents, 1129, 1130, 1690, 1691))
                + Block("IAA105", 9105, string.Format(currents, 92, 93, 3775, 3776)));
            var devices = new DeviceRepository().DetectDevices().Cast<ISupportSensorHealth>().ToList();

            foreach (var device in devices)
                Assert.Equal(new[] { "Open Circuit", "In Range", "In Range", "Short Circuit" },
                    Enumerable.Range(0, 4).Select(device.GetChannelXSensorHealth));
        }
    }
}
