using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.DeviceCommands
{
    /// <summary>
    /// Defines the 0x02/0x0A write. Seven bytes are sent: five, plus the Channel argument byte,
    /// plus one payload byte. A 5-byte reply is expected.
    /// </summary>
    internal class SetDeviceChannelSelectedProfile : CommandBase
    {
        public byte Channel
        { get; set; }
        public override void InitializeProperties()
        {
            _commandHigh = 0x02;
            _commandLow = 0x0A;
            SendSize = 7;
            ReceiveSize = 5;
            PayloadSize = 1;
            ArgumentSize = 1;
        }

        public override byte[] ToByteArray()
        {
            // Channel is written on every call, but this class does not set the payload byte.
            _arguementData[0] = Channel;
            return base.ToByteArray();
        }
    }
}
