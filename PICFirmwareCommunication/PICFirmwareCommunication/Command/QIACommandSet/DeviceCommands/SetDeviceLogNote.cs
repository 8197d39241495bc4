/*
 * Defines the command with code bytes 0x02, 0x40, which writes a text note to a log; its two
 * argument bytes are the log index and the note length.
 */
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.DeviceCommands {
    internal class SetDeviceLogNote : CommandBase {
        public byte LogIndex { get; set; }

        public override void InitializeProperties() {
            this._commandHigh = 0x02;
            this._commandLow = 0x40;
            this.SendSize = 50;
            this.ReceiveSize = 5;
            this.ArgumentSize = 2;
            this.PayloadSize = 28;
            this.returnValueConverter = new global::PICFirmwareCommunication.PayLoadConversion.NullConverter();
        }

        /// <summary>
        /// The note's string length replaces the default payload size of 28 before the base builds
        /// the frame. The byte cast wraps, so a 300-character note would send 44.
        /// </summary>
        public override byte[] ToByteArray() {
            this._arguementData[0] = this.LogIndex;
            this._arguementData[1] = (byte)this.PayloadValue.ToString().Length;
            this.PayloadSize = this._arguementData[1];
            return base.ToByteArray();
        }
    }
}
