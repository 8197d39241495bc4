/*
 * Sets up the Rev0 direction gain write: the same code 4/17 as SetProfileXDirectionXGain, but with
 * a 4-byte payload, the width GetProfileXDirectionXGainRev0 reads.
 */
namespace PICFirmwareCommunication.Command.QIACommandSet.ProfileCommands
{
    /// <summary>
    /// This will set the profile < x > direction < x > gain
    /// </summary>
    internal class SetProfileXDirectionXGainRev0 : CommandBase, ISupportProfile, ISupportDirection
    {
        public byte Direction { get; set; }
        public byte Profile { get; set; }

        public override void InitializeProperties()
        {
            _commandHigh = 4;
            _commandLow = 17;
            // 11 is 5 plus 2 argument bytes and 4 payload bytes.
            SendSize = 11;
            ReceiveSize = 5;
            PayloadSize = 4;
            ArgumentSize = 2;

        }
    }
}
