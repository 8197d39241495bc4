/*
 * Decodes a raw logging preamble byte block into read-only properties: the log's date and time,
 * how data was recorded, and the sensor's identity and calibration. The internal constructor
 * stores the note index, then ConvertDatatoPreamble reads each field at a fixed offset, taking
 * single bytes directly, BCD date and time bytes through a hex-text round trip, and multi-byte
 * fields through GetDataValueAtLocation or ConvertDataToArray with a payload converter. LogDate
 * and LogTime are rebuilt from the stored parts on each read; only LogNoteIndex and Notes can
 * change afterwards.
 */
using ALDEVIA.CommonEnums;
using ALDEVIA.Devices;
using PICFirmwareCommunication.PayLoadConversion;
using System.Linq;

namespace ALDEVIA.Models.DataLogging
{
    public class IHH505DataLoggingPreamble : ISupportDataLoggingPreamble
    {
        public byte LogNoteIndex { get; set; }
        public IHH505StatusEnum Status { get; private set; }
        /// <summary>
        /// Month and day are padded to two digits but the year is not: Month 3, DayOfMonth 7, Year
        /// 24 gives "03/07/24", and Year 5 gives "03/07/5".
        /// </summary>
        public string LogDate { get { return (this.Month < 10 ?  "0" : "") + this.Month.ToString() + '/' + (this.DayOfMonth<10 ? "0": "") + this.DayOfMonth.ToString() + '/' + this.Year.ToString(); } }
        public byte Month { get; private set; }
        public IHH505WeekDayEnum Weekday { get; private set; }
        public byte DayOfMonth { get; private set; }
        public byte Year { get; private set; }
        public byte IsMilitaryTime { get; private set; }
        public byte IsPm { get; private set; }
        public string LogTime { 
            // Every part is padded to two digits; the AM/PM suffix appears only when
            // IsMilitaryTime is 0, so Hour 9, Minute 5, Second 30, IsPm 1 gives "09:05:30 PM".
            get { return (this.Hour < 10 ? "0"+this.Hour.ToString():this.Hour.ToString()) + ':' + (this.Minute < 10 ? "0" + this.Minute.ToString() : this.Minute.ToString()) + ':' + (this.Second < 10 ? "0" + this.Second.ToString() : this.Second.ToString()) + (this.IsMilitaryTime == 0 ? (this.IsPm == 0 ? " AM" : " PM"):""); }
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
        /// <summary>
        /// Always 23 elements, whatever SensorNumberOfLoadingPoints holds.
        /// </summary>
        public float[] SensorLoadingPoints { get; private set; }
        public uint[] SensorADCCalibrationValues { get; private set; }
        public ushort EncoderPPR { get; private set; }
        /// <summary>
        /// Not read from the preamble bytes; null until a caller sets it.
        /// </summary>
        public string Notes { get; set; }

        internal IHH505DataLoggingPreamble(byte logNoteIndex, byte[] data) {
            this.LogNoteIndex = logNoteIndex;
            this.ConvertDatatoPreamble(data);
        }

        /// <summary>
        /// Reads bytes 0 through 232, so data needs at least 233 bytes.
        /// </summary>
        private void ConvertDatatoPreamble(byte[] data) {
            this.Status = (IHH505StatusEnum)data[0];
            byte month = 0xFF;
            byte year = 0xFF;
            byte dayOfMonth = 0xFF;
            // BCD decoding: 0x12 prints as "12" and parses as decimal 12. A byte with a nibble
            // above 9, such as 0x1A, fails to parse and TryParse writes 0 over the 0xFF start
            // value.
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
            this.DataRate = (IHH505DataRates)data[11];
            this.WordSize = (IHH505WordSize)data[12];
            // Length and serial are 4 bytes each, converted in stored order; model and item number
            // are 10-byte text fields.
            this.Length = this.GetDataValueAtLocation<uint>(data, 13, 4, new HexToUIntConverter());
            this.SyncronizationTag = data[17];
            this.SensorSerialNumber = this.GetDataValueAtLocation<uint>(data, 18, 4, new HexToUIntConverter());
            this.SensorModelNumber = this.GetDataValueAtLocation<string>(data, 22, 10, new HexToAsciiStringConverter());
            this.SensorItemNumber = this.GetDataValueAtLocation<string>(data, 32, 10, new HexToAsciiStringConverter());
            this.SensorNumberOfDirections = data[42];
            this.SensorUnitOfMeasurement= data[43];
            this.SensorDirection1Sign = data[44];
            this.SensorDirection2Sign = data[45];
            // Stored only: the 23 floats at bytes 47-138 and the 23 ADC values at 139-230 are
            // decoded whatever this count is.
            this.SensorNumberOfLoadingPoints = data[46];
            /* 23 4-byte floating point loading point values. */
            this.SensorLoadingPoints = this.ConvertDataToArray<float>(data, 47, 23, 4, new HexToFloatConverter(), true);
            /* 23 Calibration ADC values. */
            this.SensorADCCalibrationValues = this.ConvertDataToArray<uint>(data, 139, 23, 4, new HexToUIntConverter(), false);
            /* 2 byte Encoder PPR. Encoder pulses per revolution setting. */
            this.EncoderPPR = this.GetDataValueAtLocation<ushort>(data, 231, 2, new HexToUShortConverter());
        }

        /// <summary>
        /// Converts sizeOfArray back-to-back chunks of SizeOfElementToConvert bytes starting at
        /// location; for 47, 23, 4, i steps 47, 51, and so on to 135, ending with bytes 135-138.
        /// </summary>
        private T[] ConvertDataToArray<T>(byte[] data, int location, int sizeOfArray, int SizeOfElementToConvert, PayloadValueConverter converter, bool switchEndian)
        {
            T[] arrayToReturn = new T[sizeOfArray];
            var u = 0;
            for (int i = location; i < location + (sizeOfArray * SizeOfElementToConvert); i += SizeOfElementToConvert)
            {
                var dataToConvert = data.Skip(i).Take(SizeOfElementToConvert).ToArray();
                // Reversal is per chunk, so byte order flips within each value while element order
                // stays.
                if (switchEndian) dataToConvert = dataToConvert.Reverse().ToArray();
                arrayToReturn[u] = (T)converter.ConvertValueResponseIsPayload(dataToConvert);
                u++;
            }
            return arrayToReturn;
        }

        /// <summary>
        /// Copies size bytes from location and converts them unreversed.
        /// </summary>
        private T GetDataValueAtLocation<T>(byte[] data, int location, int size, PayloadValueConverter converter) {
            return (T)converter.ConvertValueResponseIsPayload(data.Skip(location).Take(size).ToArray());
        }
    }
}
