/*
 * Decodes a big-endian unsigned integer of one to four bytes, either from the payload before a
 * trailing checksum byte or from an array that is all payload. Both methods reverse the bytes on
 * little-endian hosts and choose a BitConverter call by width. An empty input, a null array in
 * ConvertValueResponseIsPayload, or an input wider than four bytes returns 0u, the same value a
 * decoded zero gives.
 */
using System.Linq;
using PICFirmwareCommunication.CommonEnums;
using PICFirmwareCommunication.UtilityClasses;
using System;

namespace PICFirmwareCommunication.PayLoadConversion
{
    class HexToUIntConverter : PayloadValueConverter
    {
        public override object ConvertValue(byte[] responseData, int payloadSize)
        {
            if (payloadSize == 0)
            {
                return 0u;
            }

            int commBufferSize = responseData.Length;
            // Starting one byte before length minus payload skips the trailing checksum byte. For
            // example, length 7 with payload 2 copies indices 4 and 5.
            int startPos = commBufferSize - payloadSize - 1;  // 1 offset for Payload start
            var dataBytes = new byte[payloadSize];

            Array.Copy(responseData, startPos, dataBytes, 0, payloadSize);

            if (BitConverter.IsLittleEndian)
            {
                // We must switch from Big /Little Endian for compatibility with the PICs, which are Big Endian
                Array.Reverse(dataBytes);
            }

            if (payloadSize == 1)
            {
                return (uint)dataBytes[0];
            }
            else if (payloadSize == 2)
            {
                // Two bytes are read as an unsigned short, so 0xFF 0xFE gives 65534, where the
                // integer converter gives -2.
                return (uint)BitConverter.ToUInt16(dataBytes, 0);
            }
            else if ( payloadSize <= 4)
            {
                // ToUInt32 requires a 4 byte array, so create one if needed
                if (payloadSize < 4)
                {
                    var uInt32Bytes = new byte[4];
                    // For example, 0x00 0x12 0x34 reverses to 34 12 00, is placed at the start of
                    // a zeroed four-byte buffer on little-endian hosts, and is read as 4660.
                    // Big-endian hosts right-align the bytes instead.
                    Array.Copy(dataBytes, 0, uInt32Bytes, BitConverter.IsLittleEndian ? 0 : 4 - payloadSize, payloadSize);

                    return BitConverter.ToUInt32(uInt32Bytes, 0);
                }
                else
                {
                    return BitConverter.ToUInt32(dataBytes, 0);
                }
            }
            else
            {
                return 0u;
            }
        }

        public override object ConvertValueResponseIsPayload(byte[] responseData)
        {
            if (responseData == null || responseData.Length == 0)
            {
                return 0u;
            }

            var dataLength = responseData.Length;
            var valueBytes = new byte[dataLength];

            Array.Copy(responseData, 0, valueBytes, 0, dataLength);

            if (BitConverter.IsLittleEndian)
            {
                // We must switch from Big /Little Endian for compatibility with the PICs, which are Big Endian
                Array.Reverse(valueBytes);
            }

            if (dataLength == 1)
            {
                return (uint)valueBytes[0];
            }
            else if (dataLength == 2)
            {
                return (uint)BitConverter.ToUInt16(valueBytes, 0);
            }
            else if (dataLength <= 4)
            {
                if (dataLength < 4)
                {
                    var uInt32Bytes = new byte[4];
                    Array.Copy(valueBytes, 0, uInt32Bytes, BitConverter.IsLittleEndian ? 0 : 4 - dataLength, dataLength);

                    // ToUInt32 requires a 4 byte array
                    return BitConverter.ToUInt32(uInt32Bytes, 0);
                }
                else
                {
                    // Exactly four bytes fit ToUInt32 directly, so 0x00 0x01 0x00 0x00 gives
                    // 65536.
                    return BitConverter.ToUInt32(valueBytes, 0);
                }
            }
            else
            {
                return 0u;
            }
        }
    }
}
