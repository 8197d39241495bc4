/*
 * Sets up command 03 19, decoded by HexToUIntConverter over 4 payload bytes.
 */
using PICFirmwareCommunication.Command;
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.ProfileCommands
{
    internal class GetProfileXAnalogToDigitalCalibrationValueAtPointX : CommandBase, ISupportProfile, ISupportPoint
    {
        public override void InitializeProperties()
        {
            //set the high and low command values.
            _commandHigh = 0x03;
            _commandLow = 0x19;
            // The seven-byte frame carries Profile in argument byte 0 and Point in byte 1, both
            // written by the base class.
            SendSize = 7;
            ReceiveSize = 9;
            PayloadSize = 4;
            ArgumentSize = 2;
            returnValueConverter = new HexToUIntConverter();
        }

        public byte Profile { get; set; }

        public byte Point { get; set; }
    }
}
