/*
 * Sets up command 03 24, whose reply is decoded by HexToUIntConverter over 4 payload bytes.
 */
using PICFirmwareCommunication.Command;
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.ProfileCommands
{
    internal class GetProfileXAlarmXThreshold : CommandBase, ISupportProfile
    {
        public override void InitializeProperties()
        {
            //set the high and low command values.
            _commandHigh = 0x03;
            _commandLow = 0x24;
            // SendSize 8 is 5 plus three argument bytes. Only byte 0 is filled automatically
            // (Profile), so bytes 1 and 2 come from SetCustomArguementData.
            SendSize = 8;
            ReceiveSize = 9;
            PayloadSize = 4;
            ArgumentSize = 3;
            returnValueConverter = new HexToUIntConverter();
        }

        public byte Profile { get; set; }
    }
}
