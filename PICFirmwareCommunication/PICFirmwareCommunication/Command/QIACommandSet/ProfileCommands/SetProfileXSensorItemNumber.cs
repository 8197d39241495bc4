/*
 * Defines the 0x04/0x04 write for a profile. Ten bytes are sent, five plus one argument byte plus
 * a 4-byte payload, and a 5-byte reply is expected.
 */
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.ProfileCommands
{
    internal class SetProfileXSensorItemNumber : CommandBase, ISupportProfile
    {
        public byte Profile { get; set; }

        public override void InitializeProperties()
        {
            _commandHigh = 0x04;
            _commandLow = 0x04;
            SendSize = 10;
            ReceiveSize = 5;
            PayloadSize = 4;
            ArgumentSize = 1;
        }
    }
}
