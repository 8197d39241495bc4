/*
 * Defines a write request with command bytes 0x02/0x13 that declares one argument byte and a
 * four-byte payload in a ten-byte frame, expecting a six-byte reply.
 */
using PICFirmwareCommunication.Command;
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.IDCCommands.SetCommands
{
    class SetSensorBridgeResistanceCommand : CommandBase
    {
        public override void InitializeProperties()
        {
            _commandHigh = 0x02;
            _commandLow = 0x13;
            SendSize = 0x0A;
            ReceiveSize = 0x06;
            PayloadSize = 4;
            ArgumentSize = 1;
            returnValueConverter = new NullConverter();
        }
    }
}
