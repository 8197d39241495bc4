using PICFirmwareCommunication.Checksum;

namespace PICFirmwareCommunication.Command.QIACommandSet.ProfileCommands
{
    /// <summary>
    /// This will set the profile < x > alarm < x > state
    /// </summary>
    internal class SetProfileXAlarmXState : CommandBase, ISupportProfile
    {
        public byte Profile { get; set; }

        /// <summary>
        /// The layout matches SetProfileXAlarmXLimit: two arguments plus a one-byte state give a
        /// send size of 8. The reply is 5 bytes with no payload.
        /// </summary>
        public override void InitializeProperties()
        {
            _commandHigh = 4;
            _commandLow = 34;
            SendSize = 8;
            ReceiveSize = 5;
            PayloadSize = 1;
            ArgumentSize = 2;
        }
    }
}
