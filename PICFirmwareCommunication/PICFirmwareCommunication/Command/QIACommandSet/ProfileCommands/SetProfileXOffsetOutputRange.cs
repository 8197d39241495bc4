/*
 * Defines the 0x04/0x20 write for a profile. Seven bytes are sent, five plus one argument byte
 * plus one payload byte, and five bytes come back.
 */
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.ProfileCommands
{
    internal class SetProfileXOffsetOutputRange : CommandBase, ISupportProfile
    {
        public byte Profile { get; set; }

        public override void InitializeProperties()
        {
            _commandHigh = 0x04;
            _commandLow = 0x20;
            SendSize = 7;
            ReceiveSize = 5;
            PayloadSize = 1;
            ArgumentSize = 1;
        }
    }
}
