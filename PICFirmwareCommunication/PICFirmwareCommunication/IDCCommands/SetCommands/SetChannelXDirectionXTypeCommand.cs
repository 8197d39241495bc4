/*
 * Defines a write request with command bytes 0x02/0x17 that takes a profile and a direction plus a
 * one-byte payload, expecting a five-byte reply with no value.
 */
using PICFirmwareCommunication.Command;
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.IDCCommands.SetCommands
{
    class SetChannelXDirectionXTypeCommand : CommandBase, ISupportProfile, ISupportDirection
    {
        public byte Profile { get; set; }

        public byte Direction { get; set; }

        public override void InitializeProperties()
        {
            _commandHigh = 0x02;
            _commandLow = 0x17;
            // Eight bytes is five plus two argument bytes plus one payload byte.
            SendSize = 0x08;
            ReceiveSize = 0x05;
            PayloadSize = 1;
            ArgumentSize = 2;
            returnValueConverter = new NullConverter();
        }
    }
}
