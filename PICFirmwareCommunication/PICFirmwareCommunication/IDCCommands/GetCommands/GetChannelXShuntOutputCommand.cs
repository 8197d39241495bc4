/*
 * Sets up command 01 1E with the Profile as its argument byte. HexToUIntConverter decodes 4
 * payload bytes from a 9-byte reply.
 */
using PICFirmwareCommunication.Command;
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.IDCCommands.GetCommands
{
    internal class GetChannelXShuntOutputCommand : CommandBase, ISupportProfile
    {
        public override void InitializeProperties()
        {
            //set the high and low command values.
            _commandHigh = 0x01;
            _commandLow = 0x1E;
            SendSize = 6;
            ReceiveSize = 9;
            PayloadSize = 4;
            ArgumentSize = 1;
            returnValueConverter = new HexToUIntConverter();
        }

        public byte Profile { get; set; }
    }
}
