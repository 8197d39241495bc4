namespace PICFirmwareCommunication.Command.QIACommandSet.ProfileCommands
{
    /// <summary>
    /// This will set the Digital to analog offset value of profilenumber < x > 
    /// </summary>
    internal class SetProfileXDigitalToAnalogOffsetValue : CommandBase, ISupportProfile
    {
        public byte Profile { get; set; }

        /// <summary>
        /// There is no point argument, only the profile plus a 4-byte offset, so the frame is 5 + 1
        /// + 4 = 10 bytes.
        /// </summary>
        public override void InitializeProperties()
        {
            _commandHigh = 4;
            _commandLow = 27;
            SendSize = 10;
            ReceiveSize = 5;
            PayloadSize = 4;
            ArgumentSize = 1;

        }
    }
}
