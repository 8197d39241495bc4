/*
 * Sets up the sensor item number read: command 3/4, with Profile as one argument and a 4-byte
 * payload handed to HexToAsciiStringConverter.
 */
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.ProfileCommands
{
    /// <summary>
    /// This will retrieve profilenumber < x > Sensor Item Number
    /// </summary>
    internal class GetProfileXSensorItemNumber : CommandBase, ISupportProfile
    {
        public byte Profile { get; set; }

        public override void InitializeProperties()
        {
            _commandHigh = 3;
            _commandLow = 4;
            SendSize = 6;
            // 4 payload bytes plus 5 give 9.
            ReceiveSize = 9;
            PayloadSize = 4;
            ArgumentSize = 1;

            returnValueConverter = new HexToAsciiStringConverter();
        }
    }
}
