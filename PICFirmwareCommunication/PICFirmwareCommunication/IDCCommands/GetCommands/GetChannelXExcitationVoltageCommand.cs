/*
 * Defines a read request with command bytes 0x01/0x12 that sends one profile argument byte and
 * expects a four-byte payload, read with HexToUIntConverter.
 */
using PICFirmwareCommunication.Command;
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.IDCCommands.GetCommands
{
    class GetChannelXExcitationVoltageCommand : CommandBase, ISupportProfile
    {
        public byte Profile { get; set; }

        public override void InitializeProperties()
        {
            _commandHigh = 0x01;
            _commandLow = 0x12;
            SendSize = 0x06;
            ReceiveSize = 0x09;
            PayloadSize = 4;
            ArgumentSize = 1;
            returnValueConverter = new HexToUIntConverter();
        }

        public override byte[] ToByteArray()
        {
            // Copies Profile into the only argument slot before the base builds the frame.
            _arguementData[0] = Profile;
            return base.ToByteArray();
        }
    }
}
