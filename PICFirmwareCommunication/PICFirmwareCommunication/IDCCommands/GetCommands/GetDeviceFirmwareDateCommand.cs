/*
 * Sets up command 01 07 as 00 05 01 07 checksum. HexToDateConverter decodes a 3-byte payload from
 * an 8-byte reply.
 */
using PICFirmwareCommunication.Command;
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.IDCCommands.GetCommands
{
    internal class GetDeviceFirmwareDateCommand : CommandBase
    {
        public override void InitializeProperties()
        {
            //set the high and low command values.
            _commandHigh = 0x01;
            _commandLow = 0x07;
            SendSize = 5;
            ReceiveSize = 8;
            PayloadSize = 3;
            returnValueConverter = new HexToDateConverter();
        }
    }
}
