using System;
using System.Linq;

namespace PICFirmwareCommunication.PayLoadConversion
{
    class HexToDoubleConverter : PayloadValueConverter
    {
        /// <summary>
        /// Any payload shorter than 8 bytes returns 0.0. Only the first 8 payload bytes are used,
        /// read as a big-endian IEEE double.
        /// </summary>
        public override object ConvertValue(byte[] responseData, int payloadSize)
        {
            if (payloadSize < 8)
            {
                return 0.0;
            }

            var commBufferSize = responseData.Length;
            int startPos = commBufferSize - payloadSize - 1;  // Convention uses 1 offset for Payload Start

            byte[] data = new byte[8];  // A Double is an 8 byte type

            Array.Copy(responseData, startPos, data, 0, 8);  

            if (BitConverter.IsLittleEndian)  
            {
                // We must switch from Big Endian to Little Endian for compatibility with the device payload, which is Big Endian
                Array.Reverse(data);
            }

            return BitConverter.ToDouble(data, 0);
        }
    }
}
