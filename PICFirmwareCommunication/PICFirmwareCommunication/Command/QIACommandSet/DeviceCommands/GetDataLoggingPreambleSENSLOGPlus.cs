/*
 * Sends the same 0x01/0x3B preamble request as GetDataLoggingPreamble, with LogIndex as the one
 * argument byte. The only difference is that the reply is sized for a 244-byte payload instead of
 * 233.
 */
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.DeviceCommands
{
    internal class GetDataLoggingPreambleSENSLOGPlus : CommandBase
    {
        public byte LogIndex { get; set; }
        public override void InitializeProperties()
        {
            _commandHigh = 0x01;
            _commandLow = 0x3B;
            SendSize = 6;
            ReceiveSize = 249; //SENSLOG Plus 244 + 5
            ArgumentSize = 1;
            PayloadSize = 244;
            returnValueConverter = new PICFirmwareCommunication.PayLoadConversion.RawBytes();
        }

        public override byte[] ToByteArray()
        {
            // This byte is set on each call, just before base.ToByteArray runs, so the current
            // LogIndex is the one sent.
            _arguementData[0] = LogIndex;
            return base.ToByteArray();
        }
    }
}
