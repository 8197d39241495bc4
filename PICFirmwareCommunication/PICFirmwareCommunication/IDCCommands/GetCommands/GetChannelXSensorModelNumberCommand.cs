using PICFirmwareCommunication.Command;
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.IDCCommands.GetCommands
{
    /// <summary>
    /// Requests a 10-byte text model number for one profile. It uses the same sizes as the
    /// item-number request and differs only in command low 0x0C.
    /// </summary>
    internal class GetChannelXSensorModelNumberCommand : CommandBase, ISupportProfile
    {
        public override void InitializeProperties()
        {
            //set the high and low command values.
            _commandHigh = 0x01;
            _commandLow = 0x0C;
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

            // The base sets argument byte 0 from Profile again, so changing only this override has
            // no effect on the frame.
            return base.ToByteArray();
        }
    }
}
