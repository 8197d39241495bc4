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
        /// Codes 3/2, the Get of SetProfileXSensorOutputType (4/2). The 1-byte payload makes the
        /// reply 6 bytes.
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
