/*
 * Sets up the encoder PPR read: command 3/19, with Profile as its one argument and a 2-byte
 * payload, the same width SetProfileXEncoderPPR sends at 4/19.
 */
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.ProfileCommands
{
    /// <summary>
    /// This will retrieve the encoder PPR of profile < x >
    /// </summary>
    internal class GetProfileXEncoderPPR : CommandBase, ISupportProfile
    {
        public byte Profile { get; set; }


        public override void InitializeProperties()
        {
            _commandHigh = 3;
            _commandLow = 19;
            SendSize = 6;
            // 2 payload bytes plus 5 make 7.
            ReceiveSize = 7;
            PayloadSize = 2;
            ArgumentSize = 1;

            returnValueConverter = new HexToUIntConverter();
        }
    }
}
