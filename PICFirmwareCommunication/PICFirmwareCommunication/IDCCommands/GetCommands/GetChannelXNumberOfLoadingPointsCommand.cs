/*
 * Defines a read request with command bytes 0x01/0x1F that takes a profile and expects a one-byte
 * payload, read with HexToIntegerConverter.
 */
using PICFirmwareCommunication.Command;
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.IDCCommands.GetCommands
{
    class GetChannelXNumberOfLoadingPointsCommand : CommandBase, ISupportProfile
    {
        public byte Profile { get; set; }

        public override void InitializeProperties()
        {
            _commandHigh = 0x01;
            _commandLow = 0x1F;
            SendSize = 0x06;
            ReceiveSize = 0x06;
            PayloadSize = 1;
            // One argument byte leaves room for the profile value only.
            ArgumentSize = 1;
            returnValueConverter = new HexToIntegerConverter();
        }
    }
}
