/*
 * Defines the 0x00/0x13 request: six bytes go out with one argument byte, and a 13-byte reply
 * carries an 8-byte payload for HexToADCAndEncoderConverter. Channel is exposed through
 * ISupportChannel and is not written by this class.
 */
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.DeviceCommands
{
    internal class GetADCAndEncoderReading : CommandBase,ISupportChannel
    {
        public int Channel { get; set; }

        public override void InitializeProperties()
        {
            _commandHigh = 0x00;
            _commandLow = 0x13;
            SendSize = 6;
            ReceiveSize = 13;
            PayloadSize = 8;
            ArgumentSize = 1;
            returnValueConverter = new ALDEVIA.PICFirmwareCommunication.PayLoadConversion.HexToADCAndEncoderConverter();
        }
    }
}
