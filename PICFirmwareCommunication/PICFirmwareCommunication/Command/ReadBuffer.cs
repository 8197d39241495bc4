/*
 * Sets up a four-byte frame with no arguments or payload. ReceiveSize 1024 gives the largest read
 * size among these commands.
 */
using PICFirmwareCommunication.Command;

namespace PICFirmwareCommunication.Command
{
    internal class ReadBuffer : CommandBase, IZeroReturnAcceptable
    {
        public override void InitializeProperties()
        {
            //set the high and low command values.
            _commandHigh = 0x00;
            _commandLow = 0x00;
            SendSize = 4;
            ReceiveSize = 1024;
            PayloadSize = 0;
        }
    }
}
