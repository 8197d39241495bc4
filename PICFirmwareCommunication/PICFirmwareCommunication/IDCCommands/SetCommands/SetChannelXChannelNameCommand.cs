/*
 * Defines a write request with command bytes 0x02/0x11 that sends a profile argument and a
 * one-byte payload in a seven-byte frame, expecting a five-byte reply with no value.
 */
using PICFirmwareCommunication.Command;
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.IDCCommands.SetCommands
{
    class SetChannelXChannelNameCommand : CommandBase, ISupportProfile
    {
        public byte Profile { get; set; }

        public override void InitializeProperties()
        {
            _commandHigh = 0x02;
            _commandLow = 0x11;
            SendSize = 0x07;
            ReceiveSize = 0x05;
            PayloadSize = 1;
            ArgumentSize = 1;
            returnValueConverter = new NullConverter();
        }

        public override byte[] ToByteArray()
        {
            // Copies Profile into the only argument slot before the base builds the frame.
            _arguementData[0] = Profile;
            return base.ToByteArray();
        }
    }
}
