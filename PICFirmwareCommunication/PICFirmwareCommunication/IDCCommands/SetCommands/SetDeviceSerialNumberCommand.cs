/*
 * Defines a write request with command bytes 0x02/0x00 that takes no profile or direction,
 * declaring four argument bytes, four payload bytes and a nine-byte frame.
 */
using PICFirmwareCommunication.Command;
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.IDCCommands.SetCommands
{
    class SetDeviceSerialNumberCommand : CommandBase
    {
        public override void InitializeProperties()
        {
            _commandHigh = 0x02;
            _commandLow = 0x00;
            SendSize = 0x09;
            ReceiveSize = 0x05;
            PayloadSize = 4;
            ArgumentSize = 4;
            returnValueConverter = new NullConverter();
        }
    }
}
