/*
 * Sets up the conversion unit write: command 4/43, with one argument byte and one payload byte,
 * and sets NullConverter as its return value converter.
 */
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.ProfileCommands
{
    /// <summary>
    /// This will set the conversion unit of profile < x >
    /// </summary>
    internal class SetProfileXConversionUnit : CommandBase, ISupportProfile
    {
        public byte Profile { get; set; }

        public override void InitializeProperties()
        {
            _commandHigh = 4;
            _commandLow = 43;
            // 7 is 5 plus the argument byte and the payload byte.
            SendSize =  7;
            ReceiveSize = 5;
            PayloadSize = 1;
            ArgumentSize = 1;
            returnValueConverter = new NullConverter();
        }
    }
}
