/*
 * Sets up the direction offset read: command 3/15, with two argument bytes and a 4-byte reply
 * payload, and is the counterpart of SetProfileXDirectionXOffset at 4/15. Profile and Direction
 * can be given through the properties or the two-argument constructor.
 */
using PICFirmwareCommunication.Checksum;
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.ProfileCommands
{
    /// <summary>
    /// This will retreive profile < x > direction < x > offset per QIA v1.3.005
    /// </summary>
    internal class GetProfileXDirectionXOffset : CommandBase, ISupportDirection,ISupportProfile
    {
        public byte Direction { get; set; }
        public byte Profile { get; set; }

        public GetProfileXDirectionXOffset()
        {
        }

        /// <summary>
        /// Takes profile first, then direction, the same order as SetProfileXDirectionXOffset's
        /// constructor.
        /// </summary>
        public GetProfileXDirectionXOffset(byte profile,byte direction)
        {
            Direction = direction;
            Profile = profile;
        }

        public override void InitializeProperties()
        {
            _commandHigh = 3;
            _commandLow =15;
            SendSize = 7;
            ReceiveSize = 9;
            PayloadSize = 4;
            ArgumentSize = 2;

            returnValueConverter = new HexToUIntConverter();
        }
    }
}
