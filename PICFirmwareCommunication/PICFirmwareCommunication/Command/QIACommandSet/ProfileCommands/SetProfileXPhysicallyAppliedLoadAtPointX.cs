/*
 * Defines the 0x04/0x18 write. Eleven bytes are sent: five, plus two argument bytes, plus a 4-byte
 * payload. Profile and Point are exposed through ISupportProfile and ISupportPoint.
 */
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.ProfileCommands
{
    internal class SetProfileXPhysicallyAppliedLoadAtPointX : CommandBase, ISupportProfile, ISupportPoint
    {
        public byte Profile { get; set; }

        public byte Point { get; set; }

        public override void InitializeProperties()
        {
            _commandHigh = 0x04;
            _commandLow = 0x18;
            SendSize = 11;
            ReceiveSize = 5;
            PayloadSize = 4;
            ArgumentSize = 2;
        }
    }
}
