/*
 * Renders payload bytes as uppercase hex, either from a window near the end of a response buffer
 * or from a whole buffer that is itself the payload.
 */
namespace PICFirmwareCommunication.PayLoadConversion
{
    class HexToHexString : PayloadValueConverter
    {
        /// <summary>
        /// Each payload byte becomes two uppercase hex digits. For example, 0x0A,0xFF gives "0AFF".
        /// </summary>
        public override object ConvertValue(byte[] responseData, int payloadSize)
        {
            var commBufferSize = responseData.Length;
            var responseAsHex = string.Empty;

            // The window starts payloadSize+1 bytes from the end and stops before the last byte,
            // so a 6-byte buffer with payloadSize 3 reads indexes 2 to 4.
            for (int dataIndex = commBufferSize - payloadSize - 1; dataIndex < commBufferSize - 1; dataIndex++)
            {
                var hexValue = responseData[dataIndex].ToString("X2");
                responseAsHex += hexValue;
            }

            return responseAsHex;
        }

        public override object ConvertValueResponseIsPayload(byte[] responseData)
        {
            var commBufferSize = responseData.Length;
            var responseAsHex = string.Empty;

            // Every byte is read here, so an empty buffer gives an empty string.
            for (int dataIndex = 0; dataIndex < commBufferSize; dataIndex++)
            {
                var hexValue = responseData[dataIndex].ToString("X2");
                responseAsHex += hexValue;
            }

            return responseAsHex;
        }
    }
}
