using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.ProfileCommands
{
    /// <summary>
    /// This will retrieve profile < x > Sensor Model Number
    /// </summary>
    internal class GetProfileXSensorModelNumber : CommandBase, ISupportProfile
    {
        public byte Profile { get; set; }

        /// <summary>
        /// Codes 3/3, between the output type (3/2) and the item number (3/4). The 4 bytes are read
        /// as ASCII.
        /// </summary>
        public override void InitializeProperties()
        {
            _commandHigh = 3;
            _commandLow = 3;
            SendSize = 6;
            ReceiveSize = 9;
            PayloadSize = 4;
            ArgumentSize = 1;

            returnValueConverter = new HexToAsciiStringConverter();
        }
    }
}
