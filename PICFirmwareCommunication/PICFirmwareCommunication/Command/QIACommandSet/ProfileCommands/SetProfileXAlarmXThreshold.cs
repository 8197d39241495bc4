namespace PICFirmwareCommunication.Command.QIACommandSet.ProfileCommands
{
    /// <summary>
    /// This will set the profile < x > alarm < x > threshold
    /// </summary>
    internal class SetProfileXAlarmXThreshold : CommandBase, ISupportProfile
    {
        public byte Profile { get; set; }

        /// <summary>
        /// Three argument bytes plus a 4-byte threshold give 5 + 3 + 4 = 12 bytes. This is the
        /// widest argument list in this set.
        /// </summary>
        public override void InitializeProperties()
        {
            _commandHigh = 4;
            _commandLow = 36;
            SendSize = 12;
            ReceiveSize = 5;
            PayloadSize = 4;
            ArgumentSize = 3;
        }
    }
}
