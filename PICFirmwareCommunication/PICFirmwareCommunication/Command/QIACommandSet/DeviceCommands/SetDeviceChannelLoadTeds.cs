using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.DeviceCommands
{
    /// <summary>
    /// Defines the 0x02/0x47 command, which sends one argument byte for Channel through
    /// ISupportChannel. Unlike the 5-byte replies of the other setters here, its 6-byte reply
    /// carries one payload byte for HexToIntegerConverter.
    /// </summary>
    internal class SetDeviceChannelLoadTeds : CommandBase,ISupportChannel
    {
        public int Channel { get; set; }

        public override void InitializeProperties()
        {
            _commandHigh = 0x02;
            _commandLow = 0x47;
            SendSize = 6;             
            ReceiveSize = 6;
            PayloadSize = 1;
            ArgumentSize = 1;
            returnValueConverter = new PICFirmwareCommunication.PayLoadConversion.HexToIntegerConverter();
        }
    }
}
