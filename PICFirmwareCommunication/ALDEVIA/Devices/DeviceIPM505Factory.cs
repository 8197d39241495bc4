/*
 * Builds the per-channel calibration models and the IPM505 model's implementers: analog, digital,
 * streaming, temperature, IO function mapping, current input, DAC output range and DAC
 * calibration. Every implementer is a Gen1 type built from the factory's dci connection and the
 * profile calibration model array it is given. Current-input creation is declared twice with
 * different return types. The public method returns a working implementer, while the
 * ICreateCurrentInputImplementer interface method throws.
 */
using ALDEVIA.DeviceCommunication;
using ALDEVIA.LookUpTables;


namespace ALDEVIA.Devices
{
    internal class DeviceIPM505Factory : DeviceFactory, ICreateDigitalCharacteristicImplementer, ICreateCurrentInputImplementer, ICreateAnalogCharacteristicImplementer
    {
        internal DeviceIPM505Factory(DeviceCommunicationInterface dci) : base(dci) { }

        public IAnalogCharacteristicImplementer CreateAnalogCharacteristicImplementer(ProfileCalibrationModel[] profileCalibrationModels)
        {
            return new Gen1AnalogCharacteristicImplementer(dci, profileCalibrationModels);
        }

        public ISupportStreamingCharacteristicImplementor CreateSupportStreamingCharacteristicImplementer(ProfileCalibrationModel[] profileCalibrationModels)
        {
            return new Gen1SupportStreamingImplementer(dci, profileCalibrationModels);
        }

        public ITemperatureCharacteristicImplementer CreateTemperatureCharacteristicImplementor(ProfileCalibrationModel[] profileCalibrationModels)
        {
            return new Gen1TemperatureImplementer(dci, profileCalibrationModels);
        }

        public ISupportIOFunctionMappingCharacteristicImplementer CreateSupportIOFunctionMappingCharacteristicImplementor(ProfileCalibrationModel[] profileCalibrationModels)
        {
            return new Gen1IOFunctionMappingImplementer(dci, profileCalibrationModels);
        }

        /// <summary>
        /// Reached through a DeviceIPM505Factory reference, this returns the
        /// ISupportCurrentInputCharacteristicImplementer form backed by
        /// Gen1CurrentInputImplementer.
        /// </summary>
        public ISupportCurrentInputCharacteristicImplementer CreateCurrentInputCharacteristicImplementer(ProfileCalibrationModel[] profileCalibrationModels)
        {
            return new Gen1CurrentInputImplementer(dci, profileCalibrationModels);
        }

        public ISupportDACOutputRangeCharacteristicImplementer CreateSupportDACOutputRangeCharacteristicImplementer(ProfileCalibrationModel[] profileCalibrationModels)
        {
            return new Gen1DACOutputRangeImplementer(dci, profileCalibrationModels);
        }

        public ISupportDACCalibrationCharacteristicImplementer CreateSupportDACCalibrationCharacteristicImplementer(ProfileCalibrationModel[] profileCalibrationModels)
        {
            return new Gen1DACCalibrationImplementer(dci, profileCalibrationModels);
        }

        public IDigitalCharacteristicImplementer CreateDigitalCharacteristicImplementer(ProfileCalibrationModel[] profileCalibrationModels)
        {
            return new Gen1DigitalCharacteristicImplementer(dci, profileCalibrationModels);
        }

        /// <summary>
        /// Makes one model per reported channel, indexed by channel number. Each takes that
        /// channel's currently selected profile as read from the device, and the values are passed
        /// through unchecked.
        /// </summary>
        public override ProfileCalibrationModel[] CreateProfileCalibrationModels()
        {
            int numberOfDevices = dci.GetDeviceMaximumNumberOfChannels();
            ProfileCalibrationModel[] profileCalibrationModels = new ProfileCalibrationModel[numberOfDevices];

            for (int channelNumber = 0; channelNumber < numberOfDevices; channelNumber++)
            {
                int profileNumber = dci.GetDeviceChannelSelectedProfile(channelNumber);
                profileCalibrationModels[channelNumber] = new DeviceIPM505ProfileCalibrationModel(profileNumber, channelNumber);
            }

            return profileCalibrationModels;
        }

        /// <summary>
        /// This is an explicit interface implementation. A caller holding the factory as
        /// ICreateCurrentInputImplementer reaches this method and gets NotSupportedException, not
        /// the public method above.
        /// </summary>
        ICurrentInputCharacteristicImplementer ICreateCurrentInputImplementer.CreateCurrentInputCharacteristicImplementer(ProfileCalibrationModel[] profileCalibrationModels)
        {
            throw new System.NotSupportedException();
        }
    }
}
