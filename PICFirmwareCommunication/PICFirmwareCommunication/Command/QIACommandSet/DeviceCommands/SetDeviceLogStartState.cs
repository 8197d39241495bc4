/*
 * Defines the command with code bytes 0x02, 0x4E, which sets a log's start state from two argument
 * bytes.
 */
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.DeviceCommands {
    internal class SetDeviceLogStartState : CommandBase {
        public byte LogIndex { get; set; }

        public byte State { get; set; }

        public override void InitializeProperties() {
            this._commandHigh = 0x02;
            this._commandLow = 0x4E;
            this.SendSize = 7;
            this.ReceiveSize = 5;
            this.ArgumentSize = 2;
            this.PayloadSize = 1;
            this.returnValueConverter = new global::PICFirmwareCommunication.PayLoadConversion.NullConverter();
        }

        /// <summary>
        /// Argument order is the log index first, then the state.
        /// </summary>
        public override byte[] ToByteArray() {
            this._arguementData[0] = this.LogIndex;
            this._arguementData[1] = this.State;
            return base.ToByteArray();
        }
    }
}
