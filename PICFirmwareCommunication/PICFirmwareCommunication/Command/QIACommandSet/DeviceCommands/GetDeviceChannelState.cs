/*
 * Defines the 0x01/0x09 read, which has one argument byte. Profile is exposed through
 * ISupportProfile, and the single payload byte of the 6-byte reply goes to HexToIntegerConverter.
 */
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.DeviceCommands
{
    internal class GetDeviceChannelState : CommandBase, ISupportProfile
    {
        public byte Profile { get; set; }

        public override void InitializeProperties()
        {
            _commandHigh = 0x01;
            _commandLow = 0x09;
            SendSize = 6;
            ReceiveSize = 6;
            PayloadSize = 1;
            ArgumentSize = 1;
            returnValueConverter = new PICFirmwareCommunication.PayLoadConversion.HexToIntegerConverter();
        }
    }
}
