/*
 * Sets up the direction gain write: command 4/17, with Profile and Direction as arguments and one
 * payload byte, the width GetProfileXDirectionXGain reads.
 */
namespace PICFirmwareCommunication.Command.QIACommandSet.ProfileCommands
{
    /// <summary>
    /// This will set the profile < x > direction < x > gain
    /// </summary>
    internal class SetProfileXDirectionXGain : CommandBase, ISupportProfile, ISupportDirection
    {
        public byte Direction { get; set; }
        public byte Profile { get; set; }

        public override void InitializeProperties()
        {
            _commandHigh = 4;
            _commandLow = 17;
            // 8 is 5 plus 2 argument bytes and 1 payload byte.
            SendSize = 8;
            ReceiveSize = 5;
            PayloadSize = 1;
            ArgumentSize = 2;
        }
    }
}
