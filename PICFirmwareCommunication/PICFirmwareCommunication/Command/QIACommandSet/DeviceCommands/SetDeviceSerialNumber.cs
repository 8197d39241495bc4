/*
 * Defines the command with code bytes 0x02, 0x00: a 9-byte request carrying a 4-byte payload and
 * no arguments.
 */
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.DeviceCommands {
    internal class SetDeviceSerialNumber : CommandBase {
        public override void InitializeProperties() {
            this._commandHigh = 0x02;
            this._commandLow = 0x00;
            this.SendSize = 9;
            this.ReceiveSize = 5;
            this.PayloadSize = 4;
            this.ArgumentSize = 0;
        }
    }
}
