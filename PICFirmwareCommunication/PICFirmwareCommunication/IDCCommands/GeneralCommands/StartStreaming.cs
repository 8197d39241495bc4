/*
 * Sends command 00 0C with the int PayloadValue 1, which encodes to 01, giving 00 06 00 0C 01
 * checksum.
 */
using PICFirmwareCommunication.Command;

namespace PICFirmwareCommunication.IDCCommands.GeneralCommands
{
    internal class StartStreaming : CommandBase
    {
        public override void InitializeProperties()
        {
            //set the high and low command values.
            _commandHigh = 0x00;
            _commandLow = 0x0C;
            SendSize = 6;
            ReceiveSize = 5;
            PayloadSize = 1;
            PayloadValue = 0x01;
        }
    }
}
