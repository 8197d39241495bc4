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
        /// Codes 3/2 are also used by GetProfileXSensorOutputType. This class reads 4 bytes as
        /// ASCII, while that one reads 1 unsigned byte.
        /// </summary>
        public override void InitializeProperties()
        {
            _commandHigh = 3;
            _commandLow = 2;
            SendSize = 6;
            ReceiveSize = 9;
            PayloadSize = 4;
            ArgumentSize = 1;

            returnValueConverter = new HexToAsciiStringConverter();
        }
    }
}
