/*
 * Supplies the QIA124 model's analog, temperature and analog-output implementers, plus one
 * calibration model per channel. All implementers share the factory's dci connection and the given
 * profile calibration model array. The analog-output implementer also gets QIA124-specific offset
 * and span lookup tables before it is returned.
 */
using ALDEVIA.DeviceCommunication;
using ALDEVIA.LookUpTables;


namespace ALDEVIA.Devices
{
    internal class DeviceQIA124Factory : DeviceFactory, ICreateAnalogCharacteristicImplementer, ICreateAnalogOutputCharacteristicImplementer
    {
        internal DeviceQIA124Factory(DeviceCommunicationInterface dci) : base(dci) { }

        public IAnalogCharacteristicImplementer CreateAnalogCharacteristicImplementer(ProfileCalibrationModel[] profileCalibrationModels)
        {
            return new Gen1AnalogCharacteristicImplementer(dci, profileCalibrationModels);
        }

        public ITemperatureCharacteristicImplementer CreateTemperatureCharacteristicImplementor(ProfileCalibrationModel[] profileCalibrationModels)
        {
            return new Gen1TemperatureImplementer(dci, profileCalibrationModels);
        }

        /// <summary>
        /// The QIA124 tables are attached right after construction, so a returned implementer
        /// always has both lookup tables set.
        /// </summary>
        public IAnalogOutputRangeImplementer CreateAnalogOutputRangeImplementer(ProfileCalibrationModel[] profileCalibrationModels)
        {
            IAnalogOutputRangeImplementer analogOutputImplementer = new Gen1AnalogOutputCharactersiticImplementer(dci, profileCalibrationModels);
            analogOutputImplementer.OffsetOutputRangeLUT = new QIA124OffsetOutputRangeLUT();
            analogOutputImplementer.SpanOutputRangeLUT = new QIA124SpanOutputRangeLUT();
            return analogOutputImplementer;
        }

        /// <summary>
        /// Reads the channel count, then each channel's selected profile, and wraps each pair in a
        /// DeviceQIA124ProfileCalibrationModel. For example, 2 channels mean one count read and two
        /// profile reads. Profiles are used as read, including 255.
        /// </summary>
        public override ProfileCalibrationModel[] CreateProfileCalibrationModels()
        {
            int numberOfDevices = dci.GetDeviceMaximumNumberOfChannels();
            ProfileCalibrationModel[] profileCalibrationModels = new ProfileCalibrationModel[numberOfDevices];

            for (int channelNumber = 0; channelNumber < numberOfDevices; channelNumber++)
            {
                int profileNumber = dci.GetDeviceChannelSelectedProfile(channelNumber);
                profileCalibrationModels[channelNumber] = new DeviceQIA124ProfileCalibrationModel(profileNumber, channelNumber);
            }

            return profileCalibrationModels;
        }

    }
}
