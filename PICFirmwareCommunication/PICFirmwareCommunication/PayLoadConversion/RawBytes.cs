/*
 * Returns a new array holding the payloadSize bytes that end just before the final checksum byte,
 * using LINQ Skip and Take.
 */
using System.Linq;
using PICFirmwareCommunication.CommonEnums;
using PICFirmwareCommunication.UtilityClasses;

namespace PICFirmwareCommunication.PayLoadConversion
{
    class RawBytes : PayloadValueConverter
    {
        public override object ConvertValue(byte[] responseData, int payloadSize)
        {
            return responseData.Skip(responseData.Count() - payloadSize - 1).Take(payloadSize).ToArray();
        }
    }
}
