/*
 * Builds an unsigned 16-bit value by writing each payload byte as two hex digits and parsing the
 * joined string. For example, bytes 0x01 0x2C give "012C", which is 300. An empty payload yields
 * 0.
 */
using System.Globalization;
using PICFirmwareCommunication.CommonEnums;
using PICFirmwareCommunication.UtilityClasses;

namespace PICFirmwareCommunication.PayLoadConversion
{
    /// <summary>
    /// Convert a hex byte data (44) to a 68 int (0x44 to 0d68)
    /// </summary>
    class HexToUShortConverter : PayloadValueConverter
    {
        public override object ConvertValue(byte[] responseData, int payloadSize)
        {
            var commBufferSize = responseData.Length;
            var responseAsHex = string.Empty;

            // The range runs from one byte before length minus payload up to, but not including,
            // the last byte, which is left out as the checksum.
            for (int dataIndex = commBufferSize - payloadSize - 1; dataIndex < commBufferSize - 1; dataIndex++)
            {
                var hexValue = responseData[dataIndex].ToString("X2");
                responseAsHex += hexValue;
            }

            if(responseAsHex == string.Empty)
            {
                return (ushort)0;
            }else
            {
                // Leading zero digits are accepted, but a joined value above FFFF makes
                // ushort.Parse throw an OverflowException.
                return ushort.Parse(responseAsHex, NumberStyles.HexNumber);
            }            
        }

        public override object ConvertValueResponseIsPayload(byte[] responseData)
        {
            var commBufferSize = responseData.Length;
            var responseAsHex = string.Empty;

            for (int dataIndex = 0; dataIndex < commBufferSize; dataIndex++)
            {
                var hexValue = responseData[dataIndex].ToString("X2");
                responseAsHex += hexValue;
            }

            if (responseAsHex == string.Empty)
            {
                return (ushort)0;
            }
            else
            {
                return ushort.Parse(responseAsHex, NumberStyles.HexNumber);
            }
        }
    }
}
