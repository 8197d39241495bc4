/*
 * Generic USB factory variant whose only own behavior is building the calibration model.
 */
using ALDEVIA.DeviceCommunication;
using ALDEVIA.LookUpTables;

namespace ALDEVIA.Devices
{
    internal class DeviceUSB520Factory : DeviceUSBGenericFactory
    {
        internal DeviceUSB520Factory(DeviceCommunicationInterface dci) : base(dci) { }

        /// <summary>
        /// Passes channelNumber as both leading arguments, with the same sampling-rate table as
        /// USB320.
        /// </summary>
        public override ProfileCalibrationModel CreateProfileCalibrationModel(int channelNumber)
        {
            return new DeviceUSBGenericProfileCalibrationModel(channelNumber, channelNumber, new FUTEKUSB220SamplingRateLUT());
        }
    }
}
