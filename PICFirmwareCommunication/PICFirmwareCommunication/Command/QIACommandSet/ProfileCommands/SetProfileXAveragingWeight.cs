namespace PICFirmwareCommunication.Command.QIACommandSet.ProfileCommands
{
    /// <summary>
    /// This will set the averaging weight of profile < x >
    /// </summary>
    internal class SetProfileXAveragingWeight : CommandBase,ISupportProfile
    {
        public byte Profile { get; set; }

        /// <summary>
        /// The weight is a single payload byte following the profile, so the frame is 5 + 1 + 1 = 7
        /// bytes.
        /// </summary>
        public override void InitializeProperties()
        {
            _commandHigh = 4;
            _commandLow = 39;
            SendSize = 7;
            ReceiveSize = 5;
            PayloadSize = 1;
            ArgumentSize = 1;
        }
    }
}
