/*
 * Defines the 0x01/0x01 read, which takes no arguments. A 15-byte reply carries a 10-byte payload
 * for HexToAsciiStringConverter, the same shape as GetDeviceItemNumber at 0x01/0x02.
 */
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.DeviceCommands
{
    internal class GetDeviceModelNumber : CommandBase
    {
        public override void InitializeProperties()
        {
            _commandHigh = 0x01;
            _commandLow = 0x01;
            SendSize = 5;
            ReceiveSize = 15;
            PayloadSize = 10;
            ArgumentSize = 0;
            returnValueConverter = new PICFirmwareCommunication.PayLoadConversion.HexToAsciiStringConverter();
        }
    }
}
