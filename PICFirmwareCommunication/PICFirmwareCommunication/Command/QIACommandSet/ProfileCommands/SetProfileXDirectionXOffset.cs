/*
 * Sets up the direction offset write: command 4/15, with Profile and Direction as arguments and 4
 * payload bytes, the counterpart of GetProfileXDirectionXOffset. Both constructors are internal.
 */
using PICFirmwareCommunication.Checksum;

namespace PICFirmwareCommunication.Command.QIACommandSet.ProfileCommands
{
    /// <summary>
    /// This will set the profile < x > direction < x > offset
    /// </summary>
    internal class SetProfileXDirectionXOffset : CommandBase, ISupportProfile, ISupportDirection
    {
        /// <summary>
        /// Takes profile then direction, the order that GetProfileXDirectionXOffset's two-argument
        /// constructor uses.
        /// </summary>
        internal SetProfileXDirectionXOffset(byte profileNumber, byte direction)
        {
            Profile = profileNumber;
            Direction = direction;
        }

        internal SetProfileXDirectionXOffset()
        {
        }

        public byte Direction { get; set; }
        public byte Profile { get; set; }

        public override void InitializeProperties()
        {
            _commandHigh = 4;
            _commandLow = 15;
            // 11 is 5 plus 2 argument bytes and 4 payload bytes.
            SendSize = 11;
            ReceiveSize = 5;
            PayloadSize = 4;
            ArgumentSize = 2;
        }
    }
}
