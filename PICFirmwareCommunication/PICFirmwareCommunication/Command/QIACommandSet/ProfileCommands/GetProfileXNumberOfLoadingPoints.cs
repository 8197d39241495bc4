/*
 * Sets up the loading point count read: command 3/23, taking Profile as its one argument and
 * expecting a 1-byte payload decoded by HexToUIntConverter.
 */
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.ProfileCommands
{
    /// <summary>
    /// This will retrieve profile < x > Number of Loading Points.
    /// </summary>
    internal class GetProfileXNumberOfLoadingPoints : CommandBase, ISupportProfile
    {
        public byte Profile { get; set; }

        public override void InitializeProperties()
        {
            _commandHigh = 3;
            _commandLow = 23;
            SendSize = 6;
            // 6 is the single payload byte plus 5.
            ReceiveSize = 6;
            PayloadSize = 1;
            ArgumentSize = 1;

            returnValueConverter = new HexToUIntConverter();
        }
    }
}
