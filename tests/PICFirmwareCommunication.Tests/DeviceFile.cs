using System;
using System.IO;
using System.Linq;
using ALDEVIA.Devices;

[assembly: Xunit.CollectionBehavior(DisableTestParallelization = true)]

namespace PICFirmwareCommunication.Tests
{
    /// <summary>
    /// Writes a device file of the test's own for the FTDI stand-in and points FTD2XX_DEVICES at it.
    /// </summary>
    internal static class DeviceFile
    {
        internal static void Attach(string text)
        {
            string path = Path.Combine(Path.GetTempPath(), "qia-" + Guid.NewGuid().ToString("N") + ".txt");
            File.WriteAllText(path, text);
            Environment.SetEnvironmentVariable("FTD2XX_DEVICES", path);
        }

        /// <summary>Attaches the blocks and returns the first device that detection finds.</summary>
        internal static T Detect<T>(params string[] blocks) where T : Device
        {
            Attach(string.Join("\n", blocks));
            return (T)new DeviceRepository().DetectDevices().First();
        }
    }
}
