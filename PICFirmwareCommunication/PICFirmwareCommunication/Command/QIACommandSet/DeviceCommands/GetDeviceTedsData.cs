/*
 * Reads one 32-byte page with opcode 0x01/0x1E. PageNumber is the single argument byte, and the
 * reply payload is returned through RawBytes.
 */
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.DeviceCommands
{
    internal class GetDeviceTedsData : CommandBase
    {
        public byte PageNumber { get; set; }
        public override void InitializeProperties()
        {
            _commandHigh = 0x01;
            _commandLow = 0x1E;
            SendSize = 6;
            ReceiveSize = 37;
            PayloadSize = 32;
            ArgumentSize = 1;
            returnValueConverter = new PICFirmwareCommunication.PayLoadConversion.RawBytes();
        }

        public override byte[] ToByteArray()
        {
            // PageNumber is copied on every call, so a page chosen after construction is in place
            // before base.ToByteArray runs.
            _arguementData[0] = PageNumber;
            return base.ToByteArray();
        }
    }
}
