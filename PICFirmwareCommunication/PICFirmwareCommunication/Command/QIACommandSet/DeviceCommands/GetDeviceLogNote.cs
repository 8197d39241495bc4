/*
 * Defines the 0x01/0x40 read, which has one argument byte and exposes Profile through
 * ISupportProfile. The 35-byte reply holds a 29-byte payload for HexToAsciiStringConverter.
 */
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.DeviceCommands
{
    internal class GetDeviceLogNote : CommandBase, ISupportProfile
    {

        public byte Profile { get; set; }

        public override void InitializeProperties()
        {
            _commandHigh = 0x01;
            _commandLow = 0x40;
            SendSize = 6;
            ReceiveSize = 35;
            ArgumentSize = 1;
            PayloadSize = 29;
            returnValueConverter = new PICFirmwareCommunication.PayLoadConversion.HexToAsciiStringConverter();
        }
    }
}
