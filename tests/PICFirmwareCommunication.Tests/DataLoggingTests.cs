/*
 * Downloads logs from a detected IHH505 and converts them with LogDataService. The preamble read
 * for a log number supplies the source, rate and length that DownloadLog and the converter work
 * from, so GetDataLoggingPreamble comes before DownloadLog. The tests cover a bridge log scaled by
 * profile 0's two loading points, an encoder log turned into angles and rpm, and the timestamp of
 * a log started on a twelve-hour clock in the afternoon.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using ALDEVIA.CommonEnums;
using ALDEVIA.DeviceCommunication;
using ALDEVIA.Devices;
using ALDEVIA.EventArgExtensions;
using ALDEVIA.Services.StreamingServices.Gen1StreamDataConverter.IHH505StreamingService;
using Xunit;

namespace PICFirmwareCommunication.Tests
{
    public class DataLoggingTests
    {
        // Profile 0: 0 to 1000 lb over ADC 0x80000000 to 0x8A000000; log 1: four 3-byte bridge
        // samples at 20 Hz (rate code 04) with profile 0.
        internal const string IHH505 = @"[device]
serial = FT5
description = IHH505 FT230X
protocol = qia
model = IHH505
instrument serial = 5005
adc 0 = 2147483648 2164260864
log 1 = 03 04 01 00 00 4
03 17 00 = 02
03 18 00 00 = float 0
03 19 00 00 = uint 2147483648
03 18 00 01 = float 1000
03 19 00 01 = uint 2315255808
";

        [Fact]
        public void DownloadsALogAndConvertsItWithItsPreamble()
        {
            var ihh505 = DeviceFile.Detect<DeviceIHH505>(IHH505);
            var progress = new List<LogDownloadUpdateEventArgs>();
            ihh505.LogDownloadUpdate += (sender, e) => progress.Add(e);

            var preamble = ihh505.GetDataLoggingPreamble(1);
            var log = new LogDataService(preamble, ihh505.DownloadLog(preamble));

            // Four 3-byte samples give the preamble length of 12.
            Assert.Equal((IHH505StatusEnum.OK, IHH505Source.BRIDGE, IHH505DataRates.LOG_RATE_20_SPS, 12u), (preamble.Status, preamble.DataSource, preamble.DataRate, preamble.Length));
            var readings = log.ConvertRawDataToEngineeringUnit();
            // Scaling follows profile 0's line. The first ADC value, 2147483648, is the zero point
            // and reads 0. The second, 2164260864, is 16777216 above it, a tenth of the 167772160
            // span to 1000, so it reads 100. The expected values repeat these two in turn.
            Assert.Equal(new[] { "0", "100", "0", "100" }, readings.Select(r => r.ConvertedValue));
            Assert.Equal(17, progress.Last().Downloaded);
        }

        [Fact]
        public void ReadsAnEncoderLogAsTwoCountsARecordWithThePreamblesPulsesPerRotation()
        {
            // Log 2: two 4-byte encoder records at 100 Hz (rate code 07); profile 0 has 1000 PPR.
            var ihh505 = DeviceFile.Detect<DeviceIHH505>(IHH505 + "log 2 = 04 07 04 00 00 2\nencoder = 250 -500\n03 13 00 = 03 e8\n");

            var preamble = ihh505.GetDataLoggingPreamble(2);
            var readings = new LogDataService(preamble, ihh505.DownloadLog(preamble)).ConvertRawDataToEngineeringUnit();

            // With 1000 pulses per rotation, 250 counts are 90 degrees clockwise. At 100 records a
            // second they are 25000 counts/s, which is 1500 rpm. The -500 counts go
            // counter-clockwise as 180 degrees and 3000 rpm.
            Assert.Equal(new[] { (90.0, 0.0, 1500.0, 0.0), (0.0, 180.0, 0.0, 3000.0) }, readings.Select(r => (r.CWAngle, r.CCWAngle, r.CWRpm, r.CCWRpm)));
        }
    
        [Fact]
        public void DatesALogStartedOnATwelveHourClockInTheAfternoon()
        {
            var ihh505 = DeviceFile.Detect<DeviceIHH505>(IHH505);
            var dci = (IFirmwareVersion2CommunicationInterface)ihh505.DCI;

            dci.SetSystemTimeSettings(false, true, 0x01, 0x30, 0x00);
            dci.SetDeviceLogStartState(1, 1);
            // The pause lets the running log record before it is stopped, so the download has a
            // first reading to date.
            Thread.Sleep(200);
            dci.SetDeviceLogStartState(1, 0);
            var preamble = ihh505.GetDataLoggingPreamble(1);
            var readings = new LogDataService(preamble, ihh505.DownloadLog(preamble)).ConvertRawDataToEngineeringUnit();

            // The timestamp must come back in hour 13, not hour 1, so an afternoon time on the
            // twelve-hour clock has to be turned into 24-hour time.
            Assert.Equal(13, DateTime.Parse(readings.First().TimeStamp).Hour);
        }
    }
}
