/*
 * Defines the 0x01/0x04 read, which takes no arguments. A 7-byte reply carries two payload bytes
 * for HexToFirmwareVersion. GetFirmwareVersionWithPatch uses the same opcode but expects three
 * payload bytes.
 */
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.DeviceCommands
{
    internal class GetDeviceFirmwareVersion : CommandBase
    {
        public override void InitializeProperties()
        {
            _commandHigh = 0x01;
            _commandLow = 0x04;
            SendSize = 5;
            ReceiveSize = 7;
            PayloadSize = 2;
            ArgumentSize = 0;
            returnValueConverter = new PICFirmwareCommunication.PayLoadConversion.HexToFirmwareVersion();
        }
    }
}
