/*
 * Defines the 0x01/0x18 read for one channel: one argument byte goes out, and a 9-byte reply
 * carries four payload bytes for HexToUIntConverter. Channel is exposed through ISupportChannel,
 * not written here.
 */
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.DeviceCommands
{
    internal class GetDeviceChannelExcitationCurrent : CommandBase, ISupportChannel
    {
        public int Channel { get; set; }

        public override void InitializeProperties()
        {
            _commandHigh = 0x01;
            _commandLow = 0x18;
            SendSize = 6;
            ReceiveSize = 9;
            PayloadSize = 4;
            ArgumentSize = 1;
            returnValueConverter = new PICFirmwareCommunication.PayLoadConversion.HexToUIntConverter();
        }
    }
}
