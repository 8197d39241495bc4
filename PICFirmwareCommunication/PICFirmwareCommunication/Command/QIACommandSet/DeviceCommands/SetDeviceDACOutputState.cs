/*
 * Defines the 0x02/0x19 write: six bytes go out and five come back, with one payload byte.
 * ArgumentSize is not assigned here.
 */
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.DeviceCommands
{
    internal class SetDeviceDACOutputState : CommandBase
    {
        public override void InitializeProperties()
        {
            _commandHigh = 0x02;
            _commandLow = 0x19;
            SendSize = 6;
            ReceiveSize = 5;
            PayloadSize = 1;
        }
    }
}
