using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.ProfileCommands
{
    /// <summary>
    /// Opcode 0x04/0x01, shared with SetProfileXOutputUnitType. Here the payload is two bytes, so
    /// 5 + 1 + 2 = 8 bytes are sent.
    /// </summary>
    internal class SetProfileXSensorType : CommandBase, ISupportProfile
    {
        public byte Profile { get; set; }

        public override void InitializeProperties()
        {
            _commandHigh = 0x04;
            _commandLow = 0x01;
            SendSize = 8;
            ReceiveSize = 5;
            PayloadSize = 2;
            ArgumentSize = 1;
        }
    }
}
