using PICFirmwareCommunication.Command;
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.IDCCommands.GetCommands
{
    /// <summary>
    /// Reads a one-byte output type for one profile. The reply is 5 framing bytes plus 1 payload
    /// byte, giving 6.
    /// </summary>
    internal class GetChannelXSensorOutputTypeCommand : CommandBase, ISupportProfile
    {
        public override void InitializeProperties()
        {
            //set the high and low command values.
            _commandHigh = 0x01;
            _commandLow = 0x0B;
            SendSize = 6;
            ReceiveSize = 6;
            PayloadSize = 1;
            ArgumentSize = 1;
            returnValueConverter = new HexToIntegerConverter();
        }

        public byte Profile { get; set; }

        public override byte[] ToByteArray()
        {
            //set the profile argument in the argument data byte array
            _arguementData[0] = Profile;

            // The base repeats the Profile write into argument byte 0 through ISupportProfile.
            return base.ToByteArray();
        }
    }
}
