/*
 * Sets up the shunt resistor value read: command 3/21, taking Profile as one argument and
 * expecting a 2-byte payload decoded by HexToUIntConverter.
 */
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.ProfileCommands
{
    /// <summary>
    /// This will retrieve profile < x > shunt resistor value
    /// </summary>
    internal class GetProfileXShuntResistorValue : CommandBase, ISupportProfile
    {
        public byte Profile { get; set; }

        public override void InitializeProperties()
        {
            _commandHigh = 3;
            _commandLow = 21;
            SendSize = 6;
            // 7 is those 2 payload bytes plus 5.
            ReceiveSize = 7;
            PayloadSize = 2;
            ArgumentSize = 1;

            returnValueConverter = new HexToUIntConverter();
        }
    }
}
