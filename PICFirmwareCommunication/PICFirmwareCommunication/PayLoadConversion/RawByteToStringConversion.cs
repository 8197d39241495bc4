/*
 * Turns payload bytes near the end of a response buffer into decimal text, reading from
 * payloadSize+1 bytes before the end up to, but not including, the last byte.
 */
using PICFirmwareCommunication.CommonEnums;
using PICFirmwareCommunication.UtilityClasses;

namespace PICFirmwareCommunication.PayLoadConversion
{
    class RawByteToStringConversion : PayloadValueConverter
    {
        /// <summary>
        /// Joins the decimal values with no separator, so 1,23 and 12,3 both give "123".
        /// </summary>
        public override object ConvertValue(byte[] responseData, int payloadSize)
        {
            var commBufferSize = responseData.Length;
            var responseAsDecimal = string.Empty;

            for (int dataIndex = commBufferSize - payloadSize - 1; dataIndex < commBufferSize - 1; dataIndex++)
            {
                // There is no padding, so 7 gives "7" and 255 gives "255".
                responseAsDecimal += responseData[dataIndex].ToString();
            }

            return responseAsDecimal;
        }
    }
}
