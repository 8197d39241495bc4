/*
 * Turns captured stream text into StreamDataPoint records for one channel, converting each raw ADC
 * value with the supplied converter. RunFileParsingLogic splits each line of the raw file at '#'
 * into a header and comma fields and appends one JSON object per sample to the converted file.
 * ConvertDataFile reads that file back, and RunDataCollectionParsingLogic parses in-memory
 * captures the same way without files.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using System.Threading;
using Newtonsoft.Json;

namespace ALDEVIA.Devices {
    internal class USBGenericStreamDataConverter : StreamDataConverter {
        public int ChannelNumber { get; set; }
/// <summary>
/// Set only in the constructor and applied to every sample's ADC value.
/// </summary>
private NonLinearizationConversion adcConverter;

        internal USBGenericStreamDataConverter(string dataPath,string convertedDataPath,int channelNumber, NonLinearizationConversion adcConverter) : base(dataPath, convertedDataPath) {
            this.adcConverter = adcConverter;
            this.ChannelNumber = channelNumber;
        }

        public override void RunFileParsingLogic(CancellationToken cancellationToken, bool cancelExport) {
            Queue<Tuple<string, string[]>> splitData = new Queue<Tuple<string, string[]>>();
            using (StreamReader sr = new StreamReader(this.DataPath)) {
                while (!sr.EndOfStream) {
                    // A line without '#' fails at index 1 with IndexOutOfRangeException; only the
                    // parts before and after the first '#' are used.
                    var stringThatIsDividedByHash = sr.ReadLine().Split(new char[] {'#'});
                    var header = stringThatIsDividedByHash[0];
                    var content = stringThatIsDividedByHash[1].Split(new char[] {','});
                    splitData.Enqueue(new Tuple<string, string[]>(header, content));
                }
            }

            foreach (var data in splitData) {
                // Each sample spans eight fields, of which 0, 2 and 6 are read, and non-numeric
                // ones throw FormatException. The Length - 1 bound skips a trailing empty field:
                // 17 fields from two samples and a final comma give i = 0 and 8.
                for (int i = 0; i < data.Item2.Length - 1; i += 8) {
                    StreamDataPoint batchPoint = new StreamDataPoint();
                    batchPoint.SampleNumber = int.Parse(data.Item2[i]);
                    batchPoint.ADCValue = uint.Parse(data.Item2[i + 2]);
                    batchPoint.TimeStamp = data.Item2[i + 6];
                    batchPoint.ChannelNumber = ChannelNumber.ToString();
                    batchPoint.ConvertedValue = this.adcConverter.ConvertADC(batchPoint.ADCValue).ToString();
                    string json = JsonConvert.SerializeObject(batchPoint);
                    // Appends sample by sample, so a rerun adds to an existing converted file
                    // instead of replacing it.
                    File.AppendAllText(ConvertedDataPath,
                        json + Environment.NewLine);
                }
            }
            
        }

        public override List<StreamDataPoint> ConvertDataFile()
        {
            List<StreamDataPoint> points = new List<StreamDataPoint>();
            using (StreamReader sr = new StreamReader(ConvertedDataPath))
            {
                while (!sr.EndOfStream)
                {
                    // Each line must hold one whole JSON object, as RunFileParsingLogic writes.
                    points.Add(JsonConvert.DeserializeObject<StreamDataPoint>(sr.ReadLine()));
                }
            }
            return points;
        }

        /// <summary>
        /// Each capture holds the text of a fast data request, the fields after the '#' of a file
        /// line. Fields come in groups of eight as in the file, so packetSize and isEncoder do not
        /// apply.
        /// </summary>
        public override List<StreamDataPoint> RunDataCollectionParsingLogic(List<Tuple<string, byte[]>> data, int packetSize, bool isEncoder)
        {
            List<StreamDataPoint> points = new List<StreamDataPoint>();
            foreach (var capture in data)
            {
                // Bytes are read as ASCII text, then parsed with the same eight-field stride and
                // Length - 1 bound.
                var content = Encoding.ASCII.GetString(capture.Item2).Split(new char[] {','});
                for (int i = 0; i < content.Length - 1; i += 8)
                {
                    StreamDataPoint batchPoint = new StreamDataPoint();
                    batchPoint.SampleNumber = int.Parse(content[i]);
                    batchPoint.ADCValue = uint.Parse(content[i + 2]);
                    batchPoint.TimeStamp = content[i + 6];
                    batchPoint.ChannelNumber = ChannelNumber.ToString();
                    batchPoint.ConvertedValue = this.adcConverter.ConvertADC(batchPoint.ADCValue).ToString();
                    points.Add(batchPoint);
                }
            }
            return points;
        }
    }
}
