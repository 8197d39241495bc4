/*
 * Defines the 0x01/0x1F read, which takes no arguments. Five bytes go out, and a 13-byte reply
 * carries an 8-byte payload returned through RawBytes.
 */
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.DeviceCommands
{
    internal class GetTEDSLaser : CommandBase
    {
        public override void InitializeProperties()
        {
            _commandHigh = 0x01;
            _commandLow = 0x1F;
            SendSize = 5;
            ReceiveSize = 13;
            PayloadSize = 8;
            ArgumentSize = 0;
            returnValueConverter = new PICFirmwareCommunication.PayLoadConversion.RawBytes();
        }
    }
}
