/*
 * Decodes a big-endian signed integer of one to four bytes, either from the payload before a
 * trailing checksum byte or from an array that is all payload. Both methods reverse the bytes on
 * little-endian hosts and then choose a BitConverter call by width. An empty input or one wider
 * than four bytes yields -1.
 */
using System.Linq;
using PICFirmwareCommunication.CommonEnums;
using PICFirmwareCommunication.UtilityClasses;
using System;

namespace PICFirmwareCommunication.PayLoadConversion
{
    class HexToIntegerConverter : PayloadValueConverter
    {
        public override object ConvertValue(byte[] responseData, int payloadSize)
        {
            if (payloadSize == 0)
            {
                return -1;
            }

            int commBufferSize = responseData.Length;
            // The payload starts one byte before length minus payload, which leaves the final
            // checksum byte out. For example, length 9 with payload 4 copies indices 4 to 7.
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
                // A single byte is returned unsigned, from 0 to 255, with no sign extension.
                return (int)dataBytes[0];
            }
            else if (payloadSize == 2)
            {
                // Two bytes are read as a signed short, so 0xFF 0xFE becomes -2.
                return (int)BitConverter.ToInt16(dataBytes, 0);
            }
            else if ( payloadSize <= 4)
            {
                // ToInt32 requires a 4 byte array, so create one if needed
                if (payloadSize < 4)
                {
                    var int32Bytes = new byte[4];
                    // After the reversal the low byte comes first, so on little-endian hosts the
                    // bytes go to the start of the buffer and the high bytes stay zero; big-endian
                    // hosts right-align them instead. For example, 0x01 0x02 0x03 becomes 03 02 01
                    // 00, which is 66051. Likewise 0xFF 0xFF 0xFF gives 16777215, because the zero
                    // top byte means no sign extension.
                    Array.Copy(dataBytes, 0, int32Bytes, BitConverter.IsLittleEndian ? 0 : 4 - payloadSize, payloadSize);

                    return BitConverter.ToInt32(int32Bytes, 0);
                }
                else
                {
                    return BitConverter.ToInt32(dataBytes, 0);
                }
            }
            else
            {
                return -1;
            }
        }

        public override object ConvertValueResponseIsPayload(byte[] responseData)
        {
            if (responseData == null || responseData.Length == 0)
            {
                return -1;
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
                return (int)valueBytes[0];
            }
            else if (dataLength == 2)
            {
                return (int)BitConverter.ToInt16(valueBytes, 0);
            }
            else if (dataLength <= 4)
            {
                if (dataLength < 4)
                {
                    var int32Bytes = new byte[4];
                    Array.Copy(valueBytes, 0, int32Bytes, BitConverter.IsLittleEndian ? 0 : 4 - dataLength, dataLength);

                    // ToInt32 requires a 4 byte array
                    return BitConverter.ToInt32(int32Bytes, 0);
                }
                else
                {
                    return BitConverter.ToInt32(valueBytes, 0);
                }
            }
            else
            {
                return -1;
            }
        }
    }
}
