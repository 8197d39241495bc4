/*
 * Defines the 0x04/0x01 write with one argument byte and one payload byte, using NullConverter.
 * SetProfileXSensorType uses the same opcode with a two-byte payload.
 */
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.ProfileCommands
{
    internal class SetProfileXOutputUnitType : CommandBase, ISupportProfile
    {
        public byte Profile { get; set; }

        public override void InitializeProperties()
        {
            _commandHigh = 0x04;
            _commandLow = 0x01;
            SendSize = 7;
            ReceiveSize = 5;
            PayloadSize = 1;
            ArgumentSize = 1;
            returnValueConverter = new PICFirmwareCommunication.PayLoadConversion.NullConverter();
        }
    }
}
