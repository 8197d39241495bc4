/*
 * Sets up the direction sign read: command 3/18, paired with SetProfileXDirectionXSign at 4/18,
 * with Profile and Direction as the two arguments.
 */
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.ProfileCommands
{
    /// <summary>
    /// This will retrieve profile < x > direction < x > sign
    /// </summary>
    internal class GetProfileXDirectionXSign : CommandBase, ISupportDirection, ISupportProfile
    {
        public byte Direction { get; set; }
        public byte Profile { get; set; }

        public override void InitializeProperties()
        {
            _commandHigh = 3;
            _commandLow = 18;
            SendSize = 7;
            // One payload byte plus 5 gives the 6-byte reply.
            ReceiveSize = 6;
            PayloadSize = 1;
            ArgumentSize = 2;

            returnValueConverter = new HexToUIntConverter();
        }
    }
}
