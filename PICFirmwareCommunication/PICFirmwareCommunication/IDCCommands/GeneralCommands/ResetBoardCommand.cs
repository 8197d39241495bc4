/*
 * Sends command 00 02 as 00 05 00 02 checksum, with no arguments or payload and the NullConverter
 * default.
 */
using PICFirmwareCommunication.Command;
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.IDCCommands.GeneralCommands
{
    internal class ResetBoardCommand : CommandBase
    {
        public override void InitializeProperties()
        {
            //set the high and low command values.
            _commandHigh = 0x00;
            _commandLow = 0x02;
            SendSize = 5;
            ReceiveSize = 5;
            PayloadSize = 0;
        }
    }
}
