/*
 * Supplies the QIA132 model's analog, sensor-health, temperature and analog-output implementers
 * and one calibration model per channel. Each implementer wraps the factory's dci connection and
 * the profile calibration model array passed in. The analog-output implementer also receives the
 * QIA132 offset and span lookup tables.
 */
using ALDEVIA.DeviceCommunication;
using ALDEVIA.LookUpTables;


namespace ALDEVIA.Devices
{
    internal class DeviceQIA132Factory : DeviceFactory, ICreateAnalogCharacteristicImplementer, ICreateAnalogOutputCharacteristicImplementer
    {
        internal DeviceQIA132Factory(DeviceCommunicationInterface dci) : base(dci) { }

        public IAnalogCharacteristicImplementer CreateAnalogCharacteristicImplementer(ProfileCalibrationModel[] profileCalibrationModels)
        {
            return new Gen1AnalogCharacteristicImplementer(dci, profileCalibrationModels);
        }

        public ISupportSensorHealthCharacteristicImplementer CreateSupportSensorHealthCharacteristicImplementer(ProfileCalibrationModel[] profileCalibrationModels)
        {
            return new Gen1SupportSensorHealthImplementer(dci, profileCalibrationModels);
        }

        public ITemperatureCharacteristicImplementer CreateTemperatureCharacteristicImplementer(ProfileCalibrationModel[] profileCalibrationModels)
        {
            return new Gen1TemperatureImplementer(dci, profileCalibrationModels);
        }
        /// <summary>
        /// Sets both QIA132 lookup tables on the implementer before handing it out.
        /// </summary>
        public IAnalogOutputRangeImplementer CreateAnalogOutputRangeImplementer(ProfileCalibrationModel[] profileCalibrationModels)
        {
            IAnalogOutputRangeImplementer analogOutputImplementer = new Gen1AnalogOutputCharactersiticImplementer(dci, profileCalibrationModels);
            analogOutputImplementer.OffsetOutputRangeLUT = new QIA132OffsetOutputRangeLUT();
            analogOutputImplementer.SpanOutputRangeLUT = new QIA132SpanOutputRangeLUT();
            return analogOutputImplementer;
        }

        /// <summary>
        /// The array length follows the device's reported channel count. Each slot gets a
        /// DeviceQIA132ProfileCalibrationModel with that channel's currently selected profile, read
        /// once and not checked, so a 255 is kept.
        /// </summary>
        public override ProfileCalibrationModel[] CreateProfileCalibrationModels()
        {
            int numberOfDevices = dci.GetDeviceMaximumNumberOfChannels();
            ProfileCalibrationModel[] profileCalibrationModels = new ProfileCalibrationModel[numberOfDevices];

            for (int channelNumber = 0; channelNumber < numberOfDevices; channelNumber++)
            {
                int profileNumber = dci.GetDeviceChannelSelectedProfile(channelNumber);
                profileCalibrationModels[channelNumber] = new DeviceQIA132ProfileCalibrationModel(profileNumber, channelNumber);
            }

            return profileCalibrationModels;
        }

    }
}
