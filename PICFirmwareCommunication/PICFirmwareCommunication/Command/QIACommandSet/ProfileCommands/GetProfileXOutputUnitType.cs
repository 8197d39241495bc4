/*
 * Sets up the output unit type read: command 3/1, with Profile as the single argument and one
 * payload byte decoded by HexToIntegerConverter.
 */
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.ProfileCommands
{
    /// <summary>
    /// This will retrieve the Profile < x > Output unit type
    /// </summary>
    internal class GetProfileXOutputUnitType : CommandBase,ISupportProfile
    {
        public byte Profile { get; set; }

        public override void InitializeProperties()
        {
            _commandHigh = 3;
            _commandLow = 1;
            SendSize = 6;
            // 6 is that one payload byte plus 5.
            ReceiveSize = 6;
            PayloadSize = 1;
            ArgumentSize = 1;

            returnValueConverter = new HexToIntegerConverter();
        }
    }
}
