/*
 * Defines the log write command with code bytes 0x02, 0x43. It carries the same fields as the
 * setup command plus a state byte, giving a 12-byte request and a 5-byte reply.
 */
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.DeviceCommands {
    internal class SetDeviceLogWrite : CommandBase {
        public byte LogIndex { get; set; }

        public byte LogWordSize { get; set; }

        public byte DataRate { get; set; }

        public byte Source { get; set; }

        public byte SyncTag { get; set; }

        public byte Profile { get; set; }

        public byte State { get; set; }

        public override void InitializeProperties() {
            this._commandHigh = 0x02;
            this._commandLow = 0x43;
            this.SendSize = 12;
            this.ReceiveSize = 5;
            this.ArgumentSize = 7;
            this.PayloadSize = 5;
            this.returnValueConverter = new global::PICFirmwareCommunication.PayLoadConversion.NullConverter();
        }

        /// <summary>
        /// Slots 0 to 5 follow the setup command's layout, and State goes in slot 6, matching an
        /// ArgumentSize of 7.
        /// </summary>
        public override byte[] ToByteArray() {
            this._arguementData[0] = this.LogIndex;
            this._arguementData[1] = this.LogWordSize;
            this._arguementData[2] = this.DataRate;
            this._arguementData[3] = this.Source;
            this._arguementData[4] = this.SyncTag;
            this._arguementData[5] = this.Profile;
            this._arguementData[6] = this.State;
            return base.ToByteArray();
        }
    }
}
