/*
 * Defines the 0x02/0x1B write: six bytes are sent, made up of five plus one payload byte, and five
 * come back. No converter is set here.
 */
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.DeviceCommands
{
    internal class SetDACMaxVoltage : CommandBase
    {
        public override void InitializeProperties()
        {
            _commandHigh = 0x02;
            _commandLow = 0x1B;
            SendSize = 6;
            ReceiveSize = 5;
            PayloadSize = 1;
        }
    }
}
