/*
 * Sets up the excitation voltage read: command 3/9, with one argument and a 4-byte payload decoded
 * by HexToFloatConverter; SetProfileXExcitationVoltage sends 4 bytes to 4/9.
 */
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.ProfileCommands
{
    /// <summary>
    /// This will retrieve the Excitation Voltage of proflie < x >
    /// </summary>
    internal class GetProfileXExcitationVoltage : CommandBase,ISupportProfile
    {
        public byte Profile { get; set; }

        public override void InitializeProperties()
        {
            _commandHigh = 3;
            _commandLow = 9;
            SendSize = 6;
            // 4 payload bytes plus 5 give 9.
            ReceiveSize = 9;
            PayloadSize = 4;
            ArgumentSize = 1;

            returnValueConverter = new HexToFloatConverter();
        }
    }
}
