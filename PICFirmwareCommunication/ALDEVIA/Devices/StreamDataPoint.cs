/*
 * Holds one decoded sample: channel, running sample number, raw ADC and encoder readings, the
 * converted value as text, the chunk timestamp, and angle and RPM values per direction.
 */
using System;

namespace ALDEVIA.Devices
{
    public class StreamDataPoint
    {
        public string ChannelNumber { get; set; }
        public int SampleNumber { get; set; }
        public UInt32 ADCValue { get; set; }
        public UInt32 EncoderValue { get; set; }
        public string ConvertedValue { get; set; }
        public string TimeStamp { get; set; }

        public double CWAngle { get; set; }
        public double CCWAngle { get; set; }
        public double CWRpm { get; set; }
        public double CCWRpm { get; set; }
    }
}
