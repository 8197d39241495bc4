/*
 * Sets up the excitation voltage write: command 4/9, with one argument byte and 4 payload bytes,
 * so 10 bytes are sent and 5 come back.
 */
namespace PICFirmwareCommunication.Command.QIACommandSet.ProfileCommands
{
    /// <summary>
    /// This will set the excitation voltage
    /// </summary>
    internal class SetProfileXExcitationVoltage : CommandBase, ISupportProfile
    {
        public byte Profile { get; set; }

        public override void InitializeProperties()
        {
            _commandHigh = 4;
            _commandLow = 9;
            SendSize = 10;
            ReceiveSize = 5;
            PayloadSize = 4;
            ArgumentSize = 1;
        }
    }
}
