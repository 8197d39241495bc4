/*
 * Sets up the direction sign write: command 4/18, with Profile and Direction as arguments and one
 * payload byte; the reply is 5 bytes.
 */
namespace PICFirmwareCommunication.Command.QIACommandSet.ProfileCommands
{
    /// <summary>
    /// This will set the profile < x > direction < x > sign
    /// </summary>
    internal class SetProfileXDirectionXSign : CommandBase, ISupportDirection, ISupportProfile
    {
        public byte Direction { get; set; }
        public byte Profile { get; set; }

        public override void InitializeProperties()
        {
            _commandHigh = 4;
            _commandLow = 18;
            // 8 is 5 plus 2 argument bytes and 1 payload byte.
            SendSize = 8;
            ReceiveSize = 5;
            PayloadSize = 1;
            ArgumentSize = 2;
        }
    }
}
