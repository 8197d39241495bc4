/*
 * Sets up the sensor serial number read: command 3/0, with Profile as one argument and a 4-byte
 * payload decoded by HexToUIntConverter, while the item number read at 3/4 uses an ASCII
 * converter.
 */
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.ProfileCommands
{
    /// <summary>
    /// This will retrieve profile number < x > Sensor Serial Number
    /// </summary>
    internal class GetProfileXSensorSerialNumber : CommandBase, ISupportProfile
    {
        public byte Profile { get; set; }

        public override void InitializeProperties()
        {
            _commandHigh = 3;
            _commandLow = 0;
            SendSize = 6;
            // 9 is 4 payload bytes plus 5.
            ReceiveSize = 9;
            PayloadSize = 4;
            ArgumentSize = 1;

            returnValueConverter = new HexToUIntConverter();
        }
    }
}
