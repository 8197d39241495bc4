/*
 * Sets up command 00 05 as a five-byte frame. HexToIntegerConverter decodes a 3-byte payload from
 * an 8-byte reply.
 */
using PICFirmwareCommunication.Command;
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.IDCCommands.GetCommands
{
    internal class GetNormalDataRequestCommand : CommandBase
    {
        public override void InitializeProperties()
        {
            //set the high and low command values.
            _commandHigh = 0x00;
            _commandLow = 0x05;
            SendSize = 5;
            ReceiveSize = 8;
            PayloadSize = 3;
            returnValueConverter = new HexToIntegerConverter();
        }
    }
}
