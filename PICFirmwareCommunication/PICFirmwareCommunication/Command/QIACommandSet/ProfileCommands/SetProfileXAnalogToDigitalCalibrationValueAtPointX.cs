namespace PICFirmwareCommunication.Command.QIACommandSet.ProfileCommands
{
    /// <summary>
    /// This will set the analog to digital value of profilenumber < x >
    /// </summary>
    internal class SetProfileXAnalogToDigitalCalibrationValueAtPointX : CommandBase, ISupportProfile, ISupportPoint
    {
        public byte Profile { get; set; }
        public byte Point { get; set; }

        /// <summary>
        /// Profile and point are followed by a 4-byte value, giving 5 + 2 + 4 = 11 bytes. The reply
        /// is a bare 5-byte acknowledgement.
        /// </summary>
        public override void InitializeProperties()
        {
            _commandHigh = 4;
            _commandLow = 25;
            SendSize = 11;
            ReceiveSize = 5;
            PayloadSize = 4;
            ArgumentSize = 2;

        }
    }
}
