/*
 * Defines the 0x01/0x1B request: five bytes are sent and one byte is expected back. This class
 * sets no payload size and no return converter.
 */
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.DeviceCommands
{
    internal class GetDACMaxVoltage : CommandBase
    {
        public override void InitializeProperties()
        {
            _commandHigh = 0x01;
            _commandLow = 0x1B;
            SendSize = 5;
            ReceiveSize = 1;
            PayloadSize = 0;
        }
    }
}
