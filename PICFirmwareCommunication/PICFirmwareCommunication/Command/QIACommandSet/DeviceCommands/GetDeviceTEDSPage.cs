/*
 * Defines the 0x01/0x1E read, with the same opcode and sizes as GetDeviceTedsData. The 32-byte
 * payload comes back as raw bytes, and this class writes no argument byte itself.
 */
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.DeviceCommands
{
    internal class GetDeviceTEDSPage : CommandBase
    {
        public override void InitializeProperties()
        {
            _commandHigh = 0x01;
            _commandLow = 0x1E;
            SendSize = 6;
            ReceiveSize = 37;
            PayloadSize = 32;
            ArgumentSize = 1;
            returnValueConverter = new PICFirmwareCommunication.PayLoadConversion.RawBytes();
        }
    }
}
