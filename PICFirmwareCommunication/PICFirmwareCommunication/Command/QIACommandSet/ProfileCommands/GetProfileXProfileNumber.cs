/*
 * Sets up a profile number read: command 3/7, with one argument byte and a 1-byte payload decoded
 * by HexToIntegerConverter; SetProfileXNumber writes code 4/7.
 */
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.ProfileCommands
{
    /// <summary>
    /// This will retrieve profile < x >  profile number per QIA v1.3.005
    /// </summary>
    internal class GetProfileXProfileNumber : CommandBase, ISupportProfile
    {
        public byte Profile { get; set; }

        public override void InitializeProperties()
        {
            _commandHigh = 3;
            _commandLow = 7;
            SendSize = 6;
            // 6 is PayloadSize 1 plus 5.
            ReceiveSize = 6;
            PayloadSize = 1;
            ArgumentSize = 1;

            returnValueConverter = new HexToIntegerConverter();
        }
    }
}
