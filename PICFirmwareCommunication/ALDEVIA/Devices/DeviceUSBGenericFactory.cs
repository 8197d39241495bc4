/*
 * Abstract base for the single-channel USB models. It provides Gen0 USB analog, digital, EEPROM
 * backup and gain implementers, all built from the shared dci connection and the given calibration
 * model array. Subclasses only define how a channel's calibration model is made, through
 * CreateProfileCalibrationModel, which CreateProfileCalibrationModels calls for each channel.
 */
using ALDEVIA.DeviceCommunication;
using ALDEVIA.LookUpTables;

namespace ALDEVIA.Devices
{
    internal abstract class DeviceUSBGenericFactory : DeviceFactory, ICreateAnalogCharacteristicImplementer, ICreateDigitalCharacteristicImplementer, ICreateGainImplementer, ICreateEEPROMBackupImplementer
    {
        internal DeviceUSBGenericFactory(DeviceCommunicationInterface dci) : base(dci) { }

        public IAnalogCharacteristicImplementer CreateAnalogCharacteristicImplementer(ProfileCalibrationModel[] profileCalibrationModels)
        {
            return new Gen0USBAnalogCharacteristicImplementer(dci, profileCalibrationModels);
        }

        public IDigitalCharacteristicImplementer CreateDigitalCharacteristicImplementer(ProfileCalibrationModel[] profileCalibrationModels)
        {
            return new Gen0USBDigtialCharacteristicImplementer(dci, profileCalibrationModels);
        }

        public IEEPROMBackupPageImplementer CreateEEPROMBackupImplementor(ProfileCalibrationModel[] profileCalibrationModels)
        {
            return new Gen0USBEEPROMBackupImplementer(dci, profileCalibrationModels);
        }

        /// <summary>
        /// This is virtual, so a subclass can supply a different gain implementer, while the other
        /// creators here are not virtual.
        /// </summary>
        public virtual ISupportGainCharacterisitcImplementer CreateGainCharacteristicImplementer(ProfileCalibrationModel[] profileCalibrationModels)
        {
            return new Gen0USBGainCharacteristicImplementer(dci, profileCalibrationModels);
        }

        /// <summary>
        /// The channel count is fixed at 1 and not read from the device. The result is therefore
        /// always a one-element array built by CreateProfileCalibrationModel(0).
        /// </summary>
        public override ProfileCalibrationModel[] CreateProfileCalibrationModels()
        {
            int numberOfDevices = 1;
            ProfileCalibrationModel[] profileCalibrationModels = new ProfileCalibrationModel[numberOfDevices];

            for (int channelNumber = 0; channelNumber < numberOfDevices; channelNumber++)
            {
                ProfileCalibrationModel profileCalibrationModel = CreateProfileCalibrationModel(channelNumber);
                profileCalibrationModels[channelNumber] = profileCalibrationModel;
            }

            return profileCalibrationModels;
        }

        /// <summary>
        /// Called only with channel 0, from the loop above. Each subclass decides the model type
        /// and the sampling-rate lookup table.
        /// </summary>
        public abstract ProfileCalibrationModel CreateProfileCalibrationModel(int channelNumber);
    }
}
