/*
 * Builds the per-channel calibration models and the analog, temperature, sensor-health,
 * gain-with-direction, bandwidth, shunt and analog-output implementers for the IAA105 model. Each
 * Create method pairs the factory's dci connection with a profile calibration model array, which
 * is the type CreateProfileCalibrationModels returns. The analog-output implementer is the only
 * one configured further: it receives the IAA105 offset and span lookup tables before it is
 * returned.
 */
using ALDEVIA.DeviceCommunication;
using ALDEVIA.LookUpTables;


namespace ALDEVIA.Devices
{
    internal class DeviceIAA105Factory : DeviceFactory, ICreateAnalogCharacteristicImplementer, ICreateAnalogOutputCharacteristicImplementer
    {
        internal DeviceIAA105Factory(DeviceCommunicationInterface dci) : base(dci) { }

        public IAnalogCharacteristicImplementer CreateAnalogCharacteristicImplementer(ProfileCalibrationModel[] profileCalibrationModels)
        {
            return new Gen1AnalogCharacteristicImplementer(dci, profileCalibrationModels);
        }

        public ITemperatureCharacteristicImplementer CreateTemperatureCharacteristicImplementor(ProfileCalibrationModel[] profileCalibrationModels)
        {
            return new Gen1TemperatureImplementer(dci, profileCalibrationModels);
        }

        public ISupportSensorHealthCharacteristicImplementer CreateSupportSensorHealthCharacteristicImplementor(ProfileCalibrationModel[] profileCalibrationModels)
        {
            return new Gen1SupportSensorHealthImplementer(dci, profileCalibrationModels);
        }

        public ISupportGainWithDirectionCharacteristicImplementer CreateSupportGainWithDirectionCharacteristicImplementor(ProfileCalibrationModel[] profileCalibrationModels)
        {
            // Uses the Rev0 gain-with-direction implementer here, while the QIA128 factory uses
            // Gen1GainWithDirectionImplementer.
            return new Gen1ISupportGainWithDirectionCharacterisitcImplementerRev0(dci, profileCalibrationModels);
        }

        public ISupportBandwidthCharacteristicImplementer CreateSupportBandwidthCharacteristicImplementor(ProfileCalibrationModel[] profileCalibrationModels)
        {
            return new Gen1BandwidthImplementer(dci, profileCalibrationModels);
        }
        public ISupportShuntWithOptionsCharacteristicImplementer CreateSupportShuntWithOptionsCharacteristicImplementor(ProfileCalibrationModel[] profileCalibrationModels)
        {
            return new Gen1SupportShuntWithOptionsImplementer(dci, profileCalibrationModels);
        }

        /// <summary>
        /// Both IAA105 lookup tables are set before the implementer is returned, so a caller never
        /// receives it without offset and span tables.
        /// </summary>
        public IAnalogOutputRangeImplementer CreateAnalogOutputRangeImplementer(ProfileCalibrationModel[] profileCalibrationModels)
        {
            IAnalogOutputRangeImplementer analogOutputImplementer = new Gen1AnalogOutputCharactersiticImplementer(dci, profileCalibrationModels);
            analogOutputImplementer.OffsetOutputRangeLUT = new IAA105OffsetOutputRangeLUT();
            analogOutputImplementer.SpanOutputRangeLUT = new IAA105SpanOutputRangeLUT();
            return analogOutputImplementer;
        }

        /// <summary>
        /// Makes one model per channel, indexed by channel number, each seeded with the profile the
        /// device currently reports as selected for that channel. For example, a device reporting 4
        /// channels yields entries 0 to 3, each from its own device read. A reported count of 0
        /// gives an empty array. Values are used as read, unlike the factories that replace profile
        /// 255.
        /// </summary>
        public override ProfileCalibrationModel[] CreateProfileCalibrationModels()
        {
            // The variable name says devices, but the value is the channel count, and it sizes the
            // array.
            int numberOfDevices = dci.GetDeviceMaximumNumberOfChannels();
            ProfileCalibrationModel[] profileCalibrationModels = new ProfileCalibrationModel[numberOfDevices];

            for (int channelNumber = 0; channelNumber < numberOfDevices; channelNumber++)
            {
                int profileNumber = dci.GetDeviceChannelSelectedProfile(channelNumber);
                profileCalibrationModels[channelNumber] = new DeviceIAA105ProfileCalibrationModel(profileNumber, channelNumber);
            }

            return profileCalibrationModels;
        }

    }
}
