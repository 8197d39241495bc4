/*
 * Returns true when bytes 2 and 3 of the response echo the command high and low bytes given at
 * construction. Those are the positions where the command frame carries them.
 */
using PICFirmwareCommunication.CommonEnums;
using PICFirmwareCommunication.UtilityClasses;

namespace PICFirmwareCommunication.PayLoadConversion
{
    class SetCommandSuccessConverter : PayloadValueConverter
    {
        public SetCommandSuccessConverter(byte commandHigh, byte commandLow)
        {
            this.commandHigh = commandHigh;
            this.commandLow = commandLow;
        }

        public override object ConvertValue(byte[] responseData, int payloadSize)
        {
            return responseData[2] == commandHigh && responseData[3] == commandLow;
        }

        private byte commandHigh;
        private byte commandLow;
    }
}
