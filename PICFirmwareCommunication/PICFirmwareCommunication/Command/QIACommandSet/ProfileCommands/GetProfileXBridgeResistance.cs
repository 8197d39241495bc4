/*
 * Sets up command 03 0A with the Profile as its argument byte. HexToUIntConverter decodes a 2-byte
 * payload from a 7-byte reply.
 */
using PICFirmwareCommunication.Command;
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.ProfileCommands
{
    internal class GetProfileXBridgeResistance : CommandBase, ISupportProfile
    {
        public override void InitializeProperties()
        {
            //set the high and low command values.
            _commandHigh = 0x03;
            _commandLow = 0x0A;
            SendSize = 6;
            ReceiveSize = 7;
            PayloadSize = 2;
            ArgumentSize = 1;
            returnValueConverter = new HexToUIntConverter();
        }

        public byte Profile { get; set; }
    }
}
