namespace PICFirmwareCommunication.Command.QIACommandSet.ProfileCommands
{
    /// <summary>
    /// This will set the digital to analog value of profilenumber < x >
    /// </summary>
    internal class SetProfileXDigitialToAnalogCalibrationValueAtPointX : CommandBase,ISupportProfile, ISupportPoint
    {
        public byte Profile { get; set; }
        public byte Point { get; set; }

        /// <summary>
        /// Profile and point are followed by a 4-byte value (11 bytes). This is the write side of
        /// read code 3/26.
        /// </summary>
        public override void InitializeProperties()
        {
            _commandHigh = 4;
            _commandLow = 26;
            SendSize = 11;
            ReceiveSize = 5;
            PayloadSize = 4;
            ArgumentSize = 2;
        }
    }
}
