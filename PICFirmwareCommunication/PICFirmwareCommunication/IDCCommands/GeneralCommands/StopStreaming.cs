/*
 * Sends command 00 0C with PayloadValue 0, giving 00 06 00 0C 00 checksum. This is the same frame
 * SetSystemStreamState builds for payload 0.
 */
using PICFirmwareCommunication.Command;
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.IDCCommands.GeneralCommands
{
    internal class StopStreaming : CommandBase
    {
        public override void InitializeProperties()
        {
            //set the high and low command values.
            _commandHigh = 0x00;
            _commandLow = 0x0C;
            SendSize = 6;
            ReceiveSize = 5;
            PayloadSize = 1;
            PayloadValue = 0x00;
        }
    }
}
