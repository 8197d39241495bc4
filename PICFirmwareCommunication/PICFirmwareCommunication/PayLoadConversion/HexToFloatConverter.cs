/*
 * Decodes a four-byte single-precision float, either from the payload before the trailing byte or
 * from an array that is all payload.
 */
using System;
using PICFirmwareCommunication.CommonEnums;
using PICFirmwareCommunication.UtilityClasses;

namespace PICFirmwareCommunication.PayLoadConversion
{
    class HexToFloatConverter : PayloadValueConverter
    {
        public override object ConvertValue(byte[] responseData, int payloadSize)
        {
            var commBufferSize = responseData.Length;

            var floatBytes = new byte[4];

            int counter = 0;
            // Bytes are copied in the order received with no endian swap, so BitConverter reads
            // them in the machine's order. A payload shorter than four bytes leaves the remaining
            // bytes zero.
            for (int dataIndex = commBufferSize - payloadSize - 1; dataIndex < commBufferSize - 1; dataIndex++)
            {
                floatBytes[counter] = responseData[dataIndex];

                counter++;
            }

            return BitConverter.ToSingle(floatBytes, 0);
        }

        public override object ConvertValueResponseIsPayload(byte[] responseData)
        {
            var commBufferSize = responseData.Length;

            var floatBytes = new byte[4];

            int counter = 0;
            // This takes every byte of the array, so the array may hold at most four bytes.
            for (int dataIndex = 0; dataIndex < commBufferSize; dataIndex++)
            {
                floatBytes[counter] = responseData[dataIndex];

                counter++;
            }

            return BitConverter.ToSingle(floatBytes, 0);
        }
    }
}
