/*
 * Defines the command with code bytes 0x02, 0x41, which erases a log's note; it sends only the log
 * index as its single argument and carries no payload.
 */
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.DeviceCommands {
    internal class SetDeviceLogNoteErase : CommandBase {
        public byte LogIndex { get; set; }

        public override void InitializeProperties() {
            this._commandHigh = 0x02;
            this._commandLow = 0x41;
            this.SendSize = 6;
            this.ReceiveSize = 5;
            this.ArgumentSize = 1;
            this.PayloadSize = 0;
            this.returnValueConverter = new global::PICFirmwareCommunication.PayLoadConversion.NullConverter();
        }

        /// <summary>
        /// The index must be copied into the argument slot before the base call builds the frame.
        /// </summary>
        public override byte[] ToByteArray() {
            this._arguementData[0] = this.LogIndex;
            return base.ToByteArray();
        }
    }
}
