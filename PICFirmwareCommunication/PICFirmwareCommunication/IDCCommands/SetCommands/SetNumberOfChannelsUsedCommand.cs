/*
 * Defines a write request with command bytes 0x02/0x04 that has no arguments and one payload byte
 * in a six-byte frame, expecting a five-byte reply.
 */
using PICFirmwareCommunication.Command;
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.IDCCommands.SetCommands
{
    class SetNumberOfChannelsUsedCommand : CommandBase
    {
        public override void InitializeProperties()
        {
            _commandHigh = 0x02;
            _commandLow = 0x04;
            SendSize = 0x06;
            ReceiveSize = 0x05;
            PayloadSize = 1;
            // With zero arguments, the payload immediately follows the command bytes.
            ArgumentSize = 0;
            returnValueConverter = new NullConverter();
        }
    }
}
