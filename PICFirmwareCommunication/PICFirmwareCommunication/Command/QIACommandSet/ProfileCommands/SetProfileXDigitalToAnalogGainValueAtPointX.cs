namespace PICFirmwareCommunication.Command.QIACommandSet.ProfileCommands
{
    /// <summary>
    /// This will set the Digital to Analog Gain at different set point of profile < x >
    /// </summary>
    internal class SetProfileXDigitalToAnalogGainValueAtPointX : CommandBase, ISupportProfile, ISupportPoint
    {
        public byte Profile { get; set; }
        public byte Point { get; set; }

        /// <summary>
        /// Profile and point are followed by a 4-byte gain (11 bytes). This mirrors
        /// GetProfileXDigitalToAnalogGainValueAtPointX at high code 3.
        /// </summary>
        public override void InitializeProperties()
        {
            _commandHigh = 4;
            _commandLow = 28;
            SendSize = 11;
            ReceiveSize = 5;
            PayloadSize = 4;
            ArgumentSize = 2;

        }
    }
}
