/*
 * Sets up the shunt output read: command 3/22, with one argument byte for Profile and a 2-byte
 * payload decoded by HexToUIntConverter.
 */
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.ProfileCommands
{
    /// <summary>
    /// This will retrieve profilenumber < x > Shunt Output value
    /// </summary>
    internal class GetProfileXShuntOutput : CommandBase,ISupportProfile
    {
        public byte Profile { get; set; }

        public override void InitializeProperties()
        {
            _commandHigh = 3;
            _commandLow = 22;
            SendSize = 6;
            // A reply of 7 is 2 payload bytes plus 5.
            ReceiveSize = 7;
            PayloadSize = 2;
            ArgumentSize = 1;

            returnValueConverter = new HexToUIntConverter();
        }
    }
}
