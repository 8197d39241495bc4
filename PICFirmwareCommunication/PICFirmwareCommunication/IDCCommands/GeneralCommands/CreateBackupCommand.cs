/*
 * Sends command 00 08 as 00 05 00 08 checksum. ArgumentSize is never set, so the argument buffer
 * stays null and nothing writes to it.
 */
using PICFirmwareCommunication.Command;
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.IDCCommands.GeneralCommands
{
    internal class CreateBackupCommand : CommandBase
    {
        public override void InitializeProperties()
        {
            //set the high and low command values.
            _commandHigh = 0x00;
            _commandLow = 0x08;
            SendSize = 5;
            ReceiveSize = 5;
            PayloadSize = 0;
        }
    }
}
