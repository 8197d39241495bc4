namespace PICFirmwareCommunication.Command.QIACommandSet.ProfileCommands
{
    /// <summary>
    /// This will set the analog output type of profile < x >
    /// </summary>
    internal class SetProfileXAnalogOutputType : CommandBase, ISupportProfile
    {
        public byte Profile { get; set; }

        /// <summary>
        /// The output type is written as one payload byte after the profile (7 bytes). There is no
        /// reply converter, since the reply carries no payload.
        /// </summary>
        public override void InitializeProperties()
        {
            _commandHigh = 4;
            _commandLow = 31;
            SendSize = 7;
            ReceiveSize = 5;
            PayloadSize = 1;
            ArgumentSize = 1;
        }
    }
}
