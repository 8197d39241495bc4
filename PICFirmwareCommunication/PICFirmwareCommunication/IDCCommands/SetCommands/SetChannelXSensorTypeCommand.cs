/*
 * Builds the set request for a channel's sensor type, keyed by profile with a one-byte payload.
 */
using PICFirmwareCommunication.Command;
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.IDCCommands.SetCommands
{
    /// <summary>
    /// Argument byte 0 is the profile. The sensor type is a single payload byte.
    /// </summary>
    class SetChannelXSensorTypeCommand : CommandBase, ISupportProfile
    {
        public byte Profile { get; set; }

        public override void InitializeProperties()
        {
            _commandHigh = 0x02;
            _commandLow = 0x0A;
            // 7 = 5 framing + 1 argument + 1 payload. The sizes and reply length match the channel
            // number set; only command low byte 0x0A differs.
            SendSize = 0x07;
            ReceiveSize = 0x06;
            PayloadSize = 1;
            ArgumentSize = 1;
            returnValueConverter = new NullConverter();
        }

        public override byte[] ToByteArray()
        {
            // Copied on every serialization, so the Profile value at send time is the one framed.
            _arguementData[0] = Profile;
            return base.ToByteArray();
        }
    }
}
