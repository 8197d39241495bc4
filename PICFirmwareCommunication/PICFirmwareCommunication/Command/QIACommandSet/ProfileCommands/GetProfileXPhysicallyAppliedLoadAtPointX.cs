/*
 * Sets up the read of the applied load at one point of a profile: command 3/24, with Profile and
 * Point as its two arguments and a 4-byte payload decoded as a float.
 */
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.ProfileCommands
{
    /// <summary>
    /// This will retrieve Actual Loading Point Value of profile < x >
    /// </summary>
    internal class GetProfileXPhysicallyAppliedLoadAtPointX : CommandBase, ISupportProfile, ISupportPoint
    {
        public byte Profile { get; set; }
        public byte Point { get; set; }

        public override void InitializeProperties()
        {
            _commandHigh = 3;
            _commandLow = 24;
            SendSize = 7;
            // 9 is the 4 payload bytes plus 5.
            ReceiveSize = 9;
            PayloadSize = 4;
            ArgumentSize = 2;

            returnValueConverter = new HexToFloatConverter();
        }
    }
}
