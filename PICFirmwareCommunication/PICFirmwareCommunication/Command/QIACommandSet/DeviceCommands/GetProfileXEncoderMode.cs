/*
 * Defines the read command with code bytes 0x03, 0x2A: a 6-byte request with one argument byte,
 * and a 6-byte reply whose one-byte payload becomes an unsigned integer.
 */
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.DeviceCommands {
    internal class GetProfileXEncoderMode : CommandBase, ISupportProfile {
        public byte Profile { get; set; }

        public override void InitializeProperties() {
            this._commandHigh = 0x03;
            this._commandLow = 0x2A;
            this.SendSize = 6;
            this.ReceiveSize = 6;
            this.PayloadSize = 1;
            this.ArgumentSize = 1;
            this.returnValueConverter = new global::PICFirmwareCommunication.PayLoadConversion.HexToUIntConverter();
        }
    }
}
