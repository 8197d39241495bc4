/*
 * Generic USB factory variant: every implementer comes from DeviceUSBGenericFactory, and only the
 * calibration model is specific here.
 */
using ALDEVIA.DeviceCommunication;
using ALDEVIA.LookUpTables;

namespace ALDEVIA.Devices
{
    internal class DeviceUSB320Factory : DeviceUSBGenericFactory
    {
        internal DeviceUSB320Factory(DeviceCommunicationInterface dci) : base(dci) { }

        /// <summary>
        /// Passes channelNumber as both leading arguments, with the same sampling-rate table as
        /// USB520.
        /// </summary>
        public override ProfileCalibrationModel CreateProfileCalibrationModel(int channelNumber)
        {
            return new DeviceUSBGenericProfileCalibrationModel(channelNumber, channelNumber, new FUTEKUSB220SamplingRateLUT());
        }
    }
}
