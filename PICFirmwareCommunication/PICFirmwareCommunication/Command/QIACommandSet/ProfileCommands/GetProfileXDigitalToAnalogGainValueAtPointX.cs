using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.ProfileCommands
{
    /// <summary>
    /// This will retrieve Digital to Analog Gain at different set points of profile < x >
    /// </summary>
    internal class GetProfileXDigitalToAnalogGainValueAtPointX : CommandBase, ISupportProfile, ISupportPoint
    {
        public byte Profile { get; set; }
        public byte Point { get; set; }

        /// <summary>
        /// Low code 28 pairs with SetProfileXDigitalToAnalogGainValueAtPointX. SendSize is 7
        /// because the 5 base bytes are followed by two arguments, profile and point. The 9-byte
        /// reply holds a 4-byte unsigned value.
        /// </summary>
        public override void InitializeProperties()
        {
            _commandHigh = 3;
            _commandLow = 28;
            SendSize = 7;
            ReceiveSize = 9;
            PayloadSize = 4;
            ArgumentSize = 2;

            returnValueConverter = new HexToUIntConverter();
        }
    }
}
