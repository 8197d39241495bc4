/*
 * Defines the 0x00/0x07 request, which has no argument bytes, so only five bytes are sent. The
 * 9-byte reply carries a 4-byte payload, and HexToUIntConverter is set as its return converter.
 */
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.DeviceCommands
{
    internal class GetBoardTemperatureReading : CommandBase
    {
        public override void InitializeProperties()
        {
            _commandHigh = 0x00;
            _commandLow = 0x07;
            SendSize = 5;
            ReceiveSize = 9;
            PayloadSize = 4;
            ArgumentSize = 0;
            returnValueConverter = new PICFirmwareCommunication.PayLoadConversion.HexToUIntConverter();
        }
    }
}
