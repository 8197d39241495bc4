/*
 * Sets up the unit of measure read: command 3/12, with Profile as its one argument and a single
 * payload byte decoded by HexToIntegerConverter.
 */
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.ProfileCommands
{
    /// <summary>
    /// This will retrieve profile < x > Unit Of Measure
    /// </summary>
    internal class GetProfileXUnitOfMeasure : CommandBase, ISupportProfile
    {
        public byte Profile { get; set; }

        public override void InitializeProperties()
        {
            _commandHigh = 3;
            _commandLow = 12;
            SendSize = 6;
            // 6 is that payload byte plus 5.
            ReceiveSize =6;
            PayloadSize = 1;
            ArgumentSize = 1;

            returnValueConverter = new HexToIntegerConverter();
        }
    }
}
