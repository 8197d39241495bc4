/*
 * Sets up command 03 1D as a six-byte frame carrying only the Profile, with a one-byte payload
 * decoded by HexToIntegerConverter.
 */
using PICFirmwareCommunication.Command;
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.ProfileCommands
{
    internal class GetProfileXDACOutputRange : CommandBase, ISupportProfile
    {
        public override void InitializeProperties()
        {
            //set the high and low command values.
            _commandHigh = 0x03;
            _commandLow = 0x1D;
            SendSize = 6;
            ReceiveSize = 6;
            PayloadSize = 1;
            ArgumentSize = 1;
            returnValueConverter = new HexToIntegerConverter();
        }

        public byte Profile { get; set; }
    }
}
