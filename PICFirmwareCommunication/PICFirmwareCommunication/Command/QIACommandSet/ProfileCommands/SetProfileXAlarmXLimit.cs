namespace PICFirmwareCommunication.Command.QIACommandSet.ProfileCommands
{
    /// <summary>
    /// This will set the profile < x > alarm < x > limit
    /// </summary>
    internal class SetProfileXAlarmXLimit : CommandBase, ISupportProfile
    {
        public byte Profile { get; set; }

        /// <summary>
        /// The two argument bytes plus a 1-byte limit give 5 + 2 + 1 = 8 bytes. Only Profile is a
        /// named property, so the second argument byte is not set by a property here.
        /// </summary>
        public override void InitializeProperties()
        {
            _commandHigh = 4;
            _commandLow = 35;
            SendSize = 8;
            ReceiveSize = 5;
            PayloadSize = 1;
            ArgumentSize = 2;
        }
    }
}
