using PICFirmwareCommunication.Command;
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.IDCCommands.GetCommands
{
    /// <summary>
    /// Requests a 10-byte text item number for one profile. The frame is 5 bytes plus 1 argument
    /// byte, giving 6.
    /// </summary>
    internal class GetChannelXSensorItemNumberCommand : CommandBase, ISupportProfile
    {
        public override void InitializeProperties()
        {
            //set the high and low command values.
            _commandHigh = 0x01;
            _commandLow = 0x0D;
            SendSize = 6;
            ReceiveSize = 15;
            PayloadSize = 10;
            ArgumentSize = 1;
            returnValueConverter = new HexToAsciiStringConverter();
        }

        public byte Profile { get; set; }

        public override byte[] ToByteArray()
        {
            //set the profile argument in the argument data byte array
            _arguementData[0] = Profile;

            // The base writes Profile into argument byte 0 again, so this assignment and the
            // base's always agree.
            return base.ToByteArray();
        }
    }
}
