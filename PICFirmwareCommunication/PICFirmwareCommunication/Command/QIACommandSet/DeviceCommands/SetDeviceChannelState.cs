/*
 * Defines the 0x02/0x09 write, which has no arguments. Six bytes are sent, five plus one payload
 * byte, and five come back.
 */
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.DeviceCommands
{
    internal class SetDeviceChannelState : CommandBase
    {
        public override void InitializeProperties()
        {
            _commandHigh = 0x02;
            _commandLow = 0x09;
            SendSize = 6;
            ReceiveSize = 5;
            PayloadSize = 1;
            ArgumentSize = 0;
        }
    }
}
