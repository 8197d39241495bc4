/*
 * Defines the 0x01/0x20 read, which takes no arguments. Five bytes go out and six come back, and
 * the single payload byte is read by HexToIntegerConverter.
 */
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.DeviceCommands
{
    internal class GetDeviceTedsConnectionStatus : CommandBase
    {
        public override void InitializeProperties()
        {
            _commandHigh = 0x01;
            _commandLow = 0x20;
            SendSize = 5;
            ReceiveSize = 6;
            PayloadSize = 1;
            ArgumentSize = 0;
            returnValueConverter = new PICFirmwareCommunication.PayLoadConversion.HexToIntegerConverter();
        }
    }
}
