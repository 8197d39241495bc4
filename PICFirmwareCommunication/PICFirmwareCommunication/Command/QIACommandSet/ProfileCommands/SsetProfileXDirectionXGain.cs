/*
 * Defines the 0x04/0x11 write. Nine bytes are sent: five, plus two argument bytes, plus a 2-byte
 * payload. Profile and Direction are exposed through ISupportProfile and ISupportDirection.
 */
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.ProfileCommands
{
    internal class SsetProfileXDirectionXGain : CommandBase, ISupportProfile,ISupportDirection
    {
        public byte Direction { get; set; }

        public byte Profile { get; set; }

        public override void InitializeProperties()
        {
            _commandHigh = 0x04;
            _commandLow = 0x11;
            SendSize = 9;
            ReceiveSize = 5;
            PayloadSize = 2;
            ArgumentSize = 2;
        }
    }
}
