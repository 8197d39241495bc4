/*
 * Sets up the offset output range read: command 3/32, with one argument byte for Profile and a
 * 1-byte reply payload.
 */
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.ProfileCommands
{
    /// <summary>
    /// This will retrieve profile < x > offset output range
    /// </summary>
    internal class GetProfileXOffsetOutputRange : CommandBase, ISupportProfile
    {
        public byte Profile { get; set; }

        public override void InitializeProperties()
        {
            _commandHigh = 3;
            _commandLow = 32;
            SendSize = 6;
            // 6 follows from PayloadSize 1 plus 5; GetProfileXSpanOutputRange uses the next code,
            // 33, with the same sizes.
            ReceiveSize = 6;
            PayloadSize = 1;
            ArgumentSize = 1;

            returnValueConverter = new HexToUIntConverter();
        }
    }
}
