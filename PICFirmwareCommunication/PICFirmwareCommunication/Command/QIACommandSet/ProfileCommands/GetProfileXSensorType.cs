/*
 * Sets up the sensor type read: command 3/1, with Profile as its single argument and a 2-byte
 * payload decoded by HexToUIntConverter.
 */
using PICFirmwareCommunication.PayLoadConversion;
using System;

namespace PICFirmwareCommunication.Command.QIACommandSet.ProfileCommands
{
    /// <summary>
    /// This will retrieve the Sensor Type of profile < x >
    /// </summary>
    internal class GetProfileXSensorType : CommandBase, ISupportProfile
    {
        public byte Profile { get; set; }

        public override void InitializeProperties()
        {
            _commandHigh = 3;
            _commandLow = 1;
            SendSize = 6;
            // 7 is the 2 payload bytes plus 5.
            ReceiveSize = 7;
            PayloadSize =2;
            ArgumentSize = 1;

            returnValueConverter = new HexToUIntConverter();
        }
    }
}
