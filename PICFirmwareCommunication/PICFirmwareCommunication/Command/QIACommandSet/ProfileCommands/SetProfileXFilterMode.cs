namespace PICFirmwareCommunication.Command.QIACommandSet.ProfileCommands
{
    /// <summary>
    /// This will set the filter mode for profile X
    /// </summary>
    internal class SetProfileXFilterMode : CommandBase,ISupportProfile
    {
        public byte Profile { get; set; }

        /// <summary>
        /// The filter mode is one byte after the profile (7). It mirrors read code 3/41.
        /// </summary>
        public override void InitializeProperties()
        {
            _commandHigh = 4;
            _commandLow =41;
            SendSize = 7;
            ReceiveSize = 5;
            PayloadSize = 1;
            ArgumentSize = 1;
        }
    }
}
