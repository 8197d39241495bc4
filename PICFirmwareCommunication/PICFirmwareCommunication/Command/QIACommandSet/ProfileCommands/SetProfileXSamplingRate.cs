/*
 * Defines the 0x04/0x1E write for a profile. Seven bytes are sent, five plus one argument byte
 * plus one payload byte, and five bytes come back.
 */
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.ProfileCommands
{
    internal class SetProfileXSamplingRate : CommandBase, ISupportProfile
    {
        public byte Profile { get; set; }

        public override void InitializeProperties()
        {
            _commandHigh = 0x04;
            _commandLow = 0x1E;
            SendSize = 7;
            ReceiveSize = 5;
            PayloadSize = 1;
            ArgumentSize = 1;
        }

        public override byte[] ToByteArray()
        {
            // Unlike the other ISupportProfile setters in ProfileCommands, this class writes
            // Profile into argument byte 0 itself; the payload byte is not set here.
            _arguementData[0] = Profile;
            return base.ToByteArray();
        }
    }
}
