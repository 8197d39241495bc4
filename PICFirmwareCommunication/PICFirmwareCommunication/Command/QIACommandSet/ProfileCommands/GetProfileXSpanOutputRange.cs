/*
 * Sets up the span output range read: command 3/33, one code above the offset output range read,
 * with one argument byte and a 1-byte payload.
 */
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.ProfileCommands
{
    /// <summary>
    /// This will retrieve profile < x > span output range
    /// </summary>
    internal class GetProfileXSpanOutputRange : CommandBase, ISupportProfile
    {
        public byte Profile { get; set; }

        public override void InitializeProperties()
        {
            _commandHigh = 3;
            _commandLow = 33;
            SendSize = 6;
            // 6 is the one payload byte plus 5.
            ReceiveSize = 6;
            PayloadSize = 1;
            ArgumentSize = 1;

            returnValueConverter = new HexToUIntConverter();
        }
    }
}
