using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.ProfileCommands
{
    /// <summary>
    /// This will retrieve the Digital to Analog offset value of profilenumber < x >
    /// </summary>
    internal class GetProfileXDigitalToAnalogOffsetValue : CommandBase, ISupportProfile
    {
        public byte Profile { get; set; }

        /// <summary>
        /// Only the profile is sent here, with no point, so SendSize is 6 (5 + 1). The 4-byte
        /// payload makes the reply 5 + 4 = 9 bytes. Low code 27 matches the offset setter.
        /// </summary>
        public override void InitializeProperties()
        {
            _commandHigh = 3;
            _commandLow = 27;
            SendSize = 6;
            ReceiveSize = 9;
            PayloadSize = 4;
            ArgumentSize = 1;

            returnValueConverter = new HexToUIntConverter();
        }
    }
}
