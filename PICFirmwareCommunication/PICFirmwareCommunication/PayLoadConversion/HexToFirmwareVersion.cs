/*
 * Formats the first two payload bytes as a decimal major.minor version, so bytes 1, 12 give
 * "1.12". It reads from one byte before length minus payload.
 */
using PICFirmwareCommunication.CommonEnums;
using PICFirmwareCommunication.UtilityClasses;

namespace PICFirmwareCommunication.PayLoadConversion
{
    class HexToFirmwareVersion : PayloadValueConverter
    {
        public override object ConvertValue(byte[] responseData, int payloadSize)
        {
            var commBufferSize = responseData.Length;
            var majorVersion = responseData[commBufferSize - payloadSize - 1];
            var minorVersion = responseData[commBufferSize - payloadSize];

            return majorVersion.ToString() + "." + minorVersion.ToString();
        }
    }
}
