/*
 * Sets up command 00 12 with five argument bytes and no payload.
 */
using PICFirmwareCommunication.Command;

namespace PICFirmwareCommunication.Command.QIACommandSet.SystemCommands
{
    internal class SetSystemTimeSettings : CommandBase
    {
        public override void InitializeProperties()
        {
            //set the high and low command values.
            _commandHigh = 0x00;
            _commandLow = 0x12;
            SendSize = 10;
            ReceiveSize = 5;
            PayloadSize = 0;
            ArgumentSize = 5;
        }

        public byte milTime { get; set; }

        public byte pM { get; set; }

        public byte Hour { get; set; }

        public byte Minutes { get; set; }

        public byte Second { get; set; }

        /// <summary>
        /// SendSize 10 is 5 plus these five bytes, in order milTime, pM, Hour, Minutes, Second,
        /// giving 00 0A 00 12, them, then the checksum.
        /// </summary>
        public override byte[] ToByteArray()
        {
            _arguementData[0] = milTime;
            _arguementData[1] = pM;
            _arguementData[2] = Hour;
            _arguementData[3] = Minutes;
            _arguementData[4] = Second;

            return base.ToByteArray();
        }
    }
}
