/*
 * Sets up command 01 08 as a five-byte frame with no arguments. These are the same command bytes
 * as GetEEPROMAddressCommandQIA128, which instead sends three arguments.
 */
using PICFirmwareCommunication.Command;
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.IDCCommands.GetCommands
{
    internal class GetSamplingRateCommand : CommandBase
    {
        public override void InitializeProperties()
        {
            //set the high and low command values.
            _commandHigh = 0x01;
            _commandLow = 0x08;
            SendSize = 5;
            ReceiveSize = 6;
            PayloadSize = 1;
            ArgumentSize = 0;
            returnValueConverter = new HexToIntegerConverter();
        }
    }
}
