/*
 * Sends command 00 0D with one payload byte from SetPayloadValue, or 00 if never set, as 00 06 00
 * 0D value checksum.
 */
using PICFirmwareCommunication.Command;
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.SystemCommands
{
    internal class SetSystemPowerSaveState : CommandBase
    {
        public override void InitializeProperties()
        {
            //set the high and low command values.
            _commandHigh = 0x00;
            _commandLow = 0x0D;
            SendSize = 6;
            ReceiveSize = 5;
            PayloadSize = 1;
            ArgumentSize = 0;
        }
    }
}
