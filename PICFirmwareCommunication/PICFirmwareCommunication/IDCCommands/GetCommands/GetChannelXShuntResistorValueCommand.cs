using PICFirmwareCommunication.Command;
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.IDCCommands.GetCommands
{
    /// <summary>
    /// Reads a 4-byte unsigned shunt resistor value for one profile. It sends 6 bytes and receives
    /// 9.
    /// </summary>
    internal class GetChannelXShuntResistorValueCommand : CommandBase, ISupportProfile
    {
        public override void InitializeProperties()
        {
            //set the high and low command values.
            _commandHigh = 0x01;
            _commandLow = 0x1D;
            SendSize = 6;
            ReceiveSize = 9;
            PayloadSize = 4;
            ArgumentSize = 1;
            returnValueConverter = new HexToUIntConverter();
        }

        public byte Profile { get; set; }

        public override byte[] ToByteArray()
        {
            //set the profile argument in the argument data byte array
            _arguementData[0] = Profile;

            // The base also places Profile in argument byte 0 before building the frame.
            return base.ToByteArray();
        }
    }
}
