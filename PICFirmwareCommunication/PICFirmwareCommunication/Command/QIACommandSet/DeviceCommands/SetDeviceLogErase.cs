/*
 * Sends opcode 0x02/0x44 with LogIndex as the one argument byte and no payload. It expects a
 * 5-byte reply and uses NullConverter as the return converter.
 */
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.DeviceCommands
{
    internal class SetDeviceLogErase : CommandBase
    {
        public byte LogIndex { get; set; }
        public override void InitializeProperties()
        {
            _commandHigh = 0x02;
            _commandLow = 0x44;
            SendSize = 6;
            ReceiveSize = 5;
            ArgumentSize = 1;
            PayloadSize = 0;
            returnValueConverter = new PICFirmwareCommunication.PayLoadConversion.NullConverter();
        }

        public override byte[] ToByteArray()
        {
            // This byte is set on each call, just before base.ToByteArray runs, so the LogIndex
            // current at send time is used.
            _arguementData[0] = LogIndex;
            return base.ToByteArray();
        }
    }
}
