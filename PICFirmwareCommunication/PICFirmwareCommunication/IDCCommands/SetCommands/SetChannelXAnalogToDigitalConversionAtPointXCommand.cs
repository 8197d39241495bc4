/*
 * Defines a write request with command bytes 0x02/0x21 that sends a profile and a calibration
 * point as arguments plus a four-byte payload, expecting a five-byte reply with no value.
 */
using PICFirmwareCommunication.Command;
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.IDCCommands.SetCommands
{
    class SetChannelXAnalogToDigitalConversionAtPointXCommand : CommandBase, ISupportProfile
    {
        public byte Profile { get; set; }

        public byte CalibrationPoint { get; set; }

        public override void InitializeProperties()
        {
            _commandHigh = 0x02;
            _commandLow = 0x21;
            SendSize = 0x0B;
            ReceiveSize = 0x05;
            PayloadSize = 4;
            ArgumentSize = 2;
            returnValueConverter = new NullConverter();
        }

        public override byte[] ToByteArray()
        {
            // Profile must occupy slot 0 and the calibration point slot 1; both are written just
            // before the base builds the frame.
            _arguementData[0] = Profile;
            _arguementData[1] = CalibrationPoint;
            return base.ToByteArray();
        }
    }
}
