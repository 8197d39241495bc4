/*
 * Defines the 0x01/0x10 read for one channel, which has one argument byte. The 4-byte payload goes
 * to HexToFloatConverter. Valley and tare values use 0x11 and 0x12 with the same sizes.
 */
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.DeviceCommands
{
    internal class GetDevicePeakValue : CommandBase , ISupportChannel
    {
        public int Channel { get; set; }
        public override void InitializeProperties()
        {
            _commandHigh = 0x01;
            _commandLow = 0x10;
            SendSize = 6;
            ReceiveSize = 9;
            PayloadSize = 4;
            ArgumentSize = 1;
            returnValueConverter = new PICFirmwareCommunication.PayLoadConversion.HexToFloatConverter();
        }
    }
}
