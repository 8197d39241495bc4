namespace PICFirmwareCommunication.Command.QIACommandSet.ProfileCommands
{
    /// <summary>
    /// This will set the profile < x > current input
    /// </summary>
    internal class SetProfileXCurrentInput : CommandBase, ISupportProfile
    {
        public byte Profile { get; set; }

        /// <summary>
        /// Low code 37 writes one payload byte for the profile (5 + 1 + 1 = 7). The reply has no
        /// payload.
        /// </summary>
        public override void InitializeProperties()
        {
            _commandHigh = 4;
            _commandLow = 37;
            SendSize = 7;
            ReceiveSize = 5;
            PayloadSize = 1;
            ArgumentSize = 1;
        }
    }
}
