/*
 * Defines a write request with command bytes 0x02/0x18 that takes a profile and a direction plus a
 * four-byte payload, expecting a five-byte reply with no value.
 */
using PICFirmwareCommunication.Command;
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.IDCCommands.SetCommands
{
    class SetChannelXDirectionXOffsetCommand : CommandBase, ISupportProfile, ISupportDirection
    {
        public byte Profile { get; set; }

        public byte Direction { get; set; }

        public override void InitializeProperties()
        {
            _commandHigh = 0x02;
            _commandLow = 0x18;
            // 0x0B is 11: five plus two argument bytes plus four payload bytes.
            SendSize = 0x0B;
            ReceiveSize = 0x05;
            PayloadSize = 4;
            ArgumentSize = 2;
            returnValueConverter = new NullConverter();
        }
    }
}
