/*
 * Sets up the linearization state write: command 4/40, with Profile as one argument and one
 * payload byte; 7 bytes go out and 5 return.
 */
namespace PICFirmwareCommunication.Command.QIACommandSet.ProfileCommands
{
    /// <summary>
    /// This will set profile X Linearization State.
    /// </summary>
    internal class SetProfileXLinearizationState : CommandBase, ISupportProfile
    {
        public byte Profile { get; set; }

        public override void InitializeProperties()
        {
            _commandHigh = 4;
            _commandLow = 40;
            SendSize = 7;
            ReceiveSize = 5;
            PayloadSize = 1;
            ArgumentSize = 1;
        }
    }
}
