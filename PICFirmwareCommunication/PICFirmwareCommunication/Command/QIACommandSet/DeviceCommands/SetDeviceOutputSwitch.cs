/*
 * Defines the command with code bytes 0x02, 0x0C: no arguments, a one-byte payload, and no return
 * converter set here.
 */
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.DeviceCommands {
    internal class SetDeviceOutputSwitch : CommandBase {
        public override void InitializeProperties() {
            this._commandHigh = 0x02;
            this._commandLow = 0x0C;
            this.SendSize = 6;
            this.ReceiveSize = 5;
            this.PayloadSize = 1;
            this.ArgumentSize = 0;
        }
    }
}
