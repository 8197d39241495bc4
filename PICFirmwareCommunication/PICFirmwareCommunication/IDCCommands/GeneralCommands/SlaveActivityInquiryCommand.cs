/*
 * Sends command 00 01 as 00 05 00 01 checksum. Unlike SlaveActivityInquiry, it keeps the
 * NullConverter default.
 */
using PICFirmwareCommunication.Command;
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.IDCCommands.GeneralCommands
{
    internal class SlaveActivityInquiryCommand : CommandBase
    {
        public override void InitializeProperties()
        {
            //set the high and low command values.
            _commandHigh = 0x00;
            _commandLow = 0x01;
            SendSize = 5;
            ReceiveSize = 5;
            PayloadSize = 0;
        }
    }
}
