/*
 * Defines the command with code bytes 0x02, 0x48: a 6-byte request with no arguments and a
 * one-byte payload, and a 5-byte reply with no converted value.
 */
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.DeviceCommands {
    internal class SetDeviceNumberOfDecimalPoints : CommandBase {

        public override void InitializeProperties() {
            this._commandHigh = 0x02;
            this._commandLow = 0x48;
            this.SendSize = 6;
            this.ReceiveSize = 5;
            this.PayloadSize = 1;
            this.ArgumentSize = 0;
            this.returnValueConverter = new global::PICFirmwareCommunication.PayLoadConversion.NullConverter();
        }
    }
}
