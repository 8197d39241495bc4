/*
 * Decodes an extended logging preamble byte block into read-only properties, reading the first 233
 * bytes in the same layout as IHH505DataLoggingPreamble and adding encoder sync, conversion unit,
 * linearization, tare and angle offset fields. The internal constructor stores the note index and
 * passes the bytes, plus an optional ADC data rate, to ConvertDatatoPreamble. That method reads
 * fixed offsets, then derives DataRate from the source, the encoder sync byte and byte 11, so
 * DataRate is set only after both are known. LogDate and LogTime are rebuilt from stored parts on
 * each read.
 */
using ALDEVIA.CommonEnums;
using ALDEVIA.Devices;
using PICFirmwareCommunication.PayLoadConversion;
using System.Linq;

namespace ALDEVIA.Models.DataLogging
{
    public class SENSLOGPlusDataLoggingPreamble : ISupportDataLoggingPreamble
    {
        public byte LogNoteIndex { get; set; }
        public IHH505StatusEnum Status { get; private set; }
        /// <summary>
        /// Month and day are padded to two digits, the year is not: Month 11, DayOfMonth 2, Year 5
        /// gives "11/02/5".
        /// </summary>
        public string LogDate { get { return (this.Month < 10 ? "0" : "") + this.Month.ToString() + '/' + (this.DayOfMonth < 10 ? "0" : "") + this.DayOfMonth.ToString() + '/' + this.Year.ToString(); } }
        public byte Month { get; private set; }
        public IHH505WeekDayEnum Weekday { get; private set; }
        public byte DayOfMonth { get; private set; }
        public byte Year { get; private set; }
        public byte IsMilitaryTime { get; private set; }
        public byte IsPm { get; private set; }
        public string LogTime
        {
            // The suffix appears only when IsMilitaryTime is 0: Hour 14, Minute 0, Second 9 with
            // IsMilitaryTime 1 gives "14:00:09".
            get { return (this.Hour < 10 ? "0" + this.Hour.ToString() : this.Hour.ToString()) + ':' + (this.Minute < 10 ? "0" + this.Minute.ToString() : this.Minute.ToString()) + ':' + (this.Second < 10 ? "0" + this.Second.ToString() : this.Second.ToString()) + (this.IsMilitaryTime == 0 ? (this.IsPm == 0 ? " AM" : " PM") : ""); }
        }
        public byte Hour { get; private set; }
        public byte Minute { get; private set; }
        public byte Second { get; private set; }
        public IHH505Source DataSource { get; private set; }
        public IHH505DataRates DataRate { get; private set; }
        public IHH505WordSize WordSize { get; private set; }
        public uint Length { get; private set; }
        public byte SyncronizationTag { get; private set; }
        public uint SensorSerialNumber { get; private set; }
        public string SensorModelNumber { get; private set; }
        public string SensorItemNumber { get; private set; }
        public byte SensorNumberOfDirections { get; private set; }
        public byte SensorUnitOfMeasurement { get; private set; }
        public byte SensorDirection1Sign { get; private set; }
        public byte SensorDirection2Sign { get; private set; }
        public byte SensorNumberOfLoadingPoints { get; private set; }
        public float[] SensorLoadingPoints { get; private set; }
        public uint[] SensorADCCalibrationValues { get; private set; }
        public ushort EncoderPPR { get; private set; }
        /// <summary>
        /// Read from byte 233; values 1 and 2 change how DataRate is chosen for QEI sources.
        /// </summary>
        public byte EncoderSync { get; private set; }
        
        /// <summary>
        /// Not read from the bytes; null until a caller sets it.
        /// </summary>
        public string Notes { get; set; }
        public byte ConversionUnit { get; private set; }
        public byte Linearization { get; private set; }
        public uint Tare { get; private set; }
        public float AngleOffset { get; private set; }

        /// <summary>
        /// ADCDataRate is consulted only when the source is QEI and EncoderSync is 1; otherwise it
        /// is ignored.
        /// </summary>
        internal SENSLOGPlusDataLoggingPreamble(byte logNoteIndex, byte[] data, IHH505DataRates? ADCDataRate = null)
        {
            this.LogNoteIndex = logNoteIndex;
            this.ConvertDatatoPreamble(data, ADCDataRate);
        }

        /// <summary>
        /// Reads bytes 0 through 243, so data needs at least 244 bytes.
        /// </summary>
        private void ConvertDatatoPreamble(byte[] data, IHH505DataRates? ADCDataRate = null)
        {
            this.Status = (IHH505StatusEnum)data[0];
            byte month = 0xFF;
            byte year = 0xFF;
            byte dayOfMonth = 0xFF;
            // BCD decoding: 0x09 prints as "09" and parses as 9; a byte such as 0x1A fails and
            // TryParse leaves 0, not 0xFF.
            byte.TryParse(data[1].ToString("X2"), out month);
            byte.TryParse(data[3].ToString("X2"), out dayOfMonth);
            byte.TryParse(data[4].ToString("X2"), out year);
            this.Month = month;
            this.Weekday = (IHH505WeekDayEnum)data[2];
            this.DayOfMonth = dayOfMonth;
            this.Year = year;
            byte hour = 0xFF;
            byte minute = 0xFF;
            byte second = 0xFF;
            byte.TryParse(data[7].ToString("X2"), out hour);
            byte.TryParse(data[8].ToString("X2"), out minute);
            byte.TryParse(data[9].ToString("X2"), out second);
            this.IsMilitaryTime = data[5];
            this.IsPm = data[6];
            this.Hour = hour;
            this.Minute = minute;
            this.Second = second;
            this.DataSource = (IHH505Source)data[10];
            // Byte 11 is skipped here because DataRate depends on EncoderSync, which is only read
            // at byte 233.
            this.WordSize = (IHH505WordSize)data[12];
            this.Length = this.GetDataValueAtLocation<uint>(data, 13, 4, new HexToUIntConverter());
            this.SyncronizationTag = data[17];
            this.SensorSerialNumber = this.GetDataValueAtLocation<uint>(data, 18, 4, new HexToUIntConverter());
            this.SensorModelNumber = this.GetDataValueAtLocation<string>(data, 22, 10, new HexToAsciiStringConverter());
            this.SensorItemNumber = this.GetDataValueAtLocation<string>(data, 32, 10, new HexToAsciiStringConverter());
            this.SensorNumberOfDirections = data[42];
            this.SensorUnitOfMeasurement = data[43];
            this.SensorDirection1Sign = data[44];
            this.SensorDirection2Sign = data[45];
            // Stored only; 23 loading points (bytes 47-138, each reversed) and 23 ADC values
            // (139-230, as stored) are decoded whatever this count is, then the PPR from 231-232.
            this.SensorNumberOfLoadingPoints = data[46];
            /* 23 4-byte floating point loading point values. */
            this.SensorLoadingPoints = this.ConvertDataToArray<float>(data, 47, 23, 4, new HexToFloatConverter(), true);
            /* 23 Calibration ADC values. */
            this.SensorADCCalibrationValues = this.ConvertDataToArray<uint>(data, 139, 23, 4, new HexToUIntConverter(), false);
            /* 2 byte Encoder PPR. Encoder pulses per revolution setting. */
            this.EncoderPPR = this.GetDataValueAtLocation<ushort>(data, 231, 2, new HexToUShortConverter());
            this.EncoderSync = data[233];

            // QEI with EncoderSync 2 remaps byte 11: 1 to 1 SPS, 2 to 10 SPS, 3 and 7 to 100 SPS,
            // 4 and 17 to 1K SPS, anything else to 1 SPS; for example 17 gives LOG_RATE_1K_SPS
            // rather than a cast of 17.
            if (this.DataSource == IHH505Source.QEI && this.EncoderSync == 2)
                this.DataRate = (data[11] == 1 ? IHH505DataRates.LOG_RATE_1_SPS :
                                (data[11] == 2 ? IHH505DataRates.LOG_RATE_10_SPS :
                                (data[11] == 3 ? IHH505DataRates.LOG_RATE_100_SPS :
                                (data[11] == 7 ? IHH505DataRates.LOG_RATE_100_SPS : /*new SENSLOG QEI case */
                                (data[11] == 17 ? IHH505DataRates.LOG_RATE_1K_SPS : /*new SENSLOG QEI case */
                                (data[11] == 4 ? IHH505DataRates.LOG_RATE_1K_SPS : IHH505DataRates.LOG_RATE_1_SPS))))));
            else if (this.DataSource == IHH505Source.QEI)
            {
                // QEI with EncoderSync 1 takes the caller's ADC rate when one was passed; every
                // other case casts byte 11 directly.
                if (this.EncoderSync == 1 && ADCDataRate!=null) this.DataRate = ADCDataRate.Value;
                else this.DataRate = (IHH505DataRates)data[11];
            }
            else this.DataRate = (IHH505DataRates)data[11];

            /* 1 byte Conversion Unit */
            this.ConversionUnit = data[234];
            /* 1 byte Linearization status */
            this.Linearization = data[235];
            /* 4 bytes Tare value */
            this.Tare = this.GetDataValueAtLocation<uint>(data, 236, 4, new HexToUIntConverter());
            /* 4 bytes Angle Offset value */
            var angleData = data.Skip(240).Take(4).Reverse().ToArray();
            // Bytes 240-243 are reversed before conversion like the loading points, while Tare at
            // 236-239 is converted as stored.
            this.AngleOffset = (float)(new HexToFloatConverter().ConvertValueResponseIsPayload(angleData));
        }

        /// <summary>
        /// Same chunking as in IHH505DataLoggingPreamble: for location 139, 23 elements of 4 bytes,
        /// i steps 139, 143, and so on to 227, ending at byte 230.
        /// </summary>
        private T[] ConvertDataToArray<T>(byte[] data, int location, int sizeOfArray, int SizeOfElementToConvert, PayloadValueConverter converter, bool switchEndian)
        {
            T[] arrayToReturn = new T[sizeOfArray];
            var u = 0;
            for (int i = location; i < location + (sizeOfArray * SizeOfElementToConvert); i += SizeOfElementToConvert)
            {
                var dataToConvert = data.Skip(i).Take(SizeOfElementToConvert).ToArray();
                // Flips bytes within each element only; element order is kept.
                if (switchEndian) dataToConvert = dataToConvert.Reverse().ToArray();
                arrayToReturn[u] = (T)converter.ConvertValueResponseIsPayload(dataToConvert);
                u++;
            }
            return arrayToReturn;
        }

        /// <summary>
        /// Copies size bytes from location and converts them without reversal.
        /// </summary>
        private T GetDataValueAtLocation<T>(byte[] data, int location, int size, PayloadValueConverter converter)
        {
            return (T)converter.ConvertValueResponseIsPayload(data.Skip(location).Take(size).ToArray());
        }
    }
}
