/*
 * Sets up command 03 23 in a seven-byte frame carrying two argument bytes and no payload byte.
 */
using PICFirmwareCommunication.Command;
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.ProfileCommands
{
    internal class GetProfileXAlarmXLimit : CommandBase, ISupportProfile
    {
        public override void InitializeProperties()
        {
            //set the high and low command values.
            _commandHigh = 0x03;
            _commandLow = 0x23;
            SendSize = 7;
            ReceiveSize = 6;
            PayloadSize = 1;
            // Byte 0 is the Profile. Byte 1 stays zero unless set through SetCustomArguementData.
            ArgumentSize = 2;
            returnValueConverter = new HexToIntegerConverter();
        }

        public byte Profile { get; set; }
    }
}
