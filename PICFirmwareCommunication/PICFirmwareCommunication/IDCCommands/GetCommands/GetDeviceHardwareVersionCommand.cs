/*
 * Sets up command 01 05 as a five-byte frame with no arguments. HexToUIntConverter decodes a
 * one-byte payload.
 */
using PICFirmwareCommunication.Command;
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.IDCCommands.GetCommands
{
    internal class GetDeviceHardwareVersionCommand : CommandBase
    {
        public override void InitializeProperties()
        {
            //set the high and low command values.
            _commandHigh = 0x01;
            _commandLow = 0x05;
            SendSize = 5;
            ReceiveSize = 6;
            PayloadSize = 1;
            returnValueConverter = new HexToUIntConverter();
        }
    }
}
