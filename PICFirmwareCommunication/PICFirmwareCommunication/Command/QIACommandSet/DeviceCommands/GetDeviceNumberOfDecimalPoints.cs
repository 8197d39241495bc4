/*
 * Defines the 0x01/0x48 read: five bytes are sent, and a 6-byte reply carries one payload byte for
 * HexToUIntConverter.
 */
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.DeviceCommands
{
    internal class GetDeviceNumberOfDecimalPoints : CommandBase
    {
        public override void InitializeProperties()
        {
            _commandHigh = 0x01;
            _commandLow = 0x48;
            SendSize = 5;
            ReceiveSize = 6;
            PayloadSize = 1;
            ArgumentSize = 1;
            returnValueConverter = new PICFirmwareCommunication.PayLoadConversion.HexToUIntConverter();
        }
    }
}
