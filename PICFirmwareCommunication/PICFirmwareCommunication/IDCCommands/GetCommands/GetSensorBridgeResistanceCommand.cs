using PICFirmwareCommunication.Command;
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.IDCCommands.GetCommands
{
    /// <summary>
    /// SendSize is 6 with no arguments declared, so frame byte 4 is left at zero.
    /// </summary>
    internal class GetSensorBridgeResistanceCommand : CommandBase
    {
        public override void InitializeProperties()
        {
            //set the high and low command values.
            _commandHigh = 0x01;
            _commandLow = 0x13;
            SendSize = 6;
            ReceiveSize = 10;
            PayloadSize = 4;
            returnValueConverter = new HexToIntegerConverter();
        }
    }
}
