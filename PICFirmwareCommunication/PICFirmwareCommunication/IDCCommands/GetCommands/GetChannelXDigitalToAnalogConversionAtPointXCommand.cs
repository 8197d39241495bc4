/*
 * Builds the request that reads a digital-to-analog value for one calibration point of a profile.
 * It matches the analog-to-digital get except for command low byte 0x22. Profile and
 * CalibrationPoint are copied into the argument bytes each time the frame is built.
 */
using PICFirmwareCommunication.Command;
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.IDCCommands.GetCommands
{
    /// <summary>
    /// Sends 7 bytes with no payload. The 9-byte reply carries a 4-byte unsigned value.
    /// </summary>
    class GetChannelXDigitalToAnalogConversionAtPointXCommand : CommandBase, ISupportProfile
    {
        public byte Profile { get; set; }

        public byte CalibrationPoint { get; set; }

        public override void InitializeProperties()
        {
            _commandHigh = 0x01;
            _commandLow = 0x22;
            SendSize = 0x07;
            ReceiveSize = 0x09;
            PayloadSize = 4;
            ArgumentSize = 2;
            returnValueConverter = new HexToUIntConverter();
        }

        /// <summary>
        /// Both argument bytes are written before calling the base serializer, so the frame it
        /// returns carries the current property values.
        /// </summary>
        public override byte[] ToByteArray()
        {
            _arguementData[0] = Profile;
            _arguementData[1] = CalibrationPoint;
            return base.ToByteArray();
        }
    }
}
