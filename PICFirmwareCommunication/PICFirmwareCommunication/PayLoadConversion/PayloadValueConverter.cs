/*
 * Base for payload decoders. Each decoder takes a response plus a payload size, and the
 * whole-array variant returns null unless a subclass overrides it.
 */
using PICFirmwareCommunication.CommonEnums;
using PICFirmwareCommunication.UtilityClasses;

namespace PICFirmwareCommunication.PayLoadConversion
{
    internal abstract class PayloadValueConverter
    {
        public abstract object ConvertValue(byte[] responseData, int payloadSize);

        public virtual object ConvertValueResponseIsPayload(byte[] responseData)
        {
            return null;
        }
    }
}
