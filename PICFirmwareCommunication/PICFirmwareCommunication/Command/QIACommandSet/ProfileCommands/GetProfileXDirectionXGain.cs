/*
 * Sets up the direction gain read: command 3/17, with Profile and Direction as arguments and a
 * 1-byte reply payload.
 */
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.ProfileCommands
{
    /// <summary>
    /// This will retrieve profile < x > direction < x > gain per QIA v1.3.005
    /// </summary>
    internal class GetProfileXDirectionXGain : CommandBase, ISupportDirection, ISupportProfile
    {
        public byte Direction { get; set; }
        public byte Profile { get; set; }

        public override void InitializeProperties()
        {
            _commandHigh = 3;
            _commandLow = 17;
            SendSize = 7;
            // GetProfileXDirectionXGainRev0 sends the same 3/17 code but expects 4 payload bytes
            // and 9 back; here 6 is 1 payload byte plus 5.
            ReceiveSize = 6;
            PayloadSize = 1;
            ArgumentSize = 2;

            returnValueConverter = new HexToUIntConverter();
        }
    }
}
