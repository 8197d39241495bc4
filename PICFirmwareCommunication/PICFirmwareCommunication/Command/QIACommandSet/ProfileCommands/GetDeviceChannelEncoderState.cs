/*
 * Sets up command 01 3D as 00 06 01 3D, the Channel argument byte, then the checksum. The reply
 * uses HexToIntegerConverter with payload size 1.
 */
using PICFirmwareCommunication.Command;
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.ProfileCommands
{
    internal class GetDeviceChannelEncoderState : CommandBase, ISupportChannel
    {
        public override void InitializeProperties()
        {
            //set the high and low command values.
            _commandHigh = 0x01;
            _commandLow = 0x3D;
            SendSize = 6;
            ReceiveSize = 6;
            PayloadSize = 1;
            ArgumentSize = 1;
            returnValueConverter = new HexToIntegerConverter();
        }

        /// <summary>
        /// The base casts Channel to byte, so only its low eight bits are sent.
        /// </summary>
        public int Channel { get; set; }
    }
}
