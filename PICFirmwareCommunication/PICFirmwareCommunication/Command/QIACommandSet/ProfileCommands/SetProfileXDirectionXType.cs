/*
 * Sets up the direction type write: command 4/14, with Profile and Direction as arguments and one
 * payload byte, the width GetProfileXDirectionXType reads.
 */
namespace PICFirmwareCommunication.Command.QIACommandSet.ProfileCommands
{
    /// <summary>
    /// This will set profile <x> direction <x> type
    /// </summary>
    internal class SetProfileXDirectionXType : CommandBase, ISupportDirection, ISupportProfile
    {
        public byte Direction { get; set; }
        public byte Profile { get; set; }

        public override void InitializeProperties()
        {
            _commandHigh = 4;
            _commandLow = 14;
            // 8 is 5 plus 2 argument bytes and 1 payload byte.
            SendSize = 8;
            ReceiveSize = 5;
            PayloadSize = 1;
            ArgumentSize = 2;
        }
    }
}
