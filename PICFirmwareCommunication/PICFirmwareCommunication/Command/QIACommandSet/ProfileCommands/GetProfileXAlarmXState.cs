/*
 * Sets up command 03 22 in a seven-byte frame.
 */
using PICFirmwareCommunication.Command;
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.ProfileCommands
{
    internal class GetProfileXAlarmXState : CommandBase, ISupportProfile
    {
        public override void InitializeProperties()
        {
            //set the high and low command values.
            _commandHigh = 0x03;
            _commandLow = 0x22;
            SendSize = 7;
            ReceiveSize = 6;
            PayloadSize = 1;
            // Argument byte 0 is the Profile. Byte 1 stays zero unless given through
            // SetCustomArguementData.
            ArgumentSize = 2;
            returnValueConverter = new HexToIntegerConverter();
        }

        public byte Profile { get; set; }
    }
}
