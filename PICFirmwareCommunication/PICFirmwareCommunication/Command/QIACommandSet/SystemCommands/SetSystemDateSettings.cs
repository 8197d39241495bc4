/*
 * Sets up command 00 11, carrying four date argument bytes and no payload.
 */
using PICFirmwareCommunication.Command;

namespace PICFirmwareCommunication.Command.QIACommandSet.SystemCommands
{
    internal class SetSystemDateSettings : CommandBase
    {
        public override void InitializeProperties()
        {
            //set the high and low command values.
            _commandHigh = 0x00;
            _commandLow = 0x11;
            SendSize = 9;
            ReceiveSize = 5;
            PayloadSize = 0;
            ArgumentSize = 4;
        }

        public byte Weekday { get; set; }
        public byte Month { get; set; }
        public byte Day { get; set; }
        public byte Year { get; set; }

        /// <summary>
        /// Fills the arguments before the base builds 00 09 00 11 Weekday Month Day Year checksum.
        /// No interface is implemented, so the base leaves them as written.
        /// </summary>
        public override byte[] ToByteArray()
        {
            _arguementData[0] = Weekday;

            _arguementData[1] = Month;

            _arguementData[2] = Day;

            _arguementData[3] = Year;

            return base.ToByteArray();
        }
    }
}
