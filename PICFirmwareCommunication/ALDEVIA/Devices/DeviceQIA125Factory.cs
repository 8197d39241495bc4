/*
 * Supplies the QIA125 model's analog, digital, temperature and sensor-health implementers and one
 * calibration model per channel. Each implementer is built from the shared dci connection and the
 * model array passed in. Current input is declared through ICreateCurrentInputImplementer but is
 * not provided.
 */
using ALDEVIA.DeviceCommunication;
using ALDEVIA.LookUpTables;


namespace ALDEVIA.Devices
{
    internal class DeviceQIA125Factory : DeviceFactory, ICreateAnalogCharacteristicImplementer, ICreateDigitalCharacteristicImplementer, ICreateCurrentInputImplementer
    {
        internal DeviceQIA125Factory(DeviceCommunicationInterface dci) : base(dci) { }

        /// <summary>
        /// Makes one DeviceQIA125ProfileCalibrationModel per channel the device reports, holding
        /// that channel's selected profile exactly as read. The array index equals the channel
        /// number, and a channel count of 0 yields an empty array.
        /// </summary>
        public override ProfileCalibrationModel[] CreateProfileCalibrationModels()
        {
            int numberOfDevices = dci.GetDeviceMaximumNumberOfChannels();
            ProfileCalibrationModel[] profileCalibrationModels = new ProfileCalibrationModel[numberOfDevices];

            for (int channelNumber = 0; channelNumber < numberOfDevices; channelNumber++)
            {
                int profileNumber = dci.GetDeviceChannelSelectedProfile(channelNumber);
                profileCalibrationModels[channelNumber] = new DeviceQIA125ProfileCalibrationModel(profileNumber, channelNumber);
            }

            return profileCalibrationModels;
        }

        public IAnalogCharacteristicImplementer CreateAnalogCharacteristicImplementer(ProfileCalibrationModel[] profileCalibrationModels)
        {
            return new Gen1AnalogCharacteristicImplementer(dci, profileCalibrationModels);
        }

        public IDigitalCharacteristicImplementer CreateDigitalCharacteristicImplementer(ProfileCalibrationModel[] profileCalibrationModels)
        {
            return new Gen1DigitalCharacteristicImplementer(dci, profileCalibrationModels);
        }

        public ITemperatureCharacteristicImplementer CreateTemperatureCharacteristicImplementor(ProfileCalibrationModel[] profileCalibrationModels)
        {
            return new Gen1TemperatureImplementer(dci, profileCalibrationModels);
        }

        /// <summary>
        /// Always throws NotSupportedException, as on the other models that list
        /// ICreateCurrentInputImplementer.
        /// </summary>
        public ICurrentInputCharacteristicImplementer CreateCurrentInputCharacteristicImplementer(ProfileCalibrationModel[] profileCalibrationModels)
        {
            throw new System.NotSupportedException();
        }

        /// <summary>
        /// This method name ends in Implementer, while the temperature method above ends in
        /// Implementor, and callers must use each exact name.
        /// </summary>
        public ISupportSensorHealthCharacteristicImplementer CreateSupportSensorHealthCharacteristicImplementer(ProfileCalibrationModel[] profileCalibrationModels)
        {
            return new Gen1SupportSensorHealthImplementer(dci, profileCalibrationModels);
        }
    }
}
