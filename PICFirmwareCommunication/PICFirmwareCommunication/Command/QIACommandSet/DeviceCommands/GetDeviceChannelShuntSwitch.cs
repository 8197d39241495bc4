/*
 * Defines the 0x01/0x0B read for one channel: six bytes go out and six come back, with one payload
 * byte for HexToIntegerConverter. Channel is exposed through ISupportChannel, not written here.
 */
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.DeviceCommands
{
    internal class GetDeviceChannelShuntSwitch : CommandBase, ISupportChannel
    {
        public int Channel { get; set; }
        public override void InitializeProperties()
        {
            _commandHigh = 0x01;
            _commandLow = 0x0B;
            SendSize = 6;
            ReceiveSize = 6;
            PayloadSize = 1;
            ArgumentSize = 1;
            returnValueConverter = new PICFirmwareCommunication.PayLoadConversion.HexToIntegerConverter();
        }
    }
}
