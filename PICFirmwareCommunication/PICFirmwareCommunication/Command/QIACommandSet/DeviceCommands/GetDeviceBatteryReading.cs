/*
 * Defines the 0x01/0x2F read, which takes no arguments. Five bytes go out and seven come back, and
 * the two payload bytes are read by HexToUIntConverter.
 */
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.DeviceCommands
{
    internal class GetDeviceBatteryReading : CommandBase
    {
        public override void InitializeProperties()
        {
            _commandHigh = 0x01;
            _commandLow = 0x2F;
            SendSize = 5;
            ReceiveSize = 7;
            PayloadSize = 2;
            ArgumentSize = 0;
            returnValueConverter = new PICFirmwareCommunication.PayLoadConversion.HexToUIntConverter();
        }
    }
}
