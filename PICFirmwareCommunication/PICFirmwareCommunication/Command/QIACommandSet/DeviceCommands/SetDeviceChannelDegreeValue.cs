using System;
using System.Text;
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.DeviceCommands
{
    /// <summary>
    /// Opcode 0x02/0x4F. Five argument bytes are sent: the channel, then the float.
    /// </summary>
    internal class SetDeviceChannelDegreeValue : CommandBase
    {
        public int Channel { get; set; }

        public float DegreeValue { get; set; }

        public override void InitializeProperties()
        {
            _commandHigh = 0x02;
            _commandLow = 0x4F;
            SendSize = 10;
            ReceiveSize = 5;
            ArgumentSize = 5;
            PayloadSize = 0;
            returnValueConverter = new PICFirmwareCommunication.PayLoadConversion.NullConverter();
        }

        /// <summary>
        /// The first argument byte is the Channel. The float bytes are
        /// copied in BitConverter order, which is little-endian on the usual platforms, unlike the
        /// reversed order in GetDeviceLogData.
        /// </summary>
        public override byte[] ToByteArray()
        {
            _arguementData[0] = (byte)Channel;
            byte[] degreeBytes = BitConverter.GetBytes(DegreeValue);
            _arguementData[1] = degreeBytes[0];
            _arguementData[2] = degreeBytes[1];
            _arguementData[3] = degreeBytes[2];
            _arguementData[4] = degreeBytes[3];
            return base.ToByteArray();
        }
    }
}
