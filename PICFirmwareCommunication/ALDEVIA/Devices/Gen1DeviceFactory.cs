/*
 * Baseline Gen1 factory, also inherited unchanged by DTS100. It offers Gen1 analog and digital
 * implementers over the shared dci connection and builds one plain ProfileCalibrationModel per
 * channel.
 */
using ALDEVIA.DeviceCommunication;
using ALDEVIA.LookUpTables;

namespace ALDEVIA.Devices
{
    internal class Gen1DeviceFactory : DeviceFactory, ICreateAnalogCharacteristicImplementer, ICreateDigitalCharacteristicImplementer    {
        internal Gen1DeviceFactory(DeviceCommunicationInterface dci) : base(dci) { }

        public IAnalogCharacteristicImplementer CreateAnalogCharacteristicImplementer(ProfileCalibrationModel[] profileCalibrationModels)
        {
            return new Gen1AnalogCharacteristicImplementer(dci, profileCalibrationModels);
        }

        public IDigitalCharacteristicImplementer CreateDigitalCharacteristicImplementer(ProfileCalibrationModel[] profileCalibrationModels)
        {
            return new Gen1DigitalCharacteristicImplementer(dci, profileCalibrationModels);
        }

        /// <summary>
        /// Reads the channel count, then each channel's selected profile, and stores a new
        /// ProfileCalibrationModel(profile, channel) at that channel's index. For example, 3
        /// channels give 4 device reads and a 3-element array. No value is checked, so a 255 stays
        /// as read.
        /// </summary>
        public override ProfileCalibrationModel[] CreateProfileCalibrationModels()
        {
            int numberOfDevices = dci.GetDeviceMaximumNumberOfChannels();
            ProfileCalibrationModel[] profileCalibrationModels = new ProfileCalibrationModel[numberOfDevices];

            for (int channelNumber = 0; channelNumber < numberOfDevices; channelNumber++)
            {
                int profileNumber = dci.GetDeviceChannelSelectedProfile(channelNumber);
                profileCalibrationModels[channelNumber] = new ProfileCalibrationModel(profileNumber, channelNumber);
            }

            return profileCalibrationModels;
        }
    }
}
