/*
 * Sends command 00 07 with one payload byte from SetPayloadValue. It is copied because 6 exceeds 5
 * plus zero arguments, and RawDecimalByteValue handles the reply.
 */
using PICFirmwareCommunication.Command;
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.IDCCommands.GetCommands
{
    internal class GetEEPROMAddressCommand : CommandBase
    {
        public override void InitializeProperties()
        {
            //set the high and low command values.
            _commandHigh = 0x00;
            _commandLow = 0x07;
            SendSize = 6;
            ReceiveSize = 6;
            PayloadSize = 1;
            returnValueConverter = new RawDecimalByteValue();
        }
    }
}
