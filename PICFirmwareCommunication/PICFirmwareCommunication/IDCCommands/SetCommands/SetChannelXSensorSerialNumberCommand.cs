/*
 * Builds the set request for a sensor serial number. It is keyed by profile and carries a 4-byte
 * payload.
 */
using PICFirmwareCommunication.Command;
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.IDCCommands.SetCommands
{
    /// <summary>
    /// Argument byte 0 is the profile. The value goes in the 4-byte payload.
    /// </summary>
    class SetChannelXSensorSerialNumberCommand : CommandBase, ISupportProfile
    {
        public byte Profile { get; set; }

        public override void InitializeProperties()
        {
            _commandHigh = 0x02;
            _commandLow = 0x09;
            // 0x0A is 10 = 5 framing + 1 argument + 4 payload bytes. The expected reply is 5
            // bytes, one shorter than the channel number, item number and sensor type sets.
            SendSize = 0x0A;
            ReceiveSize = 0x05;
            PayloadSize = 4;
            ArgumentSize = 1;
            returnValueConverter = new NullConverter();
        }

        public override byte[] ToByteArray()
        {
            _arguementData[0] = Profile;
            return base.ToByteArray();
        }
    }
}
