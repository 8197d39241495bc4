/*
 * Defines the 0x01/0x05 read, which takes no arguments. Five bytes go out, and an 8-byte reply
 * carries three payload bytes for HexToDateConverter.
 */
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.DeviceCommands
{
    internal class GetDeviceFirmwareDate : CommandBase
    {
        public override void InitializeProperties()
        {
            _commandHigh = 0x01;
            _commandLow = 0x05;
            SendSize = 5;
            ReceiveSize = 8;
            PayloadSize = 3;
            ArgumentSize = 0;
            returnValueConverter = new PICFirmwareCommunication.PayLoadConversion.HexToDateConverter();
        }
    }
}
