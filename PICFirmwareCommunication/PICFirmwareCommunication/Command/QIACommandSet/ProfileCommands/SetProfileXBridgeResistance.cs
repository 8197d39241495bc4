namespace PICFirmwareCommunication.Command.QIACommandSet.ProfileCommands
{
    /// <summary>
    /// This will set the profile < x > bridge resistance
    /// </summary>
    internal class SetProfileXBridgeResistance : CommandBase,ISupportProfile
    {
        public byte Profile { get; set; }

        /// <summary>
        /// Low code 10 is used with a 2-byte payload and one profile argument.
        /// </summary>
        public override void InitializeProperties()
        {
            _commandHigh = 4;
            _commandLow = 10;
            SendSize = 8;
            ReceiveSize = 5;
            PayloadSize = 2;
            ArgumentSize = 1;
        }
    }
}
