/*
 * Defines a read request with command bytes 0x03/0x06 that sends one profile argument byte and
 * expects a six-byte payload in an 11-byte reply, read with HexToDateTimeConverter.
 */
using PICFirmwareCommunication.Command;
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.IDCCommands.GetCommands
{
    class GetProfileXCalibrationDateAndTimeCommand : CommandBase, ISupportProfile
    {
        public byte Profile { get; set; }

        public override void InitializeProperties()
        {
            _commandHigh = 0x03;
            _commandLow = 0x06;
            SendSize = 0x06;
            ReceiveSize = 0x0B;
            PayloadSize = 6;
            ArgumentSize = 1;
            returnValueConverter = new HexToDateTimeConverter();
        }

        public override byte[] ToByteArray()
        {
            // Copies Profile into the only argument slot before the base builds the frame.
            _arguementData[0] = Profile;
            return base.ToByteArray();
        }
    }
}
