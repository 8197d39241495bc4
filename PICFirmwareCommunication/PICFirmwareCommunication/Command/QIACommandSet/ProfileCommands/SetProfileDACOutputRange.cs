namespace PICFirmwareCommunication.Command.QIACommandSet.ProfileCommands
{
    /// <summary>
    /// This will set the profile < x > DAC output range
    /// </summary>
    internal class SetProfileDACOutputRange : CommandBase, ISupportProfile
    {
        public byte Profile { get; set; }

        /// <summary>
        /// Write commands use high code 4. The frame holds 5 base bytes, one profile argument and
        /// one payload byte (7). The reply of 5 bytes carries no payload.
        /// </summary>
        public override void InitializeProperties()
        {
            _commandHigh = 4;
            _commandLow = 29;
            SendSize = 7;
            ReceiveSize = 5;
            PayloadSize = 1;
            ArgumentSize = 1;
        }
    }
}
