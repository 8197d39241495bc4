/*
 * Defines a read request with command bytes 0x01/0x1C that sends one profile argument byte and
 * expects a two-byte payload, read with HexToIntegerConverter.
 */
using PICFirmwareCommunication.Command;
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.IDCCommands.GetCommands
{
    class GetChannelXEncoderPPRCommand : CommandBase, ISupportProfile
    {
        public byte Profile { get; set; }

        public override void InitializeProperties()
        {
            _commandHigh = 0x01;
            _commandLow = 0x1C;
            SendSize = 0x06;
            ReceiveSize = 0x07;
            PayloadSize = 2;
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
