/*
 * Sends command 00 0C with one payload byte from SetPayloadValue. These are the same command bytes
 * StartStreaming and StopStreaming use.
 */
using PICFirmwareCommunication.Command;
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.SystemCommands
{
    internal class SetSystemStreamState : CommandBase
    {
        public override void InitializeProperties()
        {
            //set the high and low command values.
            _commandHigh = 0x00;
            _commandLow = 0x0C;
            SendSize = 6;
            ReceiveSize = 5;
            PayloadSize = 1;
            ArgumentSize = 0;
        }
    }
}
