/*
 * Sets up command 00 06 as 00 06 00 06, the Channel byte, then the checksum. The 4-byte payload is
 * not sent.
 */
using PICFirmwareCommunication.Command;
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.ProfileCommands
{
    internal class GetEncoderReading : CommandBase, ISupportChannel
    {
        public override void InitializeProperties()
        {
            //set the high and low command values.
            _commandHigh = 0x00;
            _commandLow = 0x06;
            SendSize = 6;
            // ReceiveSize 9 is PayloadSize 4 plus 5, and RawBytes converts the reply.
            ReceiveSize = 9;
            PayloadSize = 4;
            ArgumentSize = 1;
            returnValueConverter = new RawBytes();
        }

        public int Channel { get; set; }
    }
}
