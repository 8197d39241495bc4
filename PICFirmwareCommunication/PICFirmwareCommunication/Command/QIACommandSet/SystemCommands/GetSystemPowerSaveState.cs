/*
 * Sets up command 00 03 as the five-byte frame 00 05 00 03 checksum. Its one-byte payload is only
 * used for decoding, by HexToUIntConverter.
 */
using PICFirmwareCommunication.Command;
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.SystemCommands
{
    internal class GetSystemPowerSaveState : CommandBase
    {
        public override void InitializeProperties()
        {
            //set the high and low command values.
            _commandHigh = 0x00;
            _commandLow = 0x03;
            SendSize = 5;
            ReceiveSize = 6;
            PayloadSize = 1;
            ArgumentSize = 0;
            returnValueConverter = new HexToUIntConverter();
        }
    }
}
