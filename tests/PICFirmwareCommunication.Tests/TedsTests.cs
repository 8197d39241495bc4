using System;
using System.Linq;
using ALDEVIA.Devices;
using Xunit;

namespace PICFirmwareCommunication.Tests
{
    public class TedsTests
    {
        /// <summary>
        /// A USB225 whose channel 0 is on the given profile, calibrated from 0 at ADC 2^31 to 1000
        /// at ADC 2^31 + 167772160; channel 1 on profile 2.
        /// </summary>
        private static string USB225(int serial, string item, string extra, int profile = 0) => $@"[device]
serial = FT{serial}
description = USB225 FT230X
protocol = qia
model = USB225
item number = {item}
instrument serial = {serial}
firmware = 4.3.1
01 0a 00 = 0{profile}
01 0a 01 = 02
03 17 0{profile} = 02
03 18 0{profile} 00 = float 0
03 19 0{profile} 00 = uint 2147483648
03 18 0{profile} 01 = float 1000
03 19 0{profile} 01 = uint 2315255808
03 1e 0{profile} = 04
adc 0 = 2231369728
{extra}";

        /// <summary>
        /// TEDS pages 0–2 as presets of 01/1E: each field's bits least significant first, counted
        /// over the pages without their first (checksum) byte, as the TEDS decoder reads them.
        /// </summary>
        private static string TedsPages(params (int bit, int length, uint value)[] fields)
        {
            var image = new byte[3 * 32];
            foreach (var (bit, length, value) in fields)
                for (int i = 0; i < length; i++)
                {
                    int at = bit + i, kept = at / 8;
                    if ((value >> i & 1) != 0) image[kept / 31 * 32 + 1 + kept % 31] |= (byte)(1 << at % 8);
                }
            return string.Concat(Enumerable.Range(0, 3).Select(p => $"01 1e {p:x2} = {BitConverter.ToString(image, p * 32, 32).Replace('-', ' ')}\n"));
        }

        /// <summary>Serial 123456, unit lb, loads 0 to 2000, full-scale range 0.5 (of 1000).</summary>
        private static readonly string Sensor = TedsPages(
            (40, 24, 123456), (74, 6, (uint)TEDSUnitOfMeasureEnum.lb), (80, 32, BitConverter.SingleToUInt32Bits(0f)),
            (112, 32, BitConverter.SingleToUInt32Bits(2000f)), (178, 32, BitConverter.SingleToUInt32Bits(0.5f)))
            + "01 1f = 2d 11 22 33 44 55 66 77\n";

        [Fact]
        public void ProEliteReadsItsTedsSensorAndScalesChannel0FromIt()
        {
            var device = DeviceFile.Detect<DeviceUSB225>(USB225(7001, "FSH04454", Sensor));
            ISupportTEDS teds = device;

            Assert.True(teds.TEDSIsConnected());
            Assert.Equal(0x2d, teds.GetTEDSTemplate());
            Assert.Equal("123456", teds.GetTEDSSerialNumber());
            Assert.Equal((uint)TEDSUnitOfMeasureEnum.lb, teds.GetTEDSEngineeringUnit());
            Assert.Equal(2000, teds.GetTEDSMaxCapacity());
            // The rate is set back after the TEDS read (20 Hz is key 4 of the ProElite table too).
            Assert.Equal("20", device.GetChannelXSamplingRate(0));
            // The TEDS full scale, 0.5 · 1000 on the calibration's line (ADC 2^31 + 83886080), reads
            // as the capacity.
            Assert.Equal(2, device.GetChannelXNumberOfLoadingPoints(0));
            Assert.Equal(2000, device.GetChannelXReading(0), 3);

            byte[] block = teds.GetTEDSData(0, 0).Take(8).ToArray();
            block[6]++;
            teds.SetTEDSData(0, 0, block);
            teds.ReloadTEDSData();
            Assert.Equal(block, teds.GetTEDSData(0, 0).Take(8));
            Assert.Equal("123457", teds.GetTEDSSerialNumber());

            teds.SetAutoTEDS(true);
            Assert.True(teds.GetAutoTEDS());
            teds.SetAutoTEDS(false);
            Assert.False(teds.GetAutoTEDS());
        }

        [Fact]
        public void ReadsTedsOnlyOnTheProEliteItemAndScalesOnlyOnProfile0()
        {
            DeviceFile.Attach(USB225(7002, "FSH03633", Sensor) + USB225(7003, "FSH03633", string.Empty) + USB225(7004, "FSH04454", Sensor, profile: 1));
            var devices = new DeviceRepository().DetectDevices().Cast<DeviceUSB225>().ToList();

            Assert.True(devices[0].TEDSIsConnected());
            Assert.Null(devices[0].GetTEDSData(0, 0));
            Assert.Equal(500, devices[0].GetChannelXReading(0), 3);
            Assert.False(devices[1].TEDSIsConnected());
            Assert.NotNull(devices[2].GetTEDSData(0, 0));
            Assert.Equal(500, devices[2].GetChannelXReading(0), 3);
        }

        [Fact]
        public void AutoTedsTakesTheV1CommandAfterFirmware431AndReadsNeverSetAsOn()
        {
            var device = DeviceFile.Detect<DeviceUSB225>(USB225(7005, "FSH03633", "01 21 = 00\n01 22 = ff\n").Replace("4.3.1", "4.3.2"));

            Assert.True(device.GetAutoTEDS());
            device.SetAutoTEDS(false);
            Assert.False(device.GetAutoTEDS());
        }
    }
}
