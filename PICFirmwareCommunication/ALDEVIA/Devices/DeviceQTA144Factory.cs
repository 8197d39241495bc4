/*
 * Supplies the QTA144 model's analog, digital, pulse-rotation and encoder-reading implementers,
 * plus one calibration model per channel. Each implementer is a Gen1 type built from the shared
 * dci connection and the given profile calibration model array. Current input is listed through
 * ICreateCurrentInputImplementer, but its creation method throws NotSupportedException.
 */
using ALDEVIA.DeviceCommunication;
using ALDEVIA.LookUpTables;

using System;

namespace ALDEVIA.Devices
{
    internal class DeviceQTA144Factory : DeviceFactory, ICreateDigitalCharacteristicImplementer, ICreateCurrentInputImplementer, ICreateAnalogCharacteristicImplementer
    {
        internal DeviceQTA144Factory(DeviceCommunicationInterface dci) : base(dci) { }

        public IAnalogCharacteristicImplementer CreateAnalogCharacteristicImplementer(ProfileCalibrationModel[] profileCalibrationModels)
        {
            return new Gen1AnalogCharacteristicImplementer(dci, profileCalibrationModels);
        }

        public IPulseRotationCharacteristicImplementer CreatePulseRotationCharacteristicImplementer(ProfileCalibrationModel[] profileCalibrationModels)
        {
            return new Gen1PulseRotationImplementer(dci, profileCalibrationModels);
        }

        public ICurrentInputCharacteristicImplementer CreateCurrentInputCharacteristicImplementer(ProfileCalibrationModel[] profileCalibrationModels)
        {
            throw new NotSupportedException();
        }

        public IDigitalCharacteristicImplementer CreateDigitalCharacteristicImplementer(ProfileCalibrationModel[] profileCalibrationModels)
        {
            return new Gen1DigitalCharacteristicImplementer(dci, profileCalibrationModels);
        }

        public ISupportEncoderReadingCharacteristicImplementer CreateSupportEncoderReadingCharacteristicImplementer(ProfileCalibrationModel[] profileCalibrationModels)
        {
            return new Gen1SupportEncoderReadingImplementer(dci, profileCalibrationModels);
        }

        /// <summary>
        /// Reads the channel count and then one selected profile per channel, storing each model at
        /// the matching index. Profile values pass straight through, with no replacement of 255.
        /// </summary>
        public override ProfileCalibrationModel[] CreateProfileCalibrationModels()
        {
            int numberOfDevices = dci.GetDeviceMaximumNumberOfChannels();
            ProfileCalibrationModel[] profileCalibrationModels = new ProfileCalibrationModel[numberOfDevices];

            for (int channelNumber = 0; channelNumber < numberOfDevices; channelNumber++)
            {
                int profileNumber = dci.GetDeviceChannelSelectedProfile(channelNumber);
                profileCalibrationModels[channelNumber] = new DeviceQTA144ProfileCalibrationModel(profileNumber, channelNumber);
            }

            return profileCalibrationModels;
        }
    }
}
