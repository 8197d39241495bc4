/*
 * Sets up a profile number read: command 3/7, with Profile as the argument and a 1-byte reply
 * decoded by HexToIntegerConverter; SetProfileXNumber writes code 4/7.
 */
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.ProfileCommands
{
    /// <summary>
    /// This will retrieve the Profile number.
    /// </summary>
    internal class GetProfileXNumber : CommandBase, ISupportProfile
    {
        public byte Profile { get; set; }

        public override void InitializeProperties()
        {
            _commandHigh = 3;
            _commandLow = 7;
            SendSize = 6;
            // One payload byte plus 5 gives 6.
            ReceiveSize = 6;
            PayloadSize = 1;
            ArgumentSize = 1;

            returnValueConverter = new HexToIntegerConverter();
        }
    }
}
