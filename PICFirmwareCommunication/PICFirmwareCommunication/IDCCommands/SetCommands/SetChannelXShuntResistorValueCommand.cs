/*
 * Defines a write request with command bytes 0x02/0x1D that takes a profile and a four-byte
 * payload, expecting a six-byte reply with no converted value.
 */
using PICFirmwareCommunication.Command;
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.IDCCommands.SetCommands
{
    class SetChannelXShuntResistorValueCommand : CommandBase, ISupportProfile
    {
        public byte Profile { get; set; }

        public override void InitializeProperties()
        {
            _commandHigh = 0x02;
            _commandLow = 0x1D;
            // 0x0A is 10: five plus one argument byte plus four payload bytes.
            SendSize = 0x0A;
            ReceiveSize = 0x06;
            PayloadSize = 4;
            ArgumentSize = 1;
            returnValueConverter = new NullConverter();
        }
    }
}
