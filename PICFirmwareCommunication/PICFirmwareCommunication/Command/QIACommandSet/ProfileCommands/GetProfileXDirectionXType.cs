/*
 * Sets up the direction type read: command 3/14, the counterpart of SetProfileXDirectionXType at
 * 4/14, with Profile and Direction as arguments and one reply payload byte.
 */
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.ProfileCommands
{
    /// <summary>
    /// This will retrieve profile < x > direction < x > type per QIA v1.3.005
    /// </summary>
    internal class GetProfileXDirectionXType : CommandBase, ISupportDirection, ISupportProfile
    {
        public byte Direction { get; set; }
        public byte Profile { get; set; }

        public override void InitializeProperties()
        {
            _commandHigh = 3;
            _commandLow = 14;
            SendSize = 7;
            // 6 is that one byte plus 5.
            ReceiveSize = 6;
            PayloadSize = 1;
            ArgumentSize = 2;

            returnValueConverter = new HexToUIntConverter();
        }
    }
}
