/*
 * Sets up the profile sampling rate read: command 3/30, with a 1-byte payload. It writes Profile
 * into its one argument byte itself and only then lets the base class build the request.
 */
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.ProfileCommands
{
    /// <summary>
    /// This will retrieve profile <x> sampling rate
    /// </summary>
    internal class GetProfileXSamplingRate : CommandBase,ISupportProfile
    {
        public byte Profile { get; set; }

        public override void InitializeProperties()
        {
            _commandHigh = 3;
            _commandLow = 30;
            SendSize = 6;
            ReceiveSize = 6;
            PayloadSize = 1;
            ArgumentSize = 1;

            returnValueConverter = new HexToIntegerConverter();
        }
        public override byte[] ToByteArray()
        {
            // Set before base.ToByteArray() is called, so that the bytes it returns carry this
            // profile.
            _arguementData[0] = Profile;

            return base.ToByteArray();
        }
    }
}
