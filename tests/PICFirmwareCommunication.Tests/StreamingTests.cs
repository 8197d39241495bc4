/*
 * Streams calibrated load values from detected devices and converts recorded stream files. Each
 * test puts channel 0 on profile 0 with two loading points, then streams until the ADC list comes
 * back as converted loads. PreStreamingOperations, or its async form, must come before reading and
 * PostStreamingOperations after it; AssertStopped then checks that no raw data arrives. At 4800 Hz
 * the USB225 and IDC250 use three-byte packets and the USB225 a separate converter class, while
 * QIA123 and QIA128 are given 24-bit values.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using ALDEVIA.Devices;
using Xunit;

namespace PICFirmwareCommunication.Tests
{
    public class StreamingTests
    {
        // Channel 0 on profile 0: 0 to 1000 over two loading points, 20 Hz (rate key 4).
        private const string Calibration = "01 0a 00 = 00\n03 17 00 = 02\n03 18 00 00 = float 0\n03 18 00 01 = float 1000\n03 1e 00 = 04\n";
        // Points at 0x80000000 and 0x8A000000; the ADC list reads 100, 400 and 250.
        private const string Points32 = "03 19 00 00 = uint 2147483648\n03 19 00 01 = uint 2315255808\nadc 0 = 2164260864 2214592512 2189426688\n";
        // The same in 24-bit values, as the models whose converter does not shift the bytes read them.
        private const string Points24 = "03 19 00 00 = uint 8388608\n03 19 00 01 = uint 9043968\nadc 0 = 8454144 8650752 8552448\n";
        private const string UsbRates = "sampling rates = 2.5 5 10 16.6 20 50 60 100 400 1200 2400 4800\n";
        /// <summary>
        /// These are the loads the ADC list converts to. 2164260864 is 16777216 above the zero
        /// point, a tenth of the 167772160 span, so it reads 100. 2214592512 is four tenths of the
        /// span, so 400, and 2189426688 is a quarter, so 250.
        /// </summary>
        private static readonly string[] Loads = { "100", "400", "250" };

        [Theory]
        [InlineData("20")]
        [InlineData("4800")]
        public void USB225StreamsConvertedValuesUntilStopped(string rate)
        {
            var device = DeviceFile.Detect<DeviceUSB225>(Block("USB225") + Calibration + Points32);
            device.SetChannelXSamplingRate(0, rate);

            device.PreStreamingOperations();
            AssertLoads(Collect(device));
            device.PostStreamingOperations();

            AssertStopped(device);
        }

        [Fact]
        public void USB225ReadHoldsEveryPacketDueSinceTheLastRead()
        {
            var device = DeviceFile.Detect<DeviceUSB225>(Block("USB225") + Calibration + Points32);
            device.SetChannelXSamplingRate(0, "1200");

            device.PreStreamingOperations();
            Thread.Sleep(50);
            // At 1200 Hz, 50 ms covers about 60 packets, so a single read after the pause must
            // already hold at least the four values AssertLoads needs.
            var values = device.GetStreamingDataConverted().Select(p => p.ConvertedValue).ToList();
            device.PostStreamingOperations();

            AssertLoads(values);
        }

        [Fact]
        public void USB225HandsOutTheTopRateConverterAtItsOwnTopRate()
        {
            var device = DeviceFile.Detect<DeviceUSB225>(Block("USB225") + Calibration + Points32);

            device.SetChannelXSamplingRate(0, "4800");
            // Only the 4800 rate gets the top-rate converter; 2400 gets the single-ADC one.
            Assert.IsType<USB225MaxSPSStreamDataConverter>(device.GetStreamDataConverter());
            device.SetChannelXSamplingRate(0, "2400");
            Assert.IsType<SingleADCStreamDataConverter>(device.GetStreamDataConverter());
        }

        [Theory]
        [InlineData("QIA123", Points24 + "stream checksum offset = 1\n")]
        [InlineData("QIA128", Points24)]
        [InlineData("QIA131", Points32)]
        [InlineData("IDC250", Points32)]
        public async Task OtherModelsStreamConvertedValues(string model, string points)
        {
            var device = (ISupportStreaming)DeviceFile.Detect<Device>(Block(model) + Calibration + points);

            // Models other than the USB225 are started through the async pre-streaming call.
            await device.PreStreamingOperationsAsync();
            AssertLoads(Collect(device));
            device.PostStreamingOperations();

            AssertStopped(device);
        }

        [Theory]
        [InlineData("USB225", "20", 4)]
        [InlineData("USB225", "4800", 3)]
        [InlineData("IDC250", "4800", 3)]
        public void ConverterTurnsARawStreamFileIntoConvertedValues(string model, string rate, int packetSize)
        {
            var device = DeviceFile.Detect<Device>(Block(model) + Calibration + Points32);
            ((ISupportDigitalCharacteristics)device).SetChannelXSamplingRate(0, rate);
            string raw = Path.GetTempFileName(), converted = raw + ".json";
            byte[] packets = new[] { 0x81000000u, 0x84000000u, 0x82800000u, 0x81000000u }.SelectMany(adc => Packet(adc, packetSize)).ToArray();
            // Adding one to the last byte of the third packet breaks its checksum. The 250 reading
            // is therefore dropped, and the expected values are 100, 400 and 100.
            packets[3 * packetSize - 1]++;    // the third packet fails its checksum and is left out
            // The first capture starts with the stream's acknowledgement; a packet straddles the captures.
            var captures = new[] { new byte[] { 0, 5, 0, 0x0C, 0x3A }.Concat(packets.Take(5)), packets.Skip(5) };
            // Each capture becomes one line holding a timestamp, '#', and its bytes as
            // comma-separated decimals.
            File.WriteAllLines(raw, captures.Select(c => DateTime.Now + "#" + string.Join(",", c)));

            var converter = ((ISupportStreaming)device).GetStreamDataConverter(raw, converted);
            converter.RunFileParsingLogic(CancellationToken.None, false);

            // The packet split across the two lines must still be joined and converted.
            Assert.Equal(new[] { "100", "400", "100" }, converter.ConvertDataFile().Select(p => p.ConvertedValue));
        }

        /// <summary>
        /// The USB225 block adds the rate list that its sampling-rate setter checks against. Other
        /// models get a generic block with instrument serial 3003.
        /// </summary>
        private static string Block(string model) => model == "USB225" ? DetectionTests.USB225 + UsbRates
            : "[device]\nserial = FT3\ndescription = " + model + "\nprotocol = qia\nmodel = " + model + "\ninstrument serial = 3003\n01 06 = 01\n";

        /// <summary>A stream packet of a 32-bit ADC value: H M L C, or H M C at the top rate.</summary>
        private static byte[] Packet(uint adc, int size)
        {
            // These are the top three bytes of the value; the low byte is never sent.
            byte[] bytes = { (byte)(adc >> 24), (byte)(adc >> 16), (byte)(adc >> 8) };
            int sum = 0;
            // Byte i counts i+1 times and only the low 8 bits are kept. For 0x82800000 in a 4-byte
            // packet, 0x82 + 2·0x80 = 386, sent as 130. In a 3-byte packet the third byte is left
            // out and the checksum takes its place.
            for (int i = 0; i < size - 1; i++) sum += bytes[i] * (i + 1);
            return bytes.Take(size - 1).Concat(new[] { (byte)sum }).ToArray();
        }

        private static List<string> Collect(ISupportStreaming device)
        {
            var values = new List<string>();
            var clock = Stopwatch.StartNew();
            // Reads keep going until four values have arrived or five seconds pass, so a stalled
            // stream fails in AssertLoads instead of hanging.
            while (values.Count < 4 && clock.ElapsedMilliseconds < 5000)
                values.AddRange(device.GetStreamingDataConverted().Select(p => p.ConvertedValue));
            return values;
        }

        /// <summary>The values follow the ADC list in turn, from wherever the stream began in it.</summary>
        private static void AssertLoads(List<string> values)
        {
            Assert.True(values.Count >= 4, "streamed " + values.Count + " values");
            Assert.Contains(values[0], Loads);
            int first = Array.IndexOf(Loads, values[0]);
            // Values must follow the list cyclically from the first one: starting at "400", the
            // expected run is 400, 250, 100, 400.
            Assert.Equal(values, values.Select((v, i) => Loads[(first + i) % Loads.Length]));
        }

        private static void AssertStopped(ISupportStreaming device)
        {
            // The pause gives a stream that has not really stopped time to deliver bytes, which
            // would make the next read non-empty.
            Thread.Sleep(200);
            Assert.Empty((byte[])device.GetStreamingData());
        }
    }
}
