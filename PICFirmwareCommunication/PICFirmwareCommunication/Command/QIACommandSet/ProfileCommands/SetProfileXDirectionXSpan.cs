/*
 * Sets up the direction span write: command 4/16, with two argument bytes and a 4-byte payload.
 * Unlike GetProfileXDirectionXSpan, it keeps the implicit parameterless constructor.
 */
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.ProfileCommands
{
    /// <summary>
    /// This will set the profile < x > direction < x > span
    /// </summary>
    internal class SetProfileXDirectionXSpan : CommandBase,ISupportProfile,ISupportDirection
    {
        public byte Direction { get; set; }
        public byte Profile { get; set; }

        public override void InitializeProperties()
        {
            _commandHigh = 4;
            _commandLow = 16;
            // 11 is 5 plus 2 argument bytes and 4 payload bytes.
            SendSize = 11;
            ReceiveSize = 5;
            PayloadSize = 4;
            ArgumentSize = 2;
        }
    }
}
