/*
 * Generic USB factory variant whose only own behavior is building the calibration model.
 */
using ALDEVIA.DeviceCommunication;
using ALDEVIA.LookUpTables;

namespace ALDEVIA.Devices
{
    internal class DeviceUSB410Factory : DeviceUSBGenericFactory
    {
        internal DeviceUSB410Factory(DeviceCommunicationInterface dci) : base(dci) { }

        /// <summary>
        /// Passes channelNumber as both leading arguments and attaches the USB410 sampling-rate
        /// lookup table.
        /// </summary>
        public override ProfileCalibrationModel CreateProfileCalibrationModel(int channelNumber)
        {
            return new DeviceUSBGenericProfileCalibrationModel(channelNumber, channelNumber, new FUTEKUSB410SamplingRateLUT());
        }
    }
}
