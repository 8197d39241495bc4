/*
 * Defines the 0x01/0x00 read, which takes no arguments. Five bytes go out, and a 9-byte reply
 * carries four payload bytes for HexToUIntConverter.
 */
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.DeviceCommands
{
    internal class GetDeviceSerialNumber : CommandBase
    {
        public override void InitializeProperties()
        {
            _commandHigh = 0x01;
            _commandLow = 0x00;
            SendSize = 5;
            ReceiveSize = 9;
            PayloadSize = 4;
            ArgumentSize = 0;
            returnValueConverter = new PICFirmwareCommunication.PayLoadConversion.HexToUIntConverter();
        }
    }
}
