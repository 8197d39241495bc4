/*
 * Checks device discovery from the device file that DeviceFile points FTD2XX_DEVICES at.
 * DeviceRepository maps each [device] block's model to its device class, raises discovery and
 * count events, and drops devices on disconnect. Without the variable nothing is found, and the
 * threaded DeviceDetector reports a single entry once. The tests share that process-wide variable,
 * which is why test parallelization is turned off for the assembly.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using ALDEVIA.Devices;
using Xunit;

namespace PICFirmwareCommunication.Tests
{
    public class DetectionTests
    {
        internal const string USB225 = @"[device]
serial = FT1
description = USB225 FT230X
protocol = qia
model = USB225
item number = FSH03633
instrument serial = 1001
01 0a 01 = 02
";
        internal const string QTA144 = @"[device]
serial = FT2
description = QTA144 FT230X
protocol = qia
model = QTA144
instrument serial = 2002
";

        [Fact]
        public void DetectsEachModelAsItsDeviceClassAndDisconnects()
        {
            DeviceFile.Attach(USB225 + QTA144);
            var repository = new DeviceRepository();
            var discovered = new List<Device>();
            int count = 0;
            repository.DeviceDiscovered += (sender, device) => discovered.Add(device);
            repository.DeviceCountDetected += (sender, e) => count = e.Count;

            var devices = repository.DetectDevices();

            // Discovery events must fire for each detected device in the same order as the
            // returned list.
            Assert.Equal(devices, discovered);
            Assert.Equal(2, count);
            Assert.Collection(devices,
                d => Assert.IsType<DeviceUSB225>(d),
                d => Assert.IsType<DeviceQTA144>(d));
            // A device is disconnected by model and instrument serial, so only the USB225 with
            // serial 1001 should remain.
            repository.DisconnectDevice("QTA144", "2002");
            Assert.Equal(new[] { "1001" }, repository.Devices.Select(d => d.GetInstrumentSerialNumber()));
            repository.DisconnectAllDevices();
            Assert.Empty(repository.Devices);
        }

        [Fact]
        public void FindsNothingWithoutADeviceFile()
        {
            // Clearing the variable leaves detection with no device file to read, and the test
            // expects an empty list.
            Environment.SetEnvironmentVariable("FTD2XX_DEVICES", null);

            Assert.Empty(new DeviceRepository().DetectDevices());
        }

        [Fact]
        public void DetectsWhileTheDetectorThreadRuns()
        {
            DeviceFile.Attach(USB225);
            var detector = new ALDEVIA.DeviceDiscovery.DeviceDetector();
            int found = 0;
            detector.DeviceEntryDiscovered += (sender, entry) => found++;
            detector.StartDetectorOnSeperateThread();
            try
            {
                // The pause gives the detector thread time to run before the synchronous call, so
                // both get to detect; the single entry must still be reported only once.
                System.Threading.Thread.Sleep(100);
                detector.DetecDevicesSync();
            }
            finally
            {
                // Stopping in finally keeps the detector thread from outliving a failed assertion
                // and running into later tests.
                detector.StopDetection();
            }

            Assert.Equal(1, found);
        }
    }
}
