/*
 * Defines the command with code bytes 0x02, 0x1E, which sends an 8-byte payload for a given page
 * and block in a 15-byte request.
 */
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.DeviceCommands
{
    internal class SetDeviceTedsData : CommandBase
    {

        public byte BlockNumber { get; set; }
        
        public byte PageNumber { get; set; }
        
        public byte [] data { get; set; }

        public override void InitializeProperties() 
        {
            this._commandHigh = 0x02;
            this._commandLow = 0x1E;
            this.SendSize = 15;
            this.ReceiveSize = 5;
            this.PayloadSize = 8;
            this.ArgumentSize = 2;
            this.returnValueConverter = new global::PICFirmwareCommunication.PayLoadConversion.NullConverter();
        }

        /// <summary>
        /// The page number fills argument slot 0 and the block number slot 1, the reverse of the
        /// order in which the properties are declared.
        /// </summary>
        public override byte[] ToByteArray()
        {
            this._arguementData[0] = this.PageNumber;
            this._arguementData[1] = this.BlockNumber;
            return base.ToByteArray();
        }
    }
}
