/*
 * Reads one payload byte as a number. With a 10-byte buffer and payloadSize 4, it returns the byte
 * at index 5.
 */
using PICFirmwareCommunication.CommonEnums;
using PICFirmwareCommunication.UtilityClasses;

namespace PICFirmwareCommunication.PayLoadConversion
{
    class RawDecimalByteValue : PayloadValueConverter
    {
        public override object ConvertValue(byte[] responseData, int payloadSize)
        {
            // Only the first payload byte is returned.
            var payloadStart = responseData.Length - payloadSize - 1;
            return responseData[payloadStart];            
        }
    }
}
