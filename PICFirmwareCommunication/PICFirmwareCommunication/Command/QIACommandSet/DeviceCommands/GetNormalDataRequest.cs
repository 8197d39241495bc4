/*
 * Defines the 0x00/0x05 request, which has one argument byte. Profile is exposed through
 * ISupportProfile, and a 9-byte reply carries four payload bytes for HexToUIntConverter.
 */
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.DeviceCommands
{
    internal class GetNormalDataRequest : CommandBase, ISupportProfile
    {
        public byte Profile { get; set; }
        public override void InitializeProperties()
        {
            _commandHigh = 0x00;
            _commandLow = 0x05;
            SendSize = 6;
            ReceiveSize = 9;
            PayloadSize = 4;
            ArgumentSize = 1;
            returnValueConverter = new PICFirmwareCommunication.PayLoadConversion.HexToUIntConverter();
        }
    }
}
