/*
 * Defines the per-channel command with code bytes 0x02, 0x11: one argument byte, a 4-byte payload,
 * a 10-byte request and a 5-byte reply.
 */
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.DeviceCommands {
    internal class SetDeviceValleyValue : CommandBase, ISupportChannel {
        public int Channel { get; set; }

        public int Value { get; set; }
        public override void InitializeProperties() {
            this._commandHigh = 0x02;
            this._commandLow = 0x11;
            this.SendSize = 10;
            this.ReceiveSize = 5;
            this.PayloadSize = 4;
            this.ArgumentSize = 1;
            this.returnValueConverter = new global::PICFirmwareCommunication.PayLoadConversion.NullConverter();
        }
    }
}
