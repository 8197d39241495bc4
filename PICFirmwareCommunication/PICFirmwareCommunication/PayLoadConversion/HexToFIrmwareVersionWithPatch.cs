/*
 * Formats the first three payload bytes as a decimal major.minor.patch version string, so bytes 2,
 * 10, 0 give "2.10.0". Any further payload bytes are ignored.
 */
using PICFirmwareCommunication.CommonEnums;
using PICFirmwareCommunication.UtilityClasses;

namespace PICFirmwareCommunication.PayLoadConversion
{
    class HexToFIrmwareVersionWithPatch : PayloadValueConverter
    {
        public override object ConvertValue(byte[] responseData, int payloadSize)
        {
            var commBufferSize = responseData.Length;
            var majorVersion = responseData[commBufferSize - payloadSize - 1];
            var minorVersion = responseData[commBufferSize - payloadSize];
            var patchVersion = responseData[commBufferSize - payloadSize + 1];

            return majorVersion.ToString() + "." + minorVersion.ToString() + "." + patchVersion.ToString();
        }
    }
}
