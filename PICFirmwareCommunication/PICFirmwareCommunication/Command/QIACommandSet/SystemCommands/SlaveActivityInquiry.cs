/*
 * Sets up command 00 01 as the five-byte frame 00 05 00 01 checksum, with no arguments or payload.
 */
using PICFirmwareCommunication.Command;
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.SystemCommands
{
    internal class SlaveActivityInquiry : CommandBase
    {
        public override void InitializeProperties()
        {
            //set the high and low command values.
            _commandHigh = 0x00;
            _commandLow = 0x01;
            SendSize = 5;
            ReceiveSize = 5;
            PayloadSize = 0;
            ArgumentSize = 0;
            // Created after the command bytes are assigned, so the converter receives 00 01 rather
            // than zeros.
            returnValueConverter = new SetCommandSuccessConverter((byte)_commandHigh, (byte)_commandLow);
        }
    }
}
