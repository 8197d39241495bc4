/*
 * Sets up command 01 20 in a seven-byte frame, decoded by HexToUIntConverter over 4 payload bytes.
 */
using PICFirmwareCommunication.Command;
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.IDCCommands.GetCommands
{
    internal class GetChannelXPhysicallyAppliedLoadAtPointXCommand : CommandBase, ISupportProfile
    {
        public override void InitializeProperties()
        {
            //set the high and low command values.
            _commandHigh = 0x01;
            _commandLow = 0x20;
            SendSize = 7;
            ReceiveSize = 9;
            PayloadSize = 4;
            ArgumentSize = 2;
            returnValueConverter = new HexToUIntConverter();
        }

        public byte Profile { get; set; }

        public byte CalibrationPoint { get; set; }

        /// <summary>
        /// Writes Profile and CalibrationPoint into argument bytes 0 and 1. The base then rewrites
        /// byte 0 with the same Profile and, with no point or direction interface, leaves byte 1.
        /// The result is 00 07 01 20 Profile CalibrationPoint checksum.
        /// </summary>
        public override byte[] ToByteArray()
        {
            //set the profile argument in the argument data byte array
            _arguementData[0] = Profile;
            _arguementData[1] = CalibrationPoint;

            return base.ToByteArray();
        }
    }
}
