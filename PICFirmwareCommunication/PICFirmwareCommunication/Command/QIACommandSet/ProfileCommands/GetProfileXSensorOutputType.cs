using PICFirmwareCommunication.PayLoadConversion;
namespace PICFirmwareCommunication.Command.QIACommandSet.ProfileCommands
{
    /// <summary>
    /// This will retrieve the Sensor signal output type of profilenumber < x >
    /// </summary>
    internal class GetProfileXSensorOutputType : CommandBase, ISupportProfile
    {
        public byte Profile { get; set; }

        /// <summary>
        /// Same codes 3/2 as GetProfileXSensorModelNumber, but this class expects a 1-byte payload,
        /// so the reply is 6 bytes rather than 9.
        /// </summary>
        public override void InitializeProperties()
        {
            _commandHigh = 3;
            _commandLow = 2;
            SendSize = 6;
            ReceiveSize = 6;
            PayloadSize = 1;
            ArgumentSize = 1;

            returnValueConverter = new HexToUIntConverter();
        }
    }
}
