/*
 * Turns a raw device log into timestamped stream points: either 3-byte ADC samples converted to
 * calibrated values, or 4-byte encoder samples turned into angles and RPM. A ParseLog method first
 * records the start time and a per-sample time step. It then hands the whole log to the base
 * parser, which calls back into CalculateADC or CalculateEncoder with a shared sample counter. The
 * sampling rates must be set before parsing, since the step is derived from them.
 */
using ALDEVIA.CommonEnums;
using ALDEVIA.Devices;
using PICFirmwareCommunication.PayLoadConversion;
using System;
using System.Collections.Generic;

namespace ALDEVIA.Services.StreamingServices.Gen1StreamDataConverter.IHH505StreamingService {
    internal class IHH505StreamDataService : Gen1BaseStreamDataConverter {

        private byte[] rawLogData;
        public double samplingRate { get; set; }
        public double encoderSamplingRate { get; set; }
        /// <summary>
        /// When false, every converted ADC value is negated.
        /// </summary>
        public bool direction1IsPositive { get; set; }
        /// <summary>
        /// Encoder pulses per revolution, held as a double so that angle and RPM use floating-point
        /// division.
        /// </summary>
        private double pprCache;

        public DateTime startTime { get; set; }
        private int numberOfSamples { get; set; }
        private long endTimeTotalSeconds { get; set; }
        private double stepSize { get; set; }
        private double totalSeconds { get; set; }

        private int syncMode;

        internal IHH505StreamDataService(Conversion adcConverter, int PacketSize, bool requireZeroShift, byte[] rawLogData, bool direction1IsPositive, uint pprCache, int syncMode) : base(adcConverter, PacketSize, requireZeroShift) {
            this.rawLogData = rawLogData;
            this.direction1IsPositive = direction1IsPositive;
            this.pprCache = pprCache;
            
        }

        public List<StreamDataPoint> ParseLogADCData(DateTime timeStamp) {
            this.startTime = timeStamp;
            var currentTime = new DateTimeOffset(timeStamp).ToUnixTimeSeconds();
            // Three bytes per ADC sample, so integer division drops a trailing partial sample. For
            // a non-empty log the step works out to 1 / samplingRate, e.g. 0.02 s at 50 samples
            // per second.
            this.numberOfSamples = this.rawLogData.Length / 3;
            this.totalSeconds = this.numberOfSamples / this.samplingRate;
            this.stepSize = this.totalSeconds / this.numberOfSamples;

            // The whole log goes in as a single packet labelled with the start time, with a width
            // of 3 matching the division above.
            return RunDataCollectionParsingLogic(new List<Tuple<string, byte[]>>() { new Tuple<string, byte[]>(timeStamp.ToString(), this.rawLogData) }, 3, false);
        }

        public List<StreamDataPoint> ParseLogEncoderData(DateTime timeStamp) {
            this.startTime = timeStamp;
            var currentTime = new DateTimeOffset(timeStamp).ToUnixTimeSeconds();
            // Four bytes per encoder sample: two for the CW count, then two for the CCW count.
            this.numberOfSamples = this.rawLogData.Length / 4;
            this.totalSeconds = this.numberOfSamples / this.encoderSamplingRate;
            this.stepSize = this.totalSeconds / this.numberOfSamples;

            return RunDataCollectionParsingLogic(new List<Tuple<string, byte[]>>() { new Tuple<string, byte[]>(timeStamp.ToString(), this.rawLogData) }, 4, true);
        }

        public override StreamDataPoint CalculateADC(int j, byte[] packetArray, string timeStamp, ref int sampleCounter) {
            var low = packetArray[j];
            var middle = packetArray[j + 1];
            var high = packetArray[j + 2];
            StreamDataPoint sp = new StreamDataPoint();
            uint adcValue = ConvertHexToADC(low, middle, high);

            double convertedValue = this.adcConverter.ConvertADC(adcValue);
            if (!this.direction1IsPositive) {
                convertedValue = -convertedValue;
            }
            sp.ConvertedValue = convertedValue.ToString();

            sp.ChannelNumber = 0.ToString();
            sp.ADCValue = adcValue;
            var dateTime = this.startTime;
            // The first sample sits exactly at the start time; counter 10 with 0.02 s steps gives
            // start plus 0.2 s.
            dateTime = dateTime.AddSeconds(sampleCounter * this.stepSize);
            sp.TimeStamp = dateTime.ToString();
            sp.SampleNumber = sampleCounter;
            // The counter is passed by reference, so the increment carries over to the next sample
            // the caller processes.
            sampleCounter++;
            return sp;
        }

        public override StreamDataPoint CalculateEncoder(int j, byte[] packetArray, string timeStamp, ref int sampleCounter) {

            StreamDataPoint sp = new global::ALDEVIA.Devices.StreamDataPoint();

            var CW_Encoder_Number = new byte[] { packetArray[j], packetArray[j + 1] };
            var CCW_Encoder_Number = new byte[] { packetArray[j + 2], packetArray[j + 3] };
            var converter = new HexToIntegerConverter();
            double cw_encoder_value = 0;
            double ccw_encoder_value = 0;
            // An all-zero byte pair skips the converter and leaves the count at 0.
            if (CW_Encoder_Number[0] != 0 || CW_Encoder_Number[1] != 0) {
                cw_encoder_value = (Int32)converter.ConvertValueResponseIsPayload(CW_Encoder_Number);
            }
            if (CCW_Encoder_Number[0] != 0 || CCW_Encoder_Number[1] != 0) {
                ccw_encoder_value = (Int32)converter.ConvertValueResponseIsPayload(CCW_Encoder_Number);
            }
            // Angle is 360 times the count over PPR; 250 counts at 1000 PPR gives 90 degrees.
            var cw_angle = (360 * cw_encoder_value) / pprCache;
            var ccw_angle = (360 * ccw_encoder_value) / pprCache;

            double cw_rpm;
            double ccw_rpm;
            // At 10 samples per second, 250 counts and 1000 PPR give 60 * 10 * 250 / 1000 = 150
            // RPM.
            cw_rpm = (60 * encoderSamplingRate * cw_encoder_value) / pprCache;
            ccw_rpm = (60 * encoderSamplingRate * ccw_encoder_value) / pprCache;

            sp.CWAngle = cw_angle;
            sp.CCWAngle = ccw_angle;
            sp.CWRpm = cw_rpm;
            sp.CCWRpm = ccw_rpm;
            var dateTime = this.startTime;
            // Encoder timestamps are shifted by one step, so sample 0 lands at start plus one
            // step, unlike ADC samples.
            dateTime = dateTime.AddSeconds(this.stepSize + (sampleCounter * this.stepSize));
            sp.TimeStamp = dateTime.ToString();

            sp.SampleNumber = sampleCounter;
            sampleCounter++;
            return sp;
        }

        /// <summary>
        /// Parsing of the log starts at index 0, with no search, and adcIndex is left unchanged.
        /// </summary>
        public override int FindFirstLegitimatePacket(byte[] adjustedPacketArray, ref int adcIndex) {
            return 0;
        }
    }
}
