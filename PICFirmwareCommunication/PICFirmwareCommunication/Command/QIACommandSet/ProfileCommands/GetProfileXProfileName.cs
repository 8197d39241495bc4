/*
 * Sets up the profile name read: command 3/8, with Profile as one argument, and the reply holds a
 * single payload byte decoded by HexToIntegerConverter.
 */
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.ProfileCommands
{
    /// <summary>
    /// This will retrieve profile < x > profile name per QIA v1.3.005
    /// </summary>
    internal class GetProfileXProfileName : CommandBase, ISupportProfile
    {
        public byte Profile { get; set; }

        public override void InitializeProperties()
        {
            _commandHigh = 3;
            _commandLow = 8;
            SendSize = 6;
            // One payload byte plus 5 gives 6.
            ReceiveSize = 6;
            PayloadSize = 1;
            ArgumentSize = 1;

            returnValueConverter = new HexToIntegerConverter();
        }
    }
}
