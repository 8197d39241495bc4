/*
 * Sets up command 03 2B as a six-byte frame carrying only the Profile. HexToUIntConverter decodes
 * a one-byte payload.
 */
using PICFirmwareCommunication.Command;
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.ProfileCommands
{
    internal class GetProfileXConversionUnit : CommandBase, ISupportProfile
    {
        public override void InitializeProperties()
        {
            //set the high and low command values.
            _commandHigh = 0x03;
            _commandLow = 0x2B;
            SendSize = 6;
            ReceiveSize = 6;
            PayloadSize = 1;
            ArgumentSize = 1;
            returnValueConverter = new HexToUIntConverter();
        }

        public byte Profile { get; set; }
    }
}
