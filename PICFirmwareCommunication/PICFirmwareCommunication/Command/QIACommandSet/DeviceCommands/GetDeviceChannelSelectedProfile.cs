/*
 * Reads with opcode 0x01/0x0A. Channel is sent as the one argument byte, and the one-byte reply
 * payload goes to HexToIntegerConverter.
 */
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.DeviceCommands
{
    internal class GetDeviceChannelSelectedProfile : CommandBase
    {
        public byte Channel { get; set; }

        public override void InitializeProperties()
        {
            _commandHigh = 0x01;
            _commandLow = 0x0A;
            SendSize = 6;
            ReceiveSize = 6;
            PayloadSize = 1;
            ArgumentSize = 1;
            returnValueConverter = new PICFirmwareCommunication.PayLoadConversion.HexToIntegerConverter();
        }

        public override byte[] ToByteArray()
        {
            // Unlike the ISupportChannel commands, this class has a byte Channel and copies it
            // into argument byte 0 itself on every call.
            _arguementData[0] = Channel;
            return base.ToByteArray();
        }
    }

}
