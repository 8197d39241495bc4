/*
 * Supplies the USB220 Gen1 model's digital, shunt-with-options, streaming, temperature and TEDS
 * implementers, and exactly two calibration models. Building those models can write to the device,
 * because a channel reporting profile 255 gets a default profile set before its model is made.
 */
using ALDEVIA.DeviceCommunication;

namespace ALDEVIA.Devices
{
    internal class DeviceUSB220Gen1Factory : DeviceFactory, ICreateDigitalCharacteristicImplementer
    {
        internal DeviceUSB220Gen1Factory(DeviceCommunicationInterface dci) : base(dci) { }

        public IDigitalCharacteristicImplementer CreateDigitalCharacteristicImplementer(ProfileCalibrationModel[] profileCalibrationModels)
        {
            return new Gen1DigitalCharacteristicImplementer(dci, profileCalibrationModels);
        }

        public ISupportShuntWithOptionsCharacteristicImplementer CreateSupportShuntWithOptionsCharacteristicImplementer(ProfileCalibrationModel[] profileCalibrationModels)
        {
            return new Gen1SupportShuntWithOptionsImplementer(dci, profileCalibrationModels);
        }

        public ISupportStreamingCharacteristicImplementor CreateSupportStreamingCharacteristicImplementer(ProfileCalibrationModel[] profileCalibrationModels)
        {
            return new Gen1SupportStreamingImplementer(dci, profileCalibrationModels);
        }

        public ITemperatureCharacteristicImplementer CreateTemperatureCharacteristicImplementor(ProfileCalibrationModel[] profileCalibrationModels)
        {
            return new Gen1TemperatureImplementer(dci, profileCalibrationModels);
        }

        public ISupportTEDSCharacteristicImplementer CreateSupportTEDSCharacteristicImplementor(ProfileCalibrationModel[] profileCalibrationModels)
        {
            return new Gen1SupportTEDSImplementer(dci, profileCalibrationModels);
        }

        /// <summary>
        /// Always returns two DeviceUSB225ProfileCalibrationModel entries, for channels 0 and 1.
        /// The array size is fixed at 2, not taken from the reported channel count.
        /// </summary>
        public override ProfileCalibrationModel[] CreateProfileCalibrationModels()
        {
            int numberOfDevices = dci.GetDeviceMaximumNumberOfChannels();
            ProfileCalibrationModel[] profileCalibrationModels = new ProfileCalibrationModel[2];
            int profileNumber = dci.GetDeviceChannelSelectedProfile(0);
            // On channel 0, an unset profile of 255 becomes 0. The value is read back after the
            // write, so the model stores what the device reports.
            if (profileNumber == 255)
            {
                dci.SetDeviceChannelSelectedProfile(0, 0);
                profileNumber = dci.GetDeviceChannelSelectedProfile(0);
            }
            profileCalibrationModels[0] = new DeviceUSB225ProfileCalibrationModel(profileNumber, 0);
            int profileNumber2 = dci.GetDeviceChannelSelectedProfile(1);
            // Channel 1 falls back to profile 2, not 0. For example, if both channels report 255,
            // their models are built from the values read back after writing 0 and 2.
            if (profileNumber2 == 255)
            {
                dci.SetDeviceChannelSelectedProfile(1, 2);
                profileNumber2 = dci.GetDeviceChannelSelectedProfile(1);
            }
            profileCalibrationModels[1] = new DeviceUSB225ProfileCalibrationModel(profileNumber2, 1);
            return profileCalibrationModels;
        }
    }
}
