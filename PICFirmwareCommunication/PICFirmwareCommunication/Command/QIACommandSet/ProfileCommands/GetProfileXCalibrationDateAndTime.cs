/*
 * Sets up command 03 06 with the Profile as its argument byte. HexToDateAndTimeConverter decodes a
 * 6-byte payload from an 11-byte reply.
 */
using PICFirmwareCommunication.Command;
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.ProfileCommands
{
    internal class GetProfileXCalibrationDateAndTime : CommandBase, ISupportProfile
    {
        public override void InitializeProperties()
        {
            //set the high and low command values.
            _commandHigh = 0x03;
            _commandLow = 0x06;
            SendSize = 6;
            ReceiveSize = 11;
            PayloadSize = 6;
            ArgumentSize = 1;
            returnValueConverter = new HexToDateAndTimeConverter();
        }

        public byte Profile { get; set; }
    }
}
