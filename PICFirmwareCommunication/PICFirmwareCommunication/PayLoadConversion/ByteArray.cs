/*
 * Copies the payload out of a response by taking the payloadSize bytes that sit just before the
 * final byte.
 */
using System;
using System.Linq;

namespace PICFirmwareCommunication.PayLoadConversion
{
    class ByteArray : PayloadValueConverter
    {
        public override object ConvertValue(byte[] responseData, int payloadSize)
        {
            var commBufferSize = responseData.Count() - payloadSize - 1;

            // The size expression reduces to payloadSize. For example, length 10 with payload 4
            // starts at index 5 and copies indices 5 to 8.
            var returnValue = new byte[(commBufferSize + payloadSize) - commBufferSize];

            for (int dataIndex = commBufferSize; dataIndex <= commBufferSize + payloadSize - 1; dataIndex++)
            {
                returnValue[dataIndex - commBufferSize] = responseData[dataIndex];
            }

            return returnValue;
        }
    }
}
