/*
 * Sets up the direction sensitivity read: command 3/13, with Profile and Direction as arguments
 * and a 4-byte payload that goes to HexToFloatConverter instead of an integer converter.
 */
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.ProfileCommands
{
    /// <summary>
    /// This will retrieve profile < x > direction < x > sensitivity per QIA v1.3.005
    /// </summary>
    internal class GetProfileXDirectionXSensitivity : CommandBase, ISupportDirection, ISupportProfile
    {
        public byte Direction { get; set; }
        public byte Profile { get; set; }

        public override void InitializeProperties()
        {
            _commandHigh = 3;
            _commandLow = 13;
            SendSize = 7;
            ReceiveSize = 9;
            PayloadSize = 4;
            ArgumentSize = 2;

            // SetProfileXDirectionXSensitivity (4/13) sends the same 4 payload bytes.
            returnValueConverter = new HexToFloatConverter();
        }
    }
}
