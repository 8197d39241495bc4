/*
 * Sets up the direction span read: command 3/16, with two argument bytes and a 4-byte reply
 * payload, matching SetProfileXDirectionXSpan at 4/16.
 */
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.ProfileCommands
{
    /// <summary>
    /// This will retrieve profile < x > direction < x > span per QIA v1.3.005
    /// </summary>
    internal class GetProfileXDirectionXSpan : CommandBase, ISupportDirection, ISupportProfile
    {
        /// <summary>
        /// Because this is the only constructor, the implicit parameterless one does not exist, so
        /// every instance is created with both a profile and a direction.
        /// </summary>
        public GetProfileXDirectionXSpan(byte profileNumber, byte direction)
        {
            Profile = profileNumber;
            Direction = direction;
        }

        public byte Direction { get; set; }
        public byte Profile { get; set; }


        public override void InitializeProperties()
        {
            _commandHigh = 3;
            _commandLow = 16;
            SendSize = 7;
            ReceiveSize = 9;
            PayloadSize = 4;
            ArgumentSize = 2;

            returnValueConverter = new HexToUIntConverter();
        }
    }
}
