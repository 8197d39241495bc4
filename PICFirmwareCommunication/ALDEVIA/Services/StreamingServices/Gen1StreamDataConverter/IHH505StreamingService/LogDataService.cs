/*
 * Decodes one stored device log. Calibration tables from the log's preamble configure a non-linear
 * ADC conversion, and an IHH505StreamDataService built over the raw bytes does the per-sample
 * parsing. The constructor builds the conversion first, because the stream service receives it.
 * Conversion runs lazily on the first request: it parses the preamble's date and time as the start
 * timestamp, sets both sampling rates from the logged data rate, and picks encoder or ADC parsing
 * by the data source. The result is cached for later calls.
 */
using ALDEVIA.CommonEnums;
using ALDEVIA.Devices;
using ALDEVIA.Models.DataLogging;
using ALDEVIA.Models;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Globalization;
using ALDEVIA.Services.StreamingServices.Gen1StreamDataConverter.IHH505StreamingService;

namespace ALDEVIA.Services.StreamingServices.Gen1StreamDataConverter.IHH505StreamingService {
    public class LogDataService {

        public ISupportDataLoggingPreamble Preamble { get; private set; }
        public byte[] RawLogData { get; private set; }

        internal NonLinearizationConversion ConversionService { get; private set; } = new NonLinearizationConversion();
        IHH505StreamDataService streamConversionService;
        private List<StreamDataPoint> ConvertedData;

        public LogDataService(ISupportDataLoggingPreamble preamble, byte[] logData) {
            Preamble = preamble;
            RawLogData = logData;
            MakeConverionService();
            // Encoder (QEI) logs use 4-byte samples and all other logs 3-byte samples; this value
            // is passed as the packet size.
            var channelCount = (Preamble.DataSource == IHH505Source.QEI) ? 4 : 3;
            var sensLogPlus = preamble as SENSLOGPlusDataLoggingPreamble;
            // Direction 1 counts as positive when the preamble's sign field is 0. The encoder sync
            // value is read only from a SENSLOGPlus preamble and is 0 for any other preamble type.
            streamConversionService = new IHH505StreamDataService(ConversionService, channelCount, false, RawLogData, preamble.SensorDirection1Sign == 0, preamble.EncoderPPR, sensLogPlus?.EncoderSync ?? 0x00);
        }

        private void MakeConverionService() {
            // The calibration tables hold direction 1 in the first N entries and, for a second
            // direction, the next N; with N = 5, direction 1 uses indexes 0 to 4 and direction 2
            // uses 5 to 9. N must be at least 1, or index N - 1 is out of range.
            var numberOfLoadingPoints = Preamble.SensorNumberOfLoadingPoints;
            ConversionService.LoadOfLoadingPointsDirection1 = Preamble.SensorLoadingPoints.Take(numberOfLoadingPoints).ToArray();
            ConversionService.OffsetLoadDirection1 = Preamble.SensorLoadingPoints[0];
            ConversionService.LoadingPointValuesDirection1 = Preamble.SensorADCCalibrationValues.Take(numberOfLoadingPoints).ToArray();
            ConversionService.FullScaleLoadDirection1 = Preamble.SensorLoadingPoints[numberOfLoadingPoints - 1];
            // Shifting right by 8 drops the low byte of the calibration value, e.g. 0x123456
            // becomes 0x1234.
            ConversionService.OffsetValueDirection1 = Preamble.SensorADCCalibrationValues[0] >> 8;
            ConversionService.FullScaleValueDirection1 = Preamble.SensorADCCalibrationValues[numberOfLoadingPoints - 1] >> 8;
            // A direction count of 1 enables the second table, so both arrays must then hold at
            // least 2N entries.
            if (Preamble.SensorNumberOfDirections == 1) {
                ConversionService.LoadOfLoadingPointsDirection2 = Preamble.SensorLoadingPoints.Skip(numberOfLoadingPoints).Take(numberOfLoadingPoints).ToArray();
                ConversionService.LoadingPointValuesDirection2 = Array.ConvertAll(Preamble.SensorADCCalibrationValues.Skip(numberOfLoadingPoints).Take(numberOfLoadingPoints).ToArray(), x => (double)x);
                ConversionService.OffsetLoadDirection2 = Preamble.SensorLoadingPoints[numberOfLoadingPoints];
                ConversionService.FullScaleLoadDirection2 = Preamble.SensorLoadingPoints[numberOfLoadingPoints * 2 - 1];
                // Direction 2's full-scale load is stored with the opposite sign to its table
                // entry.
                ConversionService.FullScaleLoadDirection2 = -ConversionService.FullScaleLoadDirection2;
                ConversionService.OffsetValueDirection2 = Preamble.SensorADCCalibrationValues[numberOfLoadingPoints] >> 8;
                ConversionService.FullScaleValueDirection2 = Preamble.SensorADCCalibrationValues[numberOfLoadingPoints * 2 - 1] >> 8;
                ConversionService.MultipleDirections = true;
            }
            ConversionService.ScaleFactor = 1; 
        }

        public List<StreamDataPoint> ConvertRawDataToEngineeringUnit() {
            // An empty result counts as not converted, so the log is parsed again on each call.
            if (ConvertedData is null || ConvertedData.Count == 0) {
                ConvertData();
            }
            return ConvertedData;
        }

        private void ConvertData() {
            var stringTime = Preamble.LogDate + " " + Preamble.LogTime;
            // For a 12-hour clock, the time is assumed to end with a space followed by AM or PM,
            // and the hour is read together with that marker.
            var timeFormat = "MM/dd/yy HH:mm:ss";
            if (Preamble.IsMilitaryTime == 0) {
                timeFormat = "MM/dd/yy hh:mm:ss tt";
            }
            // ParseExact with the invariant culture throws a FormatException when the combined
            // date and time do not match the chosen pattern exactly.
            var time = DateTime.ParseExact(stringTime, timeFormat, CultureInfo.InvariantCulture);
            // Both rates must be set before parsing, because the parse methods divide by them to
            // get the time step; both come from the same logged rate.
            this.streamConversionService.samplingRate = SamplingRateToInt();
            this.streamConversionService.encoderSamplingRate = SamplingRateToInt();
            // Only the QEI source is parsed as encoder data; every other source is parsed as ADC
            // data.
            if (Preamble.DataSource == IHH505Source.QEI) {
                ConvertedData = streamConversionService.ParseLogEncoderData(time);
            }
            else {
                ConvertedData = streamConversionService.ParseLogADCData(time);
            }
        }

        /// <summary>
        /// Maps the logged rate code to samples per second as a double, so fractional rates such as
        /// 2.5 and 16.6 are kept; any unlisted code yields 0.
        /// </summary>
        private double SamplingRateToInt() {
            switch (Preamble.DataRate) {
                case IHH505DataRates.LOG_RATE_1_SPS:
                    return 1;
                case IHH505DataRates.LOG_RATE_2P5_SPS:
                    return 2.5;
                case IHH505DataRates.LOG_RATE_5_SPS:
                    return 5;
                case IHH505DataRates.LOG_RATE_10_SPS:
                    return 10;
                case IHH505DataRates.LOG_RATE_16P6_SPS:
                    return 16.6;
                case IHH505DataRates.LOG_RATE_20_SPS:
                    return 20;
                case IHH505DataRates.LOG_RATE_50_SPS:
                    return 50;
                case IHH505DataRates.LOG_RATE_60_SPS:
                    return 60;
                case IHH505DataRates.LOG_RATE_100_SPS:
                    return 100;
                case IHH505DataRates.LOG_RATE_400_SPS:
                    return 400;
                case IHH505DataRates.LOG_RATE_1K_SPS:
                    return 1000;
                case IHH505DataRates.LOG_RATE_1K2_SPS:
                    return 1200;
                case IHH505DataRates.LOG_RATE_2K4_SPS:
                    return 2400;
                case IHH505DataRates.LOG_RATE_4K8_SPS:
                    return 4800;
                case IHH505DataRates.LOG_RATE_7K2_SPS:
                    return 7200;
                case IHH505DataRates.LOG_RATE_19K2_SPS:
                    return 19200;
                case IHH505DataRates.LOG_RATE_38K4_SPS:
                    return 38400;
            }
            return 0;
        }
    }
}
