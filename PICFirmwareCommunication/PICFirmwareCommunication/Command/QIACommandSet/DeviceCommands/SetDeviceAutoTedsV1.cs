/*
 * Defines the 0x02/0x22 write, the counterpart of SetDeviceAutoTeds at 0x21. It has one payload
 * byte, six bytes sent and five returned.
 */
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.DeviceCommands
{
    internal class SetDeviceAutoTedsV1 : CommandBase
    {
        public override void InitializeProperties()
        {
            _commandHigh = 0x02;
            _commandLow = 0x22;
            SendSize = 6;
            ReceiveSize = 5;
            PayloadSize = 1;
            ArgumentSize = 0;
        }
    }
}
