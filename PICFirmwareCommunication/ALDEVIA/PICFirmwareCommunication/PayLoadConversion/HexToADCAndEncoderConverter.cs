using System;
using System.Linq;

namespace ALDEVIA.PICFirmwareCommunication.PayLoadConversion {
    internal class HexToADCAndEncoderConverter : global::PICFirmwareCommunication.PayLoadConversion.PayloadValueConverter {
        /// <summary>
        /// The payload sits just before the trailing checksum byte. Its first half is a big-endian
        /// ADC value and its second half holds the raw encoder bytes. Each half must be at most 4
        /// bytes.
        /// </summary>
        public override object ConvertValue(byte[] responseData, int payloadSize) {
            var len = responseData.Length;
            var actualADCHex = new byte[4];
            var actualEncoderHex = new byte[4];
            var firstIndex = len - payloadSize - 1;
            var firstStop = len - payloadSize / 2 - 1;
            var secondStart = firstStop;
            var secondStop = len - 1;
            for (var i = firstIndex; i < firstStop; i++) {
                actualADCHex[i - firstStop + 4] = responseData[i];
            }

            for (var j = secondStart; j < secondStop; j++) {
                actualEncoderHex[j - secondStart] = responseData[j];
            }
            // The bytes are reversed so that BitConverter, on a little-endian machine, reads them
            // as big-endian. An ADC half shorter than 4 bytes is placed at the end, so the leading
            // bytes stay zero.
            var adcValue = BitConverter.ToUInt32(actualADCHex.Reverse().ToArray(), 0);
            return Tuple.Create(adcValue, actualEncoderHex);
        }

        /// <summary>
        /// The whole array is the payload; the ADC half is read big-endian, as in ConvertValue.
        /// </summary>
        public override object ConvertValueResponseIsPayload(byte[] responseData) {
            var len = responseData.Length;
            string binaries = string.Empty;
            var actualADCHex = new byte[4];
            var actualEncoderHex = new byte[4];
            for (var i = 0; i < len / 2; i++) {
                actualADCHex[i - len / 2 + 4] = responseData[i];
            }

            for (var j = len / 2; j < len; j++) {
                actualEncoderHex[j - len / 2] = responseData[j];
            }
            var adcValue = BitConverter.ToUInt32(actualADCHex.Reverse().ToArray(), 0);
            return Tuple.Create(adcValue, actualEncoderHex);
        }
    }
}
