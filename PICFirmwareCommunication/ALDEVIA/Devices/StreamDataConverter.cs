/*
 * Turns captured device bytes into StreamDataPoint records. Data arrives as chunks of bytes, each
 * tagged with a timestamp. The shared base class joins each chunk to the bytes left over from the
 * previous one, lets the device-specific subclass find where a checksum-valid packet starts, cuts
 * the bytes into fixed-size packets and asks the subclass to decode each packet into an ADC value
 * passed through a Conversion. Results are either returned as a list or written as one JSON object
 * per line to the converted-data file, which ConvertDataFile reads back. The three subclasses
 * differ in packet layout, checksum and alignment rule.
 */
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Threading;
using ALDEVIA;
namespace ALDEVIA.Devices
{
    /// <summary>
    /// Decodes 4-byte packets (high, middle, low, checksum), but accepts a start offset only where
    /// three such groups in a row pass their checksums.
    /// </summary>
    class DeviceIPM505StreamDataConverter : Gen1BaseStreamDataConverter
    {
        internal DeviceIPM505StreamDataConverter(string rawDataPath, string convertedDataPath, NonLinearizationConversion adcConverter, int PacketSize) : base(rawDataPath, convertedDataPath, adcConverter, PacketSize, true)
        {
        }

        public override StreamDataPoint CalculateADC(int j, byte[] packetArray, string timeStamp, ref int sampleCounter)
        {
            byte high = packetArray[j];
            byte middle = packetArray[++j];
            byte low = packetArray[++j];
            byte checksum = packetArray[++j];
            // j is the packet's start offset; the ++j reads advance only this local copy, so the
            // caller's offset is unchanged.
            int adcChecksum = ConvertBytesCheckSumWithoutPlus1(high, middle, low);

            StreamDataPoint dataPoint = new StreamDataPoint();
            // On a checksum mismatch the returned point has every field unset (ConvertedValue
            // null) and sampleCounter is not advanced, so sample numbers count only valid packets.
            if (checksum == adcChecksum)
            {
                uint adcValue = ConvertHexToADC(high, middle, low);
                dataPoint.ConvertedValue = adcConverter.ConvertADC(adcValue).ToString();
                dataPoint.ChannelNumber = (0).ToString();
                dataPoint.ADCValue = adcValue;
                dataPoint.TimeStamp = timeStamp;

                // Post-increment: the first valid sample gets number 0.
                dataPoint.SampleNumber = sampleCounter++;
            }
            return dataPoint;
        }

        public override StreamDataPoint CalculateEncoder(int j, byte[] packetArray, string timeStamp, ref int sampleCounter)
        {
            throw new NotSupportedException();
        }

        /// <summary>
        /// Returns how many leading bytes to drop so decoding starts at a packet boundary.
        /// </summary>
        public override int FindFirstLegitimatePacket(byte[] adjustedPacketArray, ref int adcIndex)
        {
            // An array shorter than one packet is kept whole (offset 0).
            if (adjustedPacketArray.Length < PacketSize)
            {
                return 0;
            }

            int i = 0;
            int firstIndex = 0;
            bool foundIndex = false;
            // Each candidate offset needs 12 bytes (three 4-byte groups), hence the bound Length -
            // 11; all three checksums must match for the offset to be accepted.
            for (; i < adjustedPacketArray.Length - 11; i++)
            {
                firstIndex = i;
                byte high = adjustedPacketArray[i];
                byte middle = adjustedPacketArray[i + 1];
                byte low = adjustedPacketArray[i + 2];
                byte adcChecksum = adjustedPacketArray[i + 3];


                byte adcChan1High = adjustedPacketArray[i + 4];
                byte adcChan1Middle = adjustedPacketArray[i + 5];
                byte adcChan1Low = adjustedPacketArray[i + 6];
                byte adcChan1Checksum = adjustedPacketArray[i + 7];
                var Chan1ChecsVal = ConvertBytesCheckSumWithoutPlus1(adcChan1High, adcChan1Middle, adcChan1Low);

                byte encChan1High = adjustedPacketArray[i + 8];
                byte encChan1Middle = adjustedPacketArray[i + 9];
                byte encChan1Low = adjustedPacketArray[i + 10];
                byte encChan1Checksum = adjustedPacketArray[i + 11];
                var Chan2ChecsVal = ConvertBytesCheckSumWithoutPlus1(encChan1High, encChan1Middle, encChan1Low);

                var computedChecksum = ConvertBytesCheckSumWithoutPlus1(high, middle, low);
                if (computedChecksum == adcChecksum && Chan1ChecsVal == adcChan1Checksum
                    && Chan2ChecsVal == encChan1Checksum)
                {
                    foundIndex = true;
                    adcIndex = 1;
                    break;
                }
            }

            // With no match, firstIndex holds the last offset tried, so adding one gives Length -
            // 11 and only the tail is kept; e.g. 20 bytes with no match return 9. If the array has
            // at least PacketSize but at most 11 bytes, the loop never runs and the result is 1.
            if (!foundIndex)
            {
                firstIndex++;
            }

            return firstIndex;
        }
    }

    

    /// <summary>
    /// Shared parsing for converters whose packets carry their own checksum: subclasses supply
    /// FindFirstLegitimatePacket to align the byte stream, and CalculateADC or CalculateEncoder to
    /// decode one packet at a given offset.
    /// </summary>
    public abstract class Gen1BaseStreamDataConverter : StreamDataConverter
    {

        /// <summary>
        /// Turns a raw ADC value into the value stored as text in ConvertedValue.
        /// </summary>
        protected Conversion adcConverter;
        /// <summary>
        /// Selects the byte layout used by the three-byte ConvertHexToADC.
        /// </summary>
        private bool _requireZeroShift;
        public abstract StreamDataPoint CalculateADC(int j, byte[] packetArray, string timeStamp, ref int sampleCounter);
        public abstract StreamDataPoint CalculateEncoder(int j, byte[] packetArray, string timeStamp, ref int sampleCounter);
        public abstract int FindFirstLegitimatePacket(byte[] adjustedPacketArray, ref int adcIndex);
        public int PacketSize { get; set; }
        internal Gen1BaseStreamDataConverter(string rawDataPath, string convertedDataPath, Conversion adcConverter, int PacketSize, bool requireZeroShift) : base(rawDataPath, convertedDataPath)
        {
            this.adcConverter = adcConverter;
            this.PacketSize = PacketSize;
            this._requireZeroShift = requireZeroShift;
        }

        /// <summary>
        /// The file-based methods read DataPath and ConvertedDataPath, which this constructor
        /// leaves null.
        /// </summary>
        internal Gen1BaseStreamDataConverter(Conversion adcConverter, int PacketSize, bool requireZeroShift)
        {
            this.adcConverter = adcConverter;
            this.PacketSize = PacketSize;
            this._requireZeroShift = requireZeroShift;
        }
        /// <summary>
        /// Reads back the output of RunFileParsingLogic: each line is deserialized as one
        /// StreamDataPoint, in file order.
        /// </summary>
        public override List<StreamDataPoint> ConvertDataFile()
        {
            List<StreamDataPoint> points = new List<StreamDataPoint>();

            using (StreamReader sr = new StreamReader(ConvertedDataPath))
            {
                while (!sr.EndOfStream)
                {
                    StreamDataPoint line = JsonConvert.DeserializeObject<StreamDataPoint>(sr.ReadLine());
                    points.Add(line);

                }
            }
            return points;
        }

        /// <summary>
        /// Parses in-memory chunks in list order. Each chunk is joined to the leftover bytes of the
        /// previous one, aligned by FindFirstLegitimatePacket and split into packets of packetSize
        /// bytes; bytes after the last whole packet carry over. Splitting uses the packetSize
        /// argument, while the alignment search compares against the PacketSize property.
        /// </summary>
        public override List<StreamDataPoint> RunDataCollectionParsingLogic(List<Tuple<string, Byte[]>> data, int packetSize, bool isEncoder)
        {
            int remainder = 0;
            byte[] currentArray = new byte[1];
            // GetPacketArray overwrites this with each chunk's own timestamp before any point is
            // built.
            string timeStamp = DateTime.Now.ToString();
            int sampleCounter = 0;
            int adcIndex = 1;

            var dataQ = new Queue<Tuple<string, Byte[]>>(data);

            List<StreamDataPoint> allpoints = new List<StreamDataPoint>();
            int range = dataQ.Count - 1;

            for (int y = range; y >= 0; y--)
            {
                var packetArray = GetPacketArray(dataQ.Dequeue(), remainder, currentArray, ref timeStamp, true, ref adcIndex);

                // Example: 14 bytes with packetSize 4 give 3 packets and a remainder of 2; those 2
                // bytes are copied out below and put in front of the next chunk.
                int total = (int)Math.Floor((double)packetArray.Length / (double)packetSize);
                remainder = packetArray.Length % (packetSize);

                for (int j = 0; j < total; j++)
                {
                    // isEncoder picks the decoder; the three converters here throw
                    // NotSupportedException from CalculateEncoder.
                    StreamDataPoint dataPoint = isEncoder ? CalculateEncoder(j * packetSize, packetArray, timeStamp, ref sampleCounter) : CalculateADC(j * packetSize, packetArray, timeStamp, ref sampleCounter);
                    if (dataPoint != null)
                    {
                        allpoints.Add(dataPoint);
                    }
                }
                adcIndex = 1;
                // Only the last remainder bytes are kept; when remainder is 0 the empty array is
                // ignored, because GetPacketArray joins carry-over only when remainder > 0.
                currentArray = new byte[remainder];
                Array.Clear(currentArray, 0, currentArray.Length);
                Array.Copy(packetArray, packetArray.Length - remainder, currentArray, 0, remainder);
            }
            return allpoints;
        }

        /// <summary>
        /// File version of the same pipeline: loads every line of DataPath into a queue, decodes
        /// packets of PacketSize bytes and appends each valid point as a JSON line to
        /// ConvertedDataPath, skipping points that failed their checksum. The token is checked per
        /// input line, per chunk and per packet.
        /// </summary>
        public override void RunFileParsingLogic(CancellationToken cancellationToken, bool cancelExport)
        {

            int remainder = 0;
            byte[] currentArray = new byte[1];
            string timeStamp = DateTime.Now.ToString();
            int sampleCounter = 0;
            int adcIndex = 1;
            bool findFirstLegitIndex = false;

            // The threshold counts characters of buffered JSON, not points: the buffer is flushed
            // once it holds more than 100000 characters.
            const int UPDATE_POINTS = 100000;

            var packetSize = PacketSize;

            var dataQ = new Queue<Tuple<string, Byte[]>>();
            byte[] packetArray;
            int total;
            var builder = new StringBuilder();
            try
            {
                string jsonResult;
                using (StreamReader sr = new StreamReader(DataPath))
                {
                    while (!sr.EndOfStream)
                    {
                        // Each line is a timestamp, then '#', then comma-separated decimal byte
                        // values; empty entries such as one after a trailing comma are dropped,
                        // and byte.Parse throws on anything outside 0 to 255.
                        string[] rawdata = sr.ReadLine().Split('#');
                        string timestamp = rawdata[0];
                        byte[] array = rawdata[1].Split(',').Where(x => x != string.Empty).Select(x => byte.Parse(x)).ToArray();

                        dataQ.Enqueue(new Tuple<string, Byte[]>(timestamp, array));
                        cancellationToken.ThrowIfCancellationRequested();
                    }
                }

                // Runs once per queued chunk, oldest first.
                for (int y = dataQ.Count - 1; y >= 0 && dataQ.Count > 0; y--)
                {
                    cancellationToken.ThrowIfCancellationRequested();
                    // Until a chunk (with any carry-over) longer than 4 bytes is seen, no checksum
                    // alignment is done; that first such chunk has its first 5 bytes dropped
                    // instead, and only the chunks after it are aligned by
                    // FindFirstLegitimatePacket.
                    if (!findFirstLegitIndex)
                    {
                        packetArray = GetPacketArray(dataQ.Dequeue(), remainder, currentArray, ref timeStamp, false, ref adcIndex);
                        if (packetArray.Length > 4)
                        {
                            packetArray = ShaveOffFirst5Bytes(packetArray);
                            findFirstLegitIndex = true;
                        }
                        else
                        {
                            remainder = packetArray.Length;
                        }
                    }
                    else
                    {
                        packetArray = GetPacketArray(dataQ.Dequeue(), remainder, currentArray, ref timeStamp, true, ref adcIndex);
                    }

                    // Integer division gives the number of whole packets; the leftover bytes carry
                    // over to the next chunk below.
                    total = packetArray.Length / packetSize;
                    remainder = packetArray.Length % packetSize;
                    if (total > 0)
                    {
                        for (int j = 0; j < total; j++)
                        {
                            cancellationToken.ThrowIfCancellationRequested();
                            StreamDataPoint dataPoint = CalculateADC(j * packetSize, packetArray, timeStamp, ref sampleCounter);
                            // A checksum failure yields a point whose ConvertedValue is null,
                            // which is how bad packets are kept out of the file.
                            if (dataPoint.ConvertedValue != null)
                            {
                                jsonResult = JsonConvert.SerializeObject(dataPoint);
                                builder.AppendLine(jsonResult);
                                if (builder.Length > UPDATE_POINTS)
                                {
                                    File.AppendAllText(ConvertedDataPath, builder.ToString());
                                    builder.Clear();
                                }
                            }
                        }
                    }
                    else
                    {
                        // Appending empty text creates the output file if it does not exist yet,
                        // without writing any data.
                        File.AppendAllText(ConvertedDataPath, "");
                    }

                    adcIndex = 1;
                    currentArray = new byte[remainder];
                    Array.Clear(currentArray, 0, currentArray.Length);
                    Array.Copy(packetArray, packetArray.Length - remainder, currentArray, 0, remainder);
                }

                // Flushes whatever is still below the threshold. AppendAllText adds to any content
                // already in ConvertedDataPath; nothing here clears the file first.
                if (builder.Length > 0)
                {
                    File.AppendAllText(ConvertedDataPath, builder.ToString());
                }
            }
            catch (Exception exc)
            {
                // Every exception lands here, including OperationCanceledException from the token
                // and parse errors. The handler still converts one more chunk and writes it
                // together with everything still buffered in builder.
                Console.WriteLine("Exception occurred cancelling export: " + exc.Message);
                // With fewer than 4 chunks queued, the first line of DataPath is read again and
                // enqueued at the back; Dequeue below takes the front, so that line is the one
                // processed only when the queue was empty.
                if (dataQ.Count < 4)
                {

                    using (StreamReader sr = new StreamReader(DataPath))
                    {
                        string line = sr.ReadLine();
                        if (line != null)
                        {
                            string[] rawdata = line.Split('#');
                            string timestamp = rawdata[0];
                            byte[] array = rawdata[1].Split(',').Where(x => x != string.Empty).Select(x => byte.Parse(x)).ToArray();

                            dataQ.Enqueue(new Tuple<string, Byte[]>(timestamp, array));
                        }
                    }

                }

                // This chunk is aligned with FindFirstLegitimatePacket whatever state the
                // first-chunk trimming had reached.
                packetArray = GetPacketArray(dataQ.Dequeue(), remainder, currentArray, ref timeStamp, true, ref adcIndex);

                total = (int)Math.Floor((double)packetArray.Length / (double)packetSize);
                remainder = packetArray.Length % packetSize;

                for (int j = 0; j < total; j++)
                {
                    StreamDataPoint dataPoint = CalculateADC(j * packetSize, packetArray, timeStamp, ref sampleCounter);

                    if (dataPoint.ConvertedValue != null)
                    {
                        string jsonResult = JsonConvert.SerializeObject(dataPoint);
                        builder.AppendLine(jsonResult);
                    }
                }
                adcIndex = 1;
                currentArray = new byte[remainder];
                Array.Clear(currentArray, 0, currentArray.Length);
                Array.Copy(packetArray, packetArray.Length - remainder, currentArray, 0, remainder);
                // Writes the earlier buffered lines and this chunk's points in one append.
                File.AppendAllText(ConvertedDataPath, builder.ToString());

            }
        }


        /// <summary>
        /// Places the three data bytes in a 32-bit value. On a little-endian machine the
        /// zero-shifted layout gives high&lt;&lt;24 | middle&lt;&lt;16 | low&lt;&lt;8, the other
        /// gives high&lt;&lt;16 | middle&lt;&lt;8 | low; e.g. 0x12, 0x34, 0x56 give 0x12345600 or
        /// 0x00123456.
        /// </summary>
        protected uint ConvertHexToADC(byte high, byte middle, byte low)
        {
            byte[] lhm;

            if (this._requireZeroShift)
            {
                lhm = new byte[] { (byte)0, low, middle, high };
            }
            else
            {
                lhm = new byte[] { low, middle, high, (byte)0 };
            }
            return BitConverter.ToUInt32(lhm, 0);
        }

        /// <summary>
        /// Two-byte form, independent of the zero-shift flag: on a little-endian machine the result
        /// is high&lt;&lt;24 | middle&lt;&lt;16, e.g. 0x12, 0x34 give 0x12340000.
        /// </summary>
        protected uint ConvertHexToADC(byte high, byte middle)
        {
            byte[] hm = { 0, 0, middle, high };
            return BitConverter.ToUInt32(hm, 0);
        }

        /// <summary>
        /// Returns a new array without the first five bytes; an array shorter than 5 is returned as
        /// is.
        /// </summary>
        private byte[] ShaveOffFirst5Bytes(byte[] arr)
        {

            if (arr.Length >= 5)
            {
                byte[] newArray = new byte[arr.Length - 5 - 1 + 1];
                Array.Copy(arr, 5, newArray, 0, arr.Length - 5);
                return newArray;
            }
            return arr;
        }
        /// <summary>
        /// Builds the byte run for one chunk: passes the chunk's timestamp out through the ref,
        /// puts the whole CarryOverArray in front when remainder &gt; 0 (remainder is only tested,
        /// not used as a length) and, if FindFirstIndex is set, drops everything before the offset
        /// FindFirstLegitimatePacket returns. Example: 2 carried bytes plus 10 new bytes with
        /// offset 2 give a 10-byte result, so carry-over that does not line up is discarded.
        /// </summary>
        public byte[] GetPacketArray(Tuple<String, Byte[]> captureData, int remainder, byte[] CarryOverArray, ref string timestamp, bool FindFirstIndex, ref int adcIndex)
        {
            byte[] rawCaptureArray = captureData.Item2;
            timestamp = captureData.Item1;
            byte[] combinedArray;

            if (remainder > 0)
            {
                combinedArray = CombineRemainderWithCurrentArray(CarryOverArray, rawCaptureArray);
            }
            else
            {
                combinedArray = rawCaptureArray;
            }

            int indexToStart = 0;
            if (FindFirstIndex)
            {
                indexToStart = FindFirstLegitimatePacket(combinedArray, ref adcIndex);
            }


            // Copies from the start offset to the end, so a new array is returned even when the
            // offset is 0.
            byte[] packetArray = new byte[combinedArray.Length - indexToStart - 1 + 1];
            Array.Copy(combinedArray, indexToStart, packetArray, 0, combinedArray.Length - indexToStart);
            return packetArray;
        }

        /// <summary>
        /// Carry-over goes first, then the new capture, so byte order is kept across chunk
        /// boundaries.
        /// </summary>
        protected byte[] CombineRemainderWithCurrentArray(byte[] carryOverArray, byte[] rawCaptureArray)
        {
            byte[] newArray = new byte[carryOverArray.Length + rawCaptureArray.Length - 1 + 1];
            Array.Copy(carryOverArray, 0, newArray, 0, carryOverArray.Length);
            Array.Copy(rawCaptureArray, 0, newArray, carryOverArray.Length, rawCaptureArray.Length);
            return newArray;
        }

        /// <summary>
        /// Packet checksum: high + 2*middle + 3*low, keeping the low 8 bits. Example: 200, 100, 0
        /// sum to 400, and 400 &amp; 0xFF = 144.
        /// </summary>
        internal int ConvertBytesCheckSumWithoutPlus1(byte high, byte middle, byte low)
        {
            int high_middle = high + middle * 2 + low * 3;
            int MASK = 0b11111111;
            return high_middle & MASK;
        }
        /// <summary>
        /// Same sum plus 1 before masking, so the example above gives 145, and a sum of 255 becomes
        /// 0.
        /// </summary>
        internal int ConvertBytesCheckSumWithPlus1(byte high, byte middle, byte low)
        {
            int high_middle = high + middle * 2 + low * 3 + 1;
            int MASK = 0b11111111;
            return high_middle & MASK;
        }
        /// <summary>
        /// Two-byte form used by 3-byte packets: high + 2*middle, low 8 bits; e.g. 0x10, 0x20 give
        /// 0x50.
        /// </summary>
        internal int ConvertBytesCheckSumWithoutPlus1(byte high, byte middle)
        {
            int high_middle = high + middle * 2;
            int MASK = 0b11111111;
            return high_middle & MASK;
        }
    }

    /// <summary>
    /// Single-channel converter for 4-byte packets (high, middle, low, checksum); IncrementChecksum
    /// chooses the checksum variant, and the requireZeroShift argument chooses the byte layout.
    /// </summary>
    public class SingleADCStreamDataConverter : Gen1BaseStreamDataConverter
    {
        /// <summary>
        /// Read by both the alignment search and CalculateADC, so one setting governs both; false,
        /// the default, uses the checksum without the added 1.
        /// </summary>
        internal bool IncrementChecksum { get; set; }

        internal SingleADCStreamDataConverter(string rawDataPath, string convertedDataPath, Conversion adcConverter, int PacketSize, bool requireZeroShift) : base(rawDataPath, convertedDataPath, adcConverter, PacketSize, requireZeroShift)
        {
        }

        internal SingleADCStreamDataConverter(Conversion adcConverter, int PacketSize, bool requireZeroShift) : base(adcConverter, PacketSize, requireZeroShift)
        {
        }

        public override int FindFirstLegitimatePacket(byte[] adjustedPacketArray, ref int adcIndex)
        {
            if (adjustedPacketArray.Length < PacketSize)
            {
                return 0;
            }

            int i = 0;
            int firstIndex = 0;
            bool foundIndex = false;
            // Accepts the first offset where a single 4-byte group passes its checksum; with no
            // match the result is Length - 3 (last offset tried plus one), so only 3 trailing
            // bytes are kept.
            for (; i < adjustedPacketArray.Length - 3; i++)
            {
                firstIndex = i;
                byte high = adjustedPacketArray[i];
                byte middle = adjustedPacketArray[i + 1];
                byte low = adjustedPacketArray[i + 2];
                byte checksum = adjustedPacketArray[i + 3];

                int computedChecksum;
                if (IncrementChecksum)
                {
                    computedChecksum = ConvertBytesCheckSumWithPlus1(high, middle, low);
                }
                else
                {
                    computedChecksum = ConvertBytesCheckSumWithoutPlus1(high, middle, low);
                }
                if (computedChecksum == checksum)
                {
                    foundIndex = true;
                    adcIndex = 1;
                    break;
                }
            }

            if (!foundIndex)
            {
                firstIndex++;
            }

            return firstIndex;
        }

        public override StreamDataPoint CalculateADC(int j, byte[] packetArray, string timeStamp, ref int sampleCounter)
        {
            byte high = packetArray[j];
            byte middle = packetArray[++j];
            byte low = packetArray[++j];
            byte checksum = packetArray[++j];

            int adcChecksum;

            if (IncrementChecksum)
            {
                adcChecksum = ConvertBytesCheckSumWithPlus1(high, middle, low);
            }
            else
            {
                adcChecksum = ConvertBytesCheckSumWithoutPlus1(high, middle, low);
            }
            StreamDataPoint dataPoint = new StreamDataPoint();
            if (checksum == adcChecksum)
            {
                uint adcValue = ConvertHexToADC(high, middle, low);
                dataPoint.ConvertedValue = adcConverter.ConvertADC(adcValue).ToString();
                dataPoint.ChannelNumber = (0).ToString();
                dataPoint.ADCValue = adcValue;
                dataPoint.TimeStamp = timeStamp;

                dataPoint.SampleNumber = sampleCounter++;
            }
            return dataPoint;
        }

        public override StreamDataPoint CalculateEncoder(int j, byte[] packetArray, string timeStamp, ref int sampleCounter)
        {
            throw new NotSupportedException();
        }
    }

    /// <summary>
    /// Converter for 3-byte packets (high, middle, checksum) holding a two-byte reading; the
    /// zero-shift flag has no effect because decoding uses the two-byte ConvertHexToADC.
    /// </summary>
    public class USB225MaxSPSStreamDataConverter : Gen1BaseStreamDataConverter
    {
        internal USB225MaxSPSStreamDataConverter(string rawDataPath, string convertedDataPath, Conversion adcConverter, int PacketSize) : base(rawDataPath, convertedDataPath, adcConverter, PacketSize, true)
        {
        }

        internal USB225MaxSPSStreamDataConverter(Conversion adcConverter, int PacketSize, bool requireZeroShift) : base(adcConverter, PacketSize, requireZeroShift)
        {
        }

        public override int FindFirstLegitimatePacket(byte[] adjustedPacketArray, ref int adcIndex)
        {
            if (adjustedPacketArray.Length < PacketSize)
            {
                return 0;
            }

            int i = 0;
            int firstIndex = 0;
            bool foundIndex = false;
            // Checks offsets 0 to Length - 4, each as one 3-byte group; with no match the result
            // is Length - 3.
            for (; i < adjustedPacketArray.Length - 3; i++)
            {
                firstIndex = i;
                byte high = adjustedPacketArray[i];
                byte middle = adjustedPacketArray[i + 1];
                byte checksum = adjustedPacketArray[i + 2];
                var computedChecksum = ConvertBytesCheckSumWithoutPlus1(high, middle);
                if (computedChecksum == checksum)
                {
                    foundIndex = true;
                    adcIndex = 1;
                    break;
                }
            }

            if (!foundIndex)
            {
                firstIndex++;
            }

            return firstIndex;
        }

        public override StreamDataPoint CalculateADC(int j, byte[] packetArray, string timeStamp, ref int sampleCounter)
        {
            byte high = packetArray[j];
            byte middle = packetArray[++j];
            byte checksum = packetArray[++j];
            var adcChecksum = ConvertBytesCheckSumWithoutPlus1(high, middle);
            StreamDataPoint dataPoint = new StreamDataPoint();
            if (checksum == adcChecksum)
            {
                uint adcValue = ConvertHexToADC(high, middle);
                dataPoint.ConvertedValue = adcConverter.ConvertADC(adcValue).ToString();
                dataPoint.ChannelNumber = (0).ToString();
                dataPoint.ADCValue = adcValue;
                dataPoint.TimeStamp = timeStamp;

                dataPoint.SampleNumber = sampleCounter++;
            }
            return dataPoint;
        }

        public override StreamDataPoint CalculateEncoder(int j, byte[] packetArray, string timeStamp, ref int sampleCounter)
        {
            throw new NotSupportedException();
        }
    }

    /// <summary>
    /// Common surface for converters: DataPath names the raw capture file and ConvertedDataPath the
    /// JSON-lines output. Calls made through this type that omit arguments to
    /// RunDataCollectionParsingLogic get packetSize 3 and isEncoder false, because C# takes default
    /// values from the declared type.
    /// </summary>
    public abstract class StreamDataConverter
    {
        public string DataPath { get; set; }
        public string ConvertedDataPath { get; set; }

        internal StreamDataConverter(string dataPath, string convertedDataPath)
        {
            this.DataPath = dataPath;
            this.ConvertedDataPath = convertedDataPath;
        }

        internal StreamDataConverter()
        {

        }
        public abstract List<StreamDataPoint> ConvertDataFile();
        public abstract List<StreamDataPoint> RunDataCollectionParsingLogic(List<Tuple<string, Byte[]>> data, int packetSize = 3, bool isEncoder = false);
        public abstract void RunFileParsingLogic(CancellationToken cancellationToken, bool cancelExport);
    }
}
