/*
 * Defines the 0x02/0x0B write, which exposes Profile through ISupportProfile. Seven bytes are
 * sent: five, plus one argument byte, plus one payload byte. Five come back.
 */
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.DeviceCommands
{
    internal class SetDeviceChannelShuntSwitch : CommandBase, ISupportProfile
    {
        public byte Profile { get; set; }

        public override void InitializeProperties()
        {
            _commandHigh = 0x02;
            _commandLow = 0x0B;
            SendSize = 7;
            ReceiveSize = 5;
            PayloadSize = 1;      
            ArgumentSize = 1;  
        }
    }
}
