/*
 * Sets up the read of a profile's calibration value at one point: command 3/26, with Profile and
 * Point as the two argument bytes and a 4-byte reply payload decoded by HexToUIntConverter.
 */
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.ProfileCommands
{
    /// <summary>
    /// This will retrieve the Factory calibration set point of profilenumber < x >
    /// </summary>
    internal class GetProfileXDigitalToAnalogCalibrationValueAtPointX : CommandBase, ISupportProfile, ISupportPoint
    {
        public byte Profile { get; set; }
        public byte Point { get; set; }

        public override void InitializeProperties()
        {
            _commandHigh = 3;
            _commandLow = 26;
            SendSize = 7;
            // 9 is the 4-byte payload plus 5.
            ReceiveSize = 9;
            PayloadSize = 4;
            ArgumentSize = 2;

            returnValueConverter = new HexToUIntConverter();
        }
    }
}
