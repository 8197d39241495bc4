using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.ProfileCommands
{
    /// <summary>
    /// This will retreive profile < x > number of directions per QIA v1.3.005
    /// </summary>
    internal class GetProfileXNumberOfDirections : CommandBase,ISupportProfile
    {
        public byte Profile { get; set; }

        /// <summary>
        /// The direction count is one byte (reply 5 + 1 = 6). Direction-indexed commands take a
        /// direction argument alongside the profile.
        /// </summary>
        public override void InitializeProperties()
        {
            _commandHigh = 3;
            _commandLow = 11;
            SendSize = 6;
            ReceiveSize = 6;
            PayloadSize = 1;
            ArgumentSize = 1;

            returnValueConverter = new HexToIntegerConverter();
        }
    }
}
