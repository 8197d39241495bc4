/*
 * Sets up the encoder PPR write: command 4/19, with Profile as one argument and 2 payload bytes,
 * so 8 bytes (5 + 1 + 2) go out.
 */
namespace PICFirmwareCommunication.Command.QIACommandSet.ProfileCommands
{
    /// <summary>
    /// This will set the encoder PPR value
    /// </summary>
    internal class SetProfileXEncoderPPR : CommandBase, ISupportProfile
    {
        public byte Profile { get; set; }

        public override void InitializeProperties()
        {
            _commandHigh = 4;
            _commandLow = 19;
            SendSize = 8;
            ReceiveSize = 5;
            PayloadSize = 2;
            ArgumentSize = 1;
        }
    }
}
