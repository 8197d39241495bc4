/*
 * Builds a device's per-channel calibration models and its Gen1 analog and digital implementers,
 * all working through the communication interface handed to the base factory. The models come from
 * asking the device for its maximum channel count, then reading each channel's selected profile in
 * turn.
 */
using ALDEVIA.DeviceCommunication;

namespace ALDEVIA.Devices.Factories.Gen1Factories {
    internal class DeviceIHH505Factory : DeviceFactory, ICreateDigitalCharacteristicImplementer, ICreateAnalogCharacteristicImplementer {
        internal DeviceIHH505Factory(DeviceCommunicationInterface dci) : base(dci) {
        }

        public IAnalogCharacteristicImplementer CreateAnalogCharacteristicImplementer(ProfileCalibrationModel[] profileCalibrationModels) {
            return new Gen1AnalogCharacteristicImplementer(this.dci, profileCalibrationModels);
        }

        public IDigitalCharacteristicImplementer CreateDigitalCharacteristicImplementer(ProfileCalibrationModel[] profileCalibrationModels) {
            return new Gen1DigitalCharacteristicImplementer(this.dci, profileCalibrationModels);
        }

        public override ProfileCalibrationModel[] CreateProfileCalibrationModels() {
            var numberOfProfiles = dci.GetDeviceMaximumNumberOfChannels();
            ProfileCalibrationModel[] profileCalibrationModels = new ProfileCalibrationModel[numberOfProfiles];
            for (int i = 0; i < numberOfProfiles; i++) {
                var profileNumber = dci.GetDeviceChannelSelectedProfile(i);
                // The array index is the channel index, and each model keeps both numbers; a count
                // of 0 gives an empty array.
                profileCalibrationModels[i] = new DeviceIPM505ProfileCalibrationModel(profileNumber, i);
            }
            return profileCalibrationModels;
        }
    }
}
