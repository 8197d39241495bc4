/*
 * Defines the log setup command with code bytes 0x02, 0x4D: six argument bytes, a 5-byte payload,
 * an 11-byte request, and a 5-byte reply with no converted value.
 */
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.DeviceCommands {
    internal class SetDeviceLogSetup : CommandBase {

        public byte LogIndex { get; set; }

        public byte LogWordSize { get; set; }

        public byte DataRate { get; set; }

        public byte Source { get; set; }

        public byte SyncTag { get; set; }

        public byte Profile { get; set; }

        public override void InitializeProperties() {
            this._commandHigh = 0x02;
            this._commandLow = 0x4D;
            this.SendSize = 11;
            this.ReceiveSize = 5;
            this.ArgumentSize = 6;
            this.PayloadSize = 5;
            this.returnValueConverter = new global::PICFirmwareCommunication.PayLoadConversion.NullConverter();
        }

        /// <summary>
        /// The six properties fill the argument slots in this fixed order: index, word size, data
        /// rate, source, sync tag, profile.
        /// </summary>
        public override byte[] ToByteArray() {
            this._arguementData[0] = this.LogIndex;
            this._arguementData[1] = this.LogWordSize;
            this._arguementData[2] = this.DataRate;
            this._arguementData[3] = this.Source;
            this._arguementData[4] = this.SyncTag;
            this._arguementData[5] = this.Profile;
            return base.ToByteArray();
        }

    }
}
