/*
 * Defines the 0x02/0x1F command, which has no arguments and no payload. Five bytes go out and five
 * come back, with NullConverter as the return converter.
 */
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.DeviceCommands
{
    internal class SetAllTedsData : CommandBase
    {
        public override void InitializeProperties()
        {
            _commandHigh = 0x02;
            _commandLow = 0x1F;
            SendSize = 5;
            ReceiveSize = 5;
            PayloadSize = 0;
            ArgumentSize = 0;
            returnValueConverter = new PICFirmwareCommunication.PayLoadConversion.NullConverter();
        }
    }
}
