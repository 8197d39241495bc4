/*
 * Sends command 01 08 with three argument bytes, all set through SetCustomArguementData. SendSize
 * 8 equals 5 plus 3, so the 4-byte payload is not sent.
 */
using PICFirmwareCommunication.Command;
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.IDCCommands.GetCommands
{
    internal class GetEEPROMAddressCommandQIA128 : CommandBase
    {
        public override void InitializeProperties()
        {
            //set the high and low command values.
            _commandHigh = 0x01;
            _commandLow = 0x08;
            SendSize = 8;
            ArgumentSize = 3;
            ReceiveSize = 9;
            PayloadSize = 4;
            returnValueConverter = new ByteArray();
        }
    }
}
