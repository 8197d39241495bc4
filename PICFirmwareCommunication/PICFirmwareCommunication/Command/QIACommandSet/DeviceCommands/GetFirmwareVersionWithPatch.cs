/*
 * Uses the same 0x01/0x04 opcode as GetDeviceFirmwareVersion, but expects an 8-byte reply. Its
 * three payload bytes go to HexToFIrmwareVersionWithPatch.
 */
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.DeviceCommands
{
    internal class GetFirmwareVersionWithPatch : CommandBase
    {
        public override void InitializeProperties()
        {
            _commandHigh = 0x01;
            _commandLow = 0x04;
            SendSize = 5;
            ReceiveSize = 8;
            PayloadSize = 3;
            ArgumentSize = 0;
            returnValueConverter = new PICFirmwareCommunication.PayLoadConversion.HexToFIrmwareVersionWithPatch();
        }
    }
}
