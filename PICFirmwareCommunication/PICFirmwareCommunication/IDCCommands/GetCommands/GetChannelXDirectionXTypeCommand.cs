/*
 * Defines a read request with command bytes 0x01/0x17 that sends profile and direction as two
 * argument bytes and expects a one-byte payload, read with HexToIntegerConverter.
 */
using PICFirmwareCommunication.Command;
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.IDCCommands.GetCommands
{
    class GetChannelXDirectionXTypeCommand : CommandBase, ISupportProfile, ISupportDirection
    {
        public byte Profile { get; set; }

        public byte Direction { get; set; }

        public override void InitializeProperties()
        {
            _commandHigh = 0x01;
            _commandLow = 0x17;
            SendSize = 0x07;
            ReceiveSize = 0x06;
            PayloadSize = 1;
            ArgumentSize = 2;
            returnValueConverter = new HexToIntegerConverter();
        }

        public override byte[] ToByteArray()
        {
            // Profile goes in slot 0 and Direction in slot 1; both are set just before the base
            // serializes.
            _arguementData[0] = Profile;
            _arguementData[1] = Direction;
            return base.ToByteArray();
        }
    }
}
