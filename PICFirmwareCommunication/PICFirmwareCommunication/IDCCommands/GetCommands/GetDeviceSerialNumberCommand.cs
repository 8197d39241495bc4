/*
 * Sets up command 01 00 as a five-byte frame. HexToIntegerConverter decodes a 4-byte payload from
 * a 9-byte reply.
 */
using PICFirmwareCommunication.Command;
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.IDCCommands.GetCommands
{
    internal class GetDeviceSerialNumberCommand : CommandBase
    {
        public override void InitializeProperties()
        {
            //set the high and low command values.
            _commandHigh = 0x01;
            _commandLow = 0x00;
            SendSize = 5;
            ReceiveSize = 9;
            PayloadSize = 4;
            returnValueConverter = new HexToIntegerConverter();
        }
    }
}
