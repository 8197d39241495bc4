/*
 * Sets up command 03 1D with the Profile as its single argument byte in a six-byte frame.
 */
using PICFirmwareCommunication.Command;
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.ProfileCommands
{
    internal class GetProfileDACOutputRange : CommandBase, ISupportProfile
    {
        public override void InitializeProperties()
        {
            //set the high and low command values.
            _commandHigh = 0x03;
            _commandLow = 0x1D;
            SendSize = 6;
            // Shares 03 1D with GetProfileXDACOutputRange but uses ReceiveSize 9 and PayloadSize 4
            // instead of 6 and 1.
            ReceiveSize = 9;
            PayloadSize = 4;
            ArgumentSize = 1;
            returnValueConverter = new HexToUIntConverter();
        }

        public byte Profile { get; set; }
    }
}
