/*
 * Builds the set request for a sensor item number. It is keyed by profile and carries a 10-byte
 * payload.
 */
using PICFirmwareCommunication.Command;
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.IDCCommands.SetCommands
{
    /// <summary>
    /// The payload is 10 bytes. A string value fills one byte per character, right-aligned.
    /// </summary>
    class SetChannelXSensorItemNumberCommand : CommandBase, ISupportProfile
    {
        public byte Profile { get; set; }

        public override void InitializeProperties()
        {
            _commandHigh = 0x02;
            _commandLow = 0x0D;
            // 0x10 is 16 = 5 framing bytes + 1 argument byte + 10 payload bytes.
            SendSize = 0x10;
            ReceiveSize = 0x06;
            PayloadSize = 10;
            ArgumentSize = 1;
            returnValueConverter = new NullConverter();
        }

        public override byte[] ToByteArray()
        {
            // Argument byte 0 is filled just before base serialization, so the frame reflects the
            // current Profile.
            _arguementData[0] = Profile;
            return base.ToByteArray();
        }
    }
}
