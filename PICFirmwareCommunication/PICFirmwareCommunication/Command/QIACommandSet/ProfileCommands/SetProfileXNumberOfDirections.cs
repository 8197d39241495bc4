/*
 * Sets up the number-of-directions write: command 4/11, with Profile as one argument and a 1-byte
 * payload; 7 bytes go out and a 5-byte reply comes back.
 */
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.ProfileCommands
{
    /// <summary>
    /// This will set the number of directions.
    /// </summary>
    internal class SetProfileXNumberOfDirections : CommandBase,ISupportProfile
    {
        public byte Profile { get; set; }

        public override void InitializeProperties()
        {
            _commandHigh = 4;
            _commandLow = 11;
            SendSize = 7;
            ReceiveSize = 5;
            PayloadSize = 1;
            ArgumentSize = 1;
        }
    }
}
