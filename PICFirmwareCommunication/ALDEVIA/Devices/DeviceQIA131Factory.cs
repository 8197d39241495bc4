/*
 * Builds the QIA131's digital, analog and streaming implementers and the per-channel profile
 * models they work from. Each Create method passes the factory's communication interface and the
 * caller's model array into a new Gen1 implementer. Those implementers take a
 * ProfileCalibrationModel array such as the one CreateProfileCalibrationModels returns.
 */
using ALDEVIA.DeviceCommunication;
using ALDEVIA.LookUpTables;

namespace ALDEVIA.Devices
{
    /// <summary>
    /// Factory for the QIA131. It covers digital reading, analog offset and span, and streaming.
    /// </summary>
    internal class DeviceQIA131Factory : DeviceFactory, ICreateDigitalCharacteristicImplementer, ICreateAnalogCharacteristicImplementer
    {
        internal DeviceQIA131Factory(DeviceCommunicationInterface dci) : base(dci) { }

        public IDigitalCharacteristicImplementer CreateDigitalCharacteristicImplementer(ProfileCalibrationModel[] profileCalibrationModels)
        {
            return new Gen1DigitalCharacteristicImplementer(dci, profileCalibrationModels);
        }

        public IAnalogCharacteristicImplementer CreateAnalogCharacteristicImplementer(ProfileCalibrationModel[] profileCalibrationModels)
        {
            return new Gen1AnalogCharacteristicImplementer(dci, profileCalibrationModels);
        }

        public ISupportStreamingCharacteristicImplementor CreateSupportStreamingCharacteristicImplementer(ProfileCalibrationModel[] profileCalibrationModels)
        {
            return new Gen1SupportStreamingImplementer(dci, profileCalibrationModels);
        }

        /// <summary>
        /// One model per reported channel, using each channel's selected profile unchanged.
        /// </summary>
        public override ProfileCalibrationModel[] CreateProfileCalibrationModels()
        {
            // The reported channel count fixes the array length, so zero channels gives an empty
            // array and no profile reads.
            int numberOfDevices = dci.GetDeviceMaximumNumberOfChannels();
            ProfileCalibrationModel[] profileCalibrationModels = new ProfileCalibrationModel[numberOfDevices];

            for (int channelNumber = 0; channelNumber < numberOfDevices; channelNumber++)
            {
                // Unlike the QIA128 factory, a selected profile of 255 is kept as is, and nothing
                // is written back to the device.
                int profileNumber = dci.GetDeviceChannelSelectedProfile(channelNumber);
                // The array index equals the channel number, so entry 2 holds channel 2's model.
                profileCalibrationModels[channelNumber] = new DeviceQIA131ProfileCalibrationModel(profileNumber, channelNumber);
            }

            return profileCalibrationModels;
        }
    }
}
