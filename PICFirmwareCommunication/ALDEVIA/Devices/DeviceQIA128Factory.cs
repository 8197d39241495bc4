/*
 * Supplies the QIA128 model's digital, temperature, streaming and gain-with-direction
 * implementers, and a calibration model per channel. Building the models can write to the device:
 * any channel reporting profile 255 is switched to profile 0 before its model is made. Calling
 * CreateProfileCalibrationModels is therefore not read-only.
 */
using ALDEVIA.DeviceCommunication;
using ALDEVIA.LookUpTables;

namespace ALDEVIA.Devices
{
    internal class DeviceQIA128Factory : DeviceFactory, ICreateDigitalCharacteristicImplementer
    {
        internal DeviceQIA128Factory(DeviceCommunicationInterface dci) : base(dci) { }

        public IDigitalCharacteristicImplementer CreateDigitalCharacteristicImplementer(ProfileCalibrationModel[] profileCalibrationModels)
        {
            return new Gen1DigitalCharacteristicImplementer(dci, profileCalibrationModels);
        }

        public ITemperatureCharacteristicImplementer CreateTemperatureCharacteristicImplementor(ProfileCalibrationModel[] profileCalibrationModels)
        {
            return new Gen1TemperatureImplementer(dci, profileCalibrationModels);
        }
        
        public ISupportStreamingCharacteristicImplementor CreateSupportStreamingCharacteristicImplementer(ProfileCalibrationModel[] profileCalibrationModels)
        {
            return new Gen1SupportStreamingImplementer(dci, profileCalibrationModels);
        }
        /// <summary>
        /// Uses Gen1GainWithDirectionImplementer, while the IAA105 factory uses the Rev0 variant.
        /// </summary>
        public ISupportGainWithDirectionCharacteristicImplementer CreateGainWithDirectionsCharacteristicImplementer(ProfileCalibrationModel[] profileCalibrationModels)
        {
            return new Gen1GainWithDirectionImplementer(dci, profileCalibrationModels);
        }

        /// <summary>
        /// The channel count comes from the device, and each channel's profile is read in turn. A
        /// 255 triggers a write-then-read for that channel only. For example, channels reporting 3
        /// and 255 give one model with 3 and one with whatever channel 1 returns after being set to
        /// 0.
        /// </summary>
        public override ProfileCalibrationModel[] CreateProfileCalibrationModels()
        {
            int numberOfDevices = dci.GetDeviceMaximumNumberOfChannels();
            ProfileCalibrationModel[] profileCalibrationModels = new ProfileCalibrationModel[numberOfDevices];

            for (int channelNumber = 0; channelNumber < numberOfDevices; channelNumber++)
            {
                int profileNumber = dci.GetDeviceChannelSelectedProfile(channelNumber);
                // When the selected profile is 255, profile 0 is written to the current channel and
                // read back from it. The value read back is then used for the current channel's
                // model.
                if(profileNumber == 255)
                {
                    dci.SetDeviceChannelSelectedProfile(channelNumber, 0);
                    profileNumber = dci.GetDeviceChannelSelectedProfile(channelNumber);
                }
                profileCalibrationModels[channelNumber] = new DeviceQIA128ProfileCalibrationModel(profileNumber, channelNumber);
            }

            return profileCalibrationModels;
        }
    }
}
