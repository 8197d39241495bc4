using PICFirmwareCommunication.Command;
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.IDCCommands.GetCommands
{
    /// <summary>
    /// Reads a 4-byte serial number for one profile. The reply is 5 framing bytes plus 4 payload
    /// bytes, giving 9.
    /// </summary>
    internal class GetChannelXSensorSerialNumberCommand : CommandBase, ISupportProfile
    {
        public override void InitializeProperties()
        {
            //set the high and low command values.
            _commandHigh = 0x01;
            _commandLow = 0x09;
            SendSize = 6;
            ReceiveSize = 9;
            PayloadSize = 4;
            ArgumentSize = 1;
            returnValueConverter = new HexToIntegerConverter();
        }

        public byte Profile { get; set; }

        public override byte[] ToByteArray()
        {
            //set the profile argument in the argument data byte array
            _arguementData[0] = Profile;

            // The base also copies Profile into argument byte 0, so the sent frame does not depend
            // on this line alone.
            return base.ToByteArray();
        }
    }
}
