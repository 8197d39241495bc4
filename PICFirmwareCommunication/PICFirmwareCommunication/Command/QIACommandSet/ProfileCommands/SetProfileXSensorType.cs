using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.ProfileCommands
{
    /// <summary>
    /// Opcode 0x04/0x01, shared with SetProfileXOutputUnitType. Here the payload is two bytes while
    /// SendSize stays at 7.
    /// </summary>
    internal class SetProfileXSensorType : CommandBase, ISupportProfile
    {
        public byte Profile { get; set; }

        public override void InitializeProperties()
        {
            _commandHigh = 0x04;
            _commandLow = 0x01;
            SendSize = 7;
            ReceiveSize = 5;
            PayloadSize = 2;
            ArgumentSize = 1;
        }
    }
}
