/*
 * Defines a read request with command bytes 0x01/0x14 that sends one profile argument byte and
 * expects a one-byte payload, read with HexToIntegerConverter.
 */
using PICFirmwareCommunication.Command;
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.IDCCommands.GetCommands
{
    class GetChannelXNumberOfDirectionsCommand : CommandBase, ISupportProfile
    {
        public byte Profile { get; set; }

        public override void InitializeProperties()
        {
            _commandHigh = 0x01;
            _commandLow = 0x14;
            SendSize = 0x06;
            ReceiveSize = 0x06;
            PayloadSize = 1;
            ArgumentSize = 1;
            returnValueConverter = new HexToIntegerConverter();
        }

        public override byte[] ToByteArray()
        {
            // Copies Profile into the only argument slot before the base builds the frame.
            _arguementData[0] = Profile;
            return base.ToByteArray();
        }
    }
}
