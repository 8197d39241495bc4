/*
 * Sets up the linearization state read: command 3/40, with Profile as its one argument and a
 * single payload byte; SetProfileXLinearizationState writes the state at 4/40.
 */
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.ProfileCommands
{
    internal class GetProfileXLinearizationState : CommandBase, ISupportProfile
    {
        public byte Profile { get; set; }

        public override void InitializeProperties()
        {
            _commandHigh = 3;
            _commandLow = 40;
            SendSize = 6;
            ReceiveSize = 6;
            PayloadSize = 1;
            ArgumentSize = 1;

            returnValueConverter = new HexToIntegerConverter();
        }
    }
}
