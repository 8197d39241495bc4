/*
 * Sets up the encoder sampling rate read: command 3/20, with Profile as the single argument and a
 * 1-byte reply payload handled by HexToIntegerConverter.
 */
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.ProfileCommands
{
    /// <summary>
    /// This will retrieve the encoder sampling rate of profile < x >
    /// </summary>
    internal class GetProfileXEncoderSamplingRate : CommandBase, ISupportProfile
    {
        public byte Profile { get; set; }

        public override void InitializeProperties()
        {
            _commandHigh = 3;
            _commandLow = 20;
            SendSize = 6;
            // 6 is the 1 payload byte plus 5.
            ReceiveSize = 6;
            PayloadSize = 1;
            ArgumentSize = 1;

            returnValueConverter = new HexToIntegerConverter();

        }
    }
}
