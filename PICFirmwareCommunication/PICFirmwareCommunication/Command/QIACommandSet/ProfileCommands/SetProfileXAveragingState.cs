namespace PICFirmwareCommunication.Command.QIACommandSet.ProfileCommands
{
    /// <summary>
    /// This will set the averaging state of profile < x >
    /// </summary>
    internal class SetProfileXAveragingState : CommandBase, ISupportProfile
    {
        public byte Profile { get; set; }

        /// <summary>
        /// One profile byte and a one-byte state give a 7-byte frame. Low code 38 sits next to the
        /// averaging weight at 39.
        /// </summary>
        public override void InitializeProperties()
        {
            _commandHigh = 4;
            _commandLow = 38;
            SendSize = 7;
            ReceiveSize = 5;
            PayloadSize = 1;
            ArgumentSize = 1;
        }
    }
}
