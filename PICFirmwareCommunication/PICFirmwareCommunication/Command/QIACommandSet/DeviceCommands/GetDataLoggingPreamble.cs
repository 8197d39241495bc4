/*
 * Requests the 0x01/0x3B preamble for one log. LogIndex is sent as the single argument byte, and
 * the 233-byte payload comes back unconverted through RawBytes.
 */
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.DeviceCommands
{
    internal class GetDataLoggingPreamble : CommandBase
    {
        public byte LogIndex { get; set; }
        public override void InitializeProperties()
        {
            _commandHigh = 0x01;
            _commandLow = 0x3B;
            SendSize = 6;
            ReceiveSize = 238; //233 + 5
            ArgumentSize = 1;
            PayloadSize = 233;
            returnValueConverter = new PICFirmwareCommunication.PayLoadConversion.RawBytes();
        }

        public override byte[] ToByteArray()
        {
            // This byte is filled on every call, so a LogIndex changed after construction is still
            // in the argument buffer before base.ToByteArray runs.
            _arguementData[0] = LogIndex;
            return base.ToByteArray();
        }
    }
}
