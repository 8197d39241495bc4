using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.ProfileCommands
{
    /// <summary>
    /// Opcode 0x04/0x03, between the output type (0x04/0x02) and the item number (0x04/0x04).
    /// 5 + 1 + 4 = 10 bytes are sent.
    /// </summary>
    internal class SetProfileXSensorModelNumber : CommandBase, ISupportProfile
    {
        public byte Profile { get; set; }

        public override void InitializeProperties()
        {
            _commandHigh = 0x04;
            _commandLow = 0x03;
            SendSize = 10;
            ReceiveSize = 5;
            PayloadSize = 4;
            ArgumentSize = 1;
        }
    }
}
