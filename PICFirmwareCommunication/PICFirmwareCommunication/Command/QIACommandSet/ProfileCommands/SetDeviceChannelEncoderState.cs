/*
 * Sets up the channel encoder state write: command 2/61, outside the 3 and 4 groups used by the
 * profile reads and writes, with an int Channel and one argument byte.
 */
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.ProfileCommands
{
    /// <summary>
    /// This will set the specified channel encoder state
    /// </summary>
    internal class SetDeviceChannelEncoderState : CommandBase,ISupportChannel
    {
        public int Channel { get; set; }

        public override void InitializeProperties()
        {
            _commandHigh = 2;
            _commandLow = 61;
            // 7 is 5 plus one argument byte and one payload byte; the reply is 5 bytes, as for the
            // profile writes.
            SendSize = 7;
            ReceiveSize = 5;
            PayloadSize = 1;
            ArgumentSize = 1;

            returnValueConverter = new HexToIntegerConverter();
        }
    }
}
