/*
 * Sets up the direction sensitivity write: command 4/13, with two argument bytes and a 4-byte
 * payload, the same width GetProfileXDirectionXSensitivity decodes as a float.
 */
namespace PICFirmwareCommunication.Command.QIACommandSet.ProfileCommands
{
    /// <summary>
    /// This will set the profile < x > direction < x > sensitivity
    /// </summary>
    internal class SetProfileXDirectionXSensitivity : CommandBase, ISupportDirection, ISupportProfile
    {
        public byte Direction { get; set; }
        public byte Profile { get; set; }

        public override void InitializeProperties()
        {
            _commandHigh = 4;
            _commandLow = 13;
            // 11 is 5 plus 2 argument bytes and 4 payload bytes.
            SendSize = 11;
            ReceiveSize = 5;
            PayloadSize = 4;
            ArgumentSize = 2;
        }
    }
}
