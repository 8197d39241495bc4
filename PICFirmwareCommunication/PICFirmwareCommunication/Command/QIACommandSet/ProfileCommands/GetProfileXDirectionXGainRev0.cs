/*
 * Sets up the Rev0 direction gain read: command 3/17, with Profile and Direction as arguments and
 * a 4-byte reply payload decoded by HexToUIntConverter.
 */
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.ProfileCommands
{
    /// <summary>
    /// This will retrieve profile < x > direction < x > gain per QIA rev 0
    /// </summary>
    internal class GetProfileXDirectionXGainRev0 : CommandBase, ISupportDirection, ISupportProfile
    {
        public byte Profile { get; set; }
        public byte Direction { get; set; }


        public override void InitializeProperties()
        {
            _commandHigh = 3;
            _commandLow = 17;
            SendSize = 7;
            // 9 is the 4-byte payload plus 5, where GetProfileXDirectionXGain expects 6 for the
            // same code.
            ReceiveSize = 9;
            PayloadSize = 4;
            ArgumentSize = 2;

            returnValueConverter = new HexToUIntConverter();
        }
    }
}
