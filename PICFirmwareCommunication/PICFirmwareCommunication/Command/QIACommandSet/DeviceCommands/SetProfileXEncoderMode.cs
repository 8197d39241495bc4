/*
 * Defines the command with code bytes 0x04, 0x2A: a 7-byte request with one argument byte and a
 * one-byte payload, and a 5-byte reply with no converted value.
 */
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.DeviceCommands {
    internal class SetProfileXEncoderMode : CommandBase, ISupportProfile {
        public byte Profile { get; set; }

        public override void InitializeProperties() {
            this._commandHigh = 0x04;
            this._commandLow = 0x2A;
            this.SendSize = 7;
            this.ReceiveSize = 5;
            this.PayloadSize = 1;
            this.ArgumentSize = 1;
            this.returnValueConverter = new global::PICFirmwareCommunication.PayLoadConversion.NullConverter();
        }
    }
}
