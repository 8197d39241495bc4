/*
 * Defines a read request with command bytes 0x03/0x11 that takes a profile and a direction and
 * expects a four-byte payload, read with HexToFloatConverter.
 */
using PICFirmwareCommunication.Command;
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.IDCCommands.GetCommands
{
    class GetProfileXDirectionXGainCommand : CommandBase, ISupportProfile, ISupportDirection
    {
        public byte Profile { get; set; }

        public byte Direction { get; set; }

        public override void InitializeProperties()
        {
            _commandHigh = 0x03;
            _commandLow = 0x11;
            SendSize = 0x07;
            ReceiveSize = 0x09;
            PayloadSize = 4;
            // Two argument bytes hold the profile and the direction.
            ArgumentSize = 2;
            returnValueConverter = new HexToFloatConverter();
        }
    }
}
