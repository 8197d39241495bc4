/*
 * Decoder for commands whose reply carries no value; both of its methods return null.
 */
namespace PICFirmwareCommunication.PayLoadConversion
{
    class NullConverter: PayloadValueConverter
    {
        public override object ConvertValue(byte[] responseData, int payloadSize)
        {
            return null;
        }
    }
}
