/*
 * Sets up command 01 02 as a five-byte frame. HexToAsciiStringConverter decodes a 10-byte payload
 * from a 15-byte reply.
 */
using PICFirmwareCommunication.Command;
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.IDCCommands.GetCommands
{
    internal class GetDeviceItemNumberCommand : CommandBase
    {
        public override void InitializeProperties()
        {
            //set the high and low command values.
            _commandHigh = 0x01;
            _commandLow = 0x02;
            SendSize = 5;
            ReceiveSize = 15;
            PayloadSize = 10;
            returnValueConverter = new HexToAsciiStringConverter();
        }
    }
}
