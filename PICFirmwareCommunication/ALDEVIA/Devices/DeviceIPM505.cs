/*
 * Exposes one device type's profiles and channels, holding calibration loading points, sampling
 * rate, current input, DAC output range and calibration, I/O function mapping, alarms, temperature
 * and streaming. Almost every call goes to one of eight characteristic implementers, which the
 * device factory builds in the constructor from the shared ProfileCalibrationModels; the rest go
 * straight to the firmware interface behind DCI. Channel-based methods first turn the channel into
 * a profile number with GetProfileNumberForChannel, while profile-based methods use the number as
 * given. Streaming needs a pre-streaming call before data is read, because that call chooses the
 * converter from profile 0's sampling rate.
 */
using ALDEVIA.DeviceCommunication;
using ALDEVIA.LookUpTables;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;

namespace ALDEVIA.Devices
{
    /// <summary>
    /// The device class declares each capability as an interface and hands the work to a matching
    /// implementer field, so the class itself holds little state beyond the lookup tables and
    /// cached flags.
    /// </summary>
    public class DeviceIPM505 : Gen1DeviceBase,
        ISupportDigitalCharacteristics,
        ISupportIOFunctionMapping,
        ISupportAnalogCharacteristics,
        ISupportCurrentInput,
        ISupportDACOutputRange,
        ISupportTemperature,
        ISupportStreaming,
        ISupportDACCalibration
    {
        /// <summary>
        /// These implementers are set once in the constructor and never replaced, so all later
        /// calls on a device instance go to the same implementer objects.
        /// </summary>
        private IDigitalCharacteristicImplementer DigitalAttributeBase { get; set; }
        private IAnalogCharacteristicImplementer AnalogAttributeBase { get; set; }
        private ISupportStreamingCharacteristicImplementor SupportStreaming { get; set; }
        private ITemperatureCharacteristicImplementer Temperature { get; set; }
        private ISupportIOFunctionMappingCharacteristicImplementer SupportIOFunctionMapping { get; set; }
        private ISupportCurrentInputCharacteristicImplementer SupportCurrentInput { get; set; }
        private ISupportDACOutputRangeCharacteristicImplementer SupportDACOutputRange { get; set; }
        private ISupportDACCalibrationCharacteristicImplementer SupportDACCalibration { get; set; }

        /// <summary>
        /// Setting this switches the conversion service of the digital implementer, so later
        /// readings use the new mode.
        /// </summary>
        public bool UseLinearization
        {
            // Returns the cached flag only; the device or implementer is not queried, so the value
            // is whatever was last assigned, or false by default.
            get { return _useLinearization; }
            set
            {
                _useLinearization = value;
                // Without this call the cached flag and the conversion used for later readings
                // would disagree.
                DigitalAttributeBase.UpdateConversionService(_useLinearization);
            }
        }
        private bool _useLinearization;

        /// <summary>
        /// These lookup tables map between the strings shown to callers and the integer keys the
        /// firmware uses; they are passed into the implementer calls so each call uses this
        /// device's tables.
        /// </summary>
        public CommonLookUpTable ioFunctionMappingLUT { get; set; } = new IOFunctionMappingLUT();
        public CommonLookUpTable currentInputLUT { get; set; } = new CurrentInputLUT();
        public CommonLookUpTable DACOutputRangeLUT { get; set; } = new DACOutputRangeLUT();
        public CommonLookUpTable RelayModeLUT { get; set; } = new RelayModeLUT();
        public event EventHandler<CurrentInputChangedEventArgs> ChannelXCurrentInputChanged;

        /// <summary>
        /// Stays null until PreStreamingOperations or PreStreamingOperationsAsync assigns it, and
        /// each of those calls replaces it.
        /// </summary>
        private Gen1BaseStreamDataConverter streamDataConverter;

        public bool DACMaxVoltageIsEnabled
        {
            get
            {
                // Returns the value cached by the last set, without asking the device; until the
                // setter runs it is false.
                return _DACMaxVoltageIsEnabled;
            }

            set
            {
                ((IFirmwareVersion2CommunicationInterface)DCI).SetDACMaxVoltage(value ? 1 : 0);
                // The cached state is read back from the device after the write, so it shows what
                // the firmware reports and not just the requested value.
                _DACMaxVoltageIsEnabled = ((IFirmwareVersion2CommunicationInterface)DCI).GetDACMaxVoltageState() == 1;
            }
        }
        bool _DACMaxVoltageIsEnabled;

        /// <summary>
        /// The factory argument must be a DeviceIPM505Factory, or the cast throws
        /// InvalidCastException; every implementer gets the same ProfileCalibrationModels
        /// collection, so calibration changes made through one are seen by the others.
        /// </summary>
        internal DeviceIPM505(DeviceFactory factory, string serialNumber, string modelNumber) : base(factory, serialNumber, modelNumber)
        {
            var deviceFactory = (DeviceIPM505Factory)factory;
            DigitalAttributeBase = deviceFactory.CreateDigitalCharacteristicImplementer(ProfileCalibrationModels);
            AnalogAttributeBase = deviceFactory.CreateAnalogCharacteristicImplementer(ProfileCalibrationModels);
            SupportStreaming = deviceFactory.CreateSupportStreamingCharacteristicImplementer(ProfileCalibrationModels);
            Temperature = deviceFactory.CreateTemperatureCharacteristicImplementor(ProfileCalibrationModels);
            SupportIOFunctionMapping = deviceFactory.CreateSupportIOFunctionMappingCharacteristicImplementor(ProfileCalibrationModels);
            SupportCurrentInput = deviceFactory.CreateCurrentInputCharacteristicImplementer(ProfileCalibrationModels);
            SupportDACOutputRange = deviceFactory.CreateSupportDACOutputRangeCharacteristicImplementer(ProfileCalibrationModels);
            SupportDACCalibration = deviceFactory.CreateSupportDACCalibrationCharacteristicImplementer(ProfileCalibrationModels);
        }

        public IEnumerable<LoadingPoint> GetProfileXAllLoadingPointsForDirection(int profileNumber, CalibrationDirections direction)
        {
            return DigitalAttributeBase.GetAllLoadingPointsForDirection(direction, profileNumber);
        }

        public LoadingPoint GetProfileXLoadingPoint(int profileNumber, int calibrationPoint, CalibrationDirections direction)
        {
            return DigitalAttributeBase.GetLoadingPoint(calibrationPoint, direction, profileNumber);
        }

        public int GetProfileXNumberOfLoadingPoints(int profileNumber)
        {
            return DigitalAttributeBase.GetNumberOfLoadingPoints(profileNumber);
        }

        public UnitsOfMeasure GetProfileXUnitOfMeasure(int profileNumber)
        {
            return DigitalAttributeBase.GetProfileXUnitOfMeasure(profileNumber);
        }

        /// <summary>
        /// Takes one raw ADC request for the channel and turns it into a reading; channels 1 to 4
        /// use fixed formulas, and every other channel uses its profile's calibrated conversion.
        /// </summary>
        public double GetChannelXReading(int channelNumber)
        {
            var adcValue = GetChannelXNormalDataRequest(channelNumber);
            if (channelNumber == 1)
            {
                // Scales the raw value against 2147483647 with a 2.5 full scale; for example, a
                // raw value of 1073741824 gives about 0.5 × 2.5 = 1.25.
                return (double)adcValue / 2147483647u * 2.5;
            }
            else if (channelNumber == 2)
            {
                return (double)adcValue / 2147483647u * 2.5;
            }
            else if (channelNumber == 3)
            {
                return ((double)adcValue / 2147483647u * 2.5 - 2.5) * (1 / (50 * Math.Pow(10, -6))) * 0;
            }
            else if (channelNumber == 4)
            {
                return ((double)adcValue / 2147483647u * 2.5 - 2.5) * 0 * 0;
            }

            // For other channels, a profile with zero loading points has nothing to convert
            // against, so NaN is returned rather than a number.
            if (((ISupportDigitalProfileCalibrationModel)GetProfileCalibrationModel<ProfileCalibrationModel>(channelNumber)).ADCConversionService.NumberOfLoadingPoints == 0)
            {
                return double.NaN;
            }
            return ((ISupportDigitalProfileCalibrationModel)GetProfileCalibrationModel<ProfileCalibrationModel>(channelNumber)).ADCConversionService.ConvertADC(adcValue);
        }

        public List<string> GetChannelXSamplingRatePossibleValues(int channelNumber)
        {
            // The choices come from the profile model's own sampling-rate table, so they can
            // differ between models; PreStreamingOperations treats the last entry as the maximum
            // rate.
            return GetProfileCalibrationModel<DeviceIPM505ProfileCalibrationModel>(channelNumber).SamplingRateLUT.GetEntryValues();
        }

        public void SetProfileXLoadingPoint(int profileNumber, LoadingPoint loadingPoint)
        {
            DigitalAttributeBase.SetLoadingPoint(loadingPoint, profileNumber);
        }

        public void SetProfileXNumberOfLoadingPoints(int numberOfLoadingPoints, int profileNumber)
        {
            DigitalAttributeBase.SetNumberOfLoadingPoints(numberOfLoadingPoints, profileNumber);
        }

        public void SetProfileXSamplingRate(int profileNumber, string samplesPerSecond)
        {
            DigitalAttributeBase.SetProfileXSamplingRate(profileNumber, samplesPerSecond);
        }

        public void SetProfileXUnitOfMeasure(int profileNumber, UnitsOfMeasure unitOfMeasure)
        {
            DigitalAttributeBase.SetProfileXUnitOfMeasure(unitOfMeasure, profileNumber);
            // Only this profile-based setter raises a property change; SetChannelXUnitOfMeasure
            // writes the same value without one.
            RaisePropertyChanged("UnitOfMeasure");
        }

        public string GetProfileXSamplingRate(int profileNumber)
        {
            return DigitalAttributeBase.GetProfileXSamplingRate(profileNumber);
        }

        /// <summary>
        /// Channels 1 through 4 each map to a profile with the same number as a string, for example
        /// channel 3 gives "3"; any other channel, including 0 and negative numbers, gives "0".
        /// </summary>
        public override IEnumerable<string> GetAvailableProfilesForChannel(int channelNumber)
        {
            List<string> listOfProfiles = new List<string>();
            if (channelNumber >= 1 && channelNumber <= 4)
            {
                listOfProfiles.Add(channelNumber.ToString());
                return listOfProfiles;
            }

            listOfProfiles.Add("0");
            return listOfProfiles;
        }

        public void SetIOFunction(int ioNumber, string functionName)
        {
            // The device's own ioFunctionMappingLUT is passed in, so replacing that property
            // changes how function names are turned into keys.
            SupportIOFunctionMapping.SetIOFunction(ioNumber, functionName, ioFunctionMappingLUT);
        }

        public string GetIOFunctionForIONumber(int ioNumber)
        {
            return SupportIOFunctionMapping.GetIOFunctionForIONumber(ioNumber, ioFunctionMappingLUT);
        }

        public uint GetProfileXDirectionXOffset(int profileNumber, CalibrationDirections direction)
        {
            return AnalogAttributeBase.GetProfileXDirectionXOffset(profileNumber, direction);
        }

        public uint GetChannelXDirectionXOffset(int channelNumber, CalibrationDirections direction)
        {
            // Offsets and spans live on profiles, so channel-based methods translate the channel
            // first and then reuse the same profile-based calls.
            var translatedProfileNumber = GetProfileNumberForChannel(channelNumber);
            return AnalogAttributeBase.GetProfileXDirectionXOffset(translatedProfileNumber, direction);
        }

        public uint GetProfileXDirectionXSpan(int profileNumber, CalibrationDirections direction)
        {
            return AnalogAttributeBase.GetProfileXDirectionXSpan(profileNumber, direction);
        }

        public uint GetChannelXDirectionXSpan(int channelNumber, CalibrationDirections direction)
        {
            var translatedProfileNumber = GetProfileNumberForChannel(channelNumber);
            return AnalogAttributeBase.GetProfileXDirectionXSpan(translatedProfileNumber, direction);
        }

        public void SetProfileXDirectionXOffset(int profileNumber, CalibrationDirections direction, uint offset)
        {
            AnalogAttributeBase.SetProfileXDirectionXOffset(profileNumber, direction, offset);
        }

        public void SetChannelXDirectionXOffset(int channelNumber, CalibrationDirections direction, uint offset)
        {
            var translatedProfileNumber = GetProfileNumberForChannel(channelNumber);
            AnalogAttributeBase.SetProfileXDirectionXOffset(translatedProfileNumber, direction, offset);
        }

        public void SetProfileXDirectionXSpan(int profileNumber, CalibrationDirections direction, uint span)
        {
            AnalogAttributeBase.SetProfileXDirectionXSpan(profileNumber, direction, span);
        }

        public void SetChannelXDirectionXSpan(int channelNumber, CalibrationDirections directions, uint span)
        {
            var translatedProfileNumber = GetProfileNumberForChannel(channelNumber);
            AnalogAttributeBase.SetProfileXDirectionXSpan(translatedProfileNumber, directions, span);
        }

        public LoadingPoint GetChannelXLoadingPoint(int channelNumber, int calibrationPoint, CalibrationDirections direction)
        {
            var translatedProfileNumber = GetProfileNumberForChannel(channelNumber);
            return DigitalAttributeBase.GetLoadingPoint(calibrationPoint, direction, translatedProfileNumber);
        }

        public event EventHandler<IOFunctionMappingChangedEventArgs> IOFunctionMappingChanged;
        public event EventHandler DACOutputStateChanged;
        public event EventHandler<ChannelXDACOutputRangeChangedEventArgs> ChannelXDACOutputRangeChanged;
        public event EventHandler SamplingRateChanged;

        public void SetChannelXSamplingRate(int channelNumber, string samplesPerSecond)
        {
            var translatedChannel = GetProfileNumberForChannel(channelNumber);
            DigitalAttributeBase.SetProfileXSamplingRate(translatedChannel, samplesPerSecond);
            // Raised after the write has been handed to the implementer; the profile-based
            // SetProfileXSamplingRate raises no event.
            SamplingRateChanged?.Invoke(this, new EventArgs());
        }

        public string GetChannelXSamplingRate(int channelNumber)
        {
            var translatedChannel = GetProfileNumberForChannel(channelNumber);
            return DigitalAttributeBase.GetProfileXSamplingRate(translatedChannel);
        }

        public string GetChannelXCurrentInput(int channelNumber)
        {
            var translatedChannelNumber = GetProfileNumberForChannel(channelNumber);
            return SupportCurrentInput.GetChannelXCurrentInput(translatedChannelNumber, currentInputLUT);
        }

        public void SetChannelXCurrentInput(int channelNumber, string currentInput)
        {
            var translatedChannelNumber = GetProfileNumberForChannel(channelNumber);
            // The implementer gets both the raw channel number and its profile number, unlike the
            // getter, which passes only the profile number.
            SupportCurrentInput.SetChannelXCurrentInput(channelNumber, translatedChannelNumber, currentInput, currentInputLUT);
        }

        public string GetProfileXCurrentInput(int profileNumber)
        {
            return SupportCurrentInput.GetProfileXCurrentInput(profileNumber, currentInputLUT);
        }

        public void SetProfileXCurrentInput(int profileNumber, string currentInput)
        {
            SupportCurrentInput.SetProfileXCurrentInput(profileNumber, currentInput, currentInputLUT);
        }

        public string GetChannelXDACOutputRange(int channelNumber)
        {
            var translatedChannelNumber = GetProfileNumberForChannel(channelNumber);
            return SupportDACOutputRange.GetChannelXDACOutputRange(translatedChannelNumber, DACOutputRangeLUT);
        }

        public string GetProfileXDACOutputRange(int profileNumber)
        {
            return SupportDACOutputRange.GetProfileXDACOutputRange(profileNumber, DACOutputRangeLUT);
        }

        public bool DACOutputIsEnabled()
        {
            return SupportDACOutputRange.DACOutputIsEnabled();
        }

        public void SetDACOutputState(int state)
        {
            SupportDACOutputRange.SetDACOutputState(state);
        }

        public void SetChannelXDACOutputRange(int channelNumber, string outputRange)
        {
            int translatedChannelNumber = GetProfileNumberForChannel(channelNumber);
            // As with current input, the raw channel and the translated profile number are both
            // passed to the implementer.
            SupportDACOutputRange.SetChannelXDACOutputRange(channelNumber, translatedChannelNumber, outputRange, DACOutputRangeLUT);
        }

        public void SetProfileXDACOutputRange(int profileNumber, string outputRange)
        {
            SupportDACOutputRange.SetProfileXDACOutputRange(profileNumber, outputRange, DACOutputRangeLUT);
        }

        public void SetChannelXUnitOfMeasure(int channelNumber, UnitsOfMeasure value)
        {
            int translatedProfileNumber = GetProfileNumberForChannel(channelNumber);
            DigitalAttributeBase.SetProfileXUnitOfMeasure(value, translatedProfileNumber);
        }

        public UnitsOfMeasure GetChannelXUnitOfMeasure(int channelNumber)
        {
            // Channels 1 to 4 report a fixed unit without reading the profile; only other channels
            // read the unit stored on their profile.
            if (channelNumber == 1)
            {
                return UnitsOfMeasure.V;
            }
            else if (channelNumber == 2)
            {
                return UnitsOfMeasure.A;
            }
            else if (channelNumber == 3)
            {
                return UnitsOfMeasure.Ohms;
            }
            else if (channelNumber == 4)
            {
                return UnitsOfMeasure.A;
            }

            int translatedProfileNumber = GetProfileNumberForChannel(channelNumber);
            return DigitalAttributeBase.GetProfileXUnitOfMeasure(translatedProfileNumber);
        }

        public IEnumerable<LoadingPoint> GetChannelXAllLoadingPointsForDirection(int channelNumber, CalibrationDirections direction)
        {
            var translatedProfileNumber = GetProfileNumberForChannel(channelNumber);
            return DigitalAttributeBase.GetAllLoadingPointsForDirection(direction, translatedProfileNumber);
        }

        public int GetChannelXNumberOfLoadingPoints(int channelNumber)
        {
            var translatedProfileNumber = GetProfileNumberForChannel(channelNumber);
            return DigitalAttributeBase.GetNumberOfLoadingPoints(translatedProfileNumber);
        }

        public void SetChannelXNumberLoadingPoints(int channelNumber, int value)
        {
            int translatedProfileNumber = GetProfileNumberForChannel(channelNumber);
            DigitalAttributeBase.SetNumberOfLoadingPoints(value, translatedProfileNumber);
        }

        public void SetChannelXLoadingPoint(int channelNumber, LoadingPoint loadingPoint)
        {
            var translatedProfileNumber = GetProfileNumberForChannel(channelNumber);
            DigitalAttributeBase.SetLoadingPoint(loadingPoint, translatedProfileNumber);
        }

        public double GetDeviceTemperature()
        {
            return Temperature.GetDeviceTemperature();
        }

        /// <summary>
        /// The device's pre-streaming commands run first, and then the converter is chosen: if
        /// profile 0's sampling rate equals the last entry of its sampling-rate list, the max-rate
        /// converter is built with 3, otherwise the single-ADC converter with 4.
        /// </summary>
        public void PreStreamingOperations(object[] args = null)
        {
            ((IFirmwareVersion2CommunicationInterface)DCI).RunPreStreamingOperations();
            var profileModel = ((ISupportDigitalProfileCalibrationModel)GetProfileCalibrationModel<ProfileCalibrationModel>(0));
            // The comparison is an exact string match against the table's last entry.
            if (profileModel.SamplingRate == GetChannelXSamplingRatePossibleValues(0).Last())
            {
                streamDataConverter = new USB225MaxSPSStreamDataConverter(profileModel.ADCConversionService, 3, true);
            }
            else
            {
                streamDataConverter = new SingleADCStreamDataConverter(profileModel.ADCConversionService, 4, true);
            }
        }

        /// <summary>
        /// The same converter set-up as PreStreamingOperations, made before the device is switched
        /// to streaming without blocking the caller.
        /// </summary>
        public async Task PreStreamingOperationsAsync(object[] args = null)
        {
            var profileModel = ((ISupportDigitalProfileCalibrationModel)GetProfileCalibrationModel<ProfileCalibrationModel>(0));
            if (profileModel.SamplingRate == GetChannelXSamplingRatePossibleValues(0).Last())
            {
                streamDataConverter = new USB225MaxSPSStreamDataConverter(profileModel.ADCConversionService, 3, true);
            }
            else
            {
                streamDataConverter = new SingleADCStreamDataConverter(profileModel.ADCConversionService, 4, true);
            }
            // Here the converter is assigned before the awaited device call, so the field is
            // already set even if that call later fails.
            await ((IFirmwareVersion2CommunicationInterface)DCI).RunPreStreamingOperationsAsync();
        }

        public object GetStreamingData(object[] args = null)
        {
            // The args parameter is not forwarded; the implementer always gets null.
            return SupportStreaming.GetStreamingData(null);
        }

        public void PostStreamingOperations(object[] arg = null)
        {
            SupportStreaming.PostStreamingOperations(null);
        }

        /// <summary>
        /// Builds a file-based converter rather than storing one in the field, choosing the same
        /// way as the pre-streaming methods but comparing the sampling rate against the last entry
        /// of a freshly built DeviceUSB225ProEliteSamplingRateLUT.
        /// </summary>
        public StreamDataConverter GetStreamDataConverter(string rawDataFilePath, string convertedDataPath)
        {
            var profileCalibrationModel = (ISupportDigitalProfileCalibrationModel)GetProfileCalibrationModel<ProfileCalibrationModel>(0);
            var samplingRateLUT = new DeviceUSB225ProEliteSamplingRateLUT();
            string maximumSamplingRateValueFromLUT = samplingRateLUT.GetEntryValues().Last();
            if (profileCalibrationModel.SamplingRate == maximumSamplingRateValueFromLUT)
            {
                return new USB225MaxSPSStreamDataConverter(rawDataFilePath, convertedDataPath, profileCalibrationModel.ADCConversionService, 3);
            }
            else
            {
                // Unlike the max-rate branch, this converter also gets the trailing true flag,
                // matching the single-ADC converter made in PreStreamingOperations.
                return new SingleADCStreamDataConverter(rawDataFilePath, convertedDataPath, profileCalibrationModel.ADCConversionService, 4, true);
            }
        }

        public string GetChannelXAlarmXRelayMode(int channelNumber, int alarmNumber)
        {
            int translatedChannelNumber = GetProfileNumberForChannel(channelNumber);

            // The firmware returns an integer state, which RelayModeLUT turns into the string
            // shown to callers; SetChannelXAlarmXRelayMode does the reverse through the same
            // table.
            int relayModeKey = ((IFirmwareVersion2CommunicationInterface)DCI).GetProfileXAlarmXState(translatedChannelNumber, alarmNumber);
            return RelayModeLUT.DetermineValueFromKey(relayModeKey);
        }

        public void SetChannelXAlarmXRelayMode(int channelNumber, int alarmNumber, string value)
        {
            int translatedChannelNumber = GetProfileNumberForChannel(channelNumber);
            int relayModeKey = RelayModeLUT.DetermineKeyFromValue(value);
            ((IFirmwareVersion2CommunicationInterface)DCI).SetProfileXAlarmXState(translatedChannelNumber, alarmNumber, relayModeKey);
        }

        public string GetChannelXAlarmXLimit(int channelNumber, int alarmNumber)
        {
            int translatedChannelNumber = GetProfileNumberForChannel(channelNumber);

            int alarmLimitValue = ((IFirmwareVersion2CommunicationInterface)DCI).GetProfileXAlarmXLimit(translatedChannelNumber, alarmNumber);
            // Any nonzero firmware value reads as "High" and only zero reads as "Low".
            return (alarmLimitValue != 0) ? "High" : "Low";
        }

        public void SetChannelXAlarmXLimit(int channelNumber, int alarmNumber, string limit)
        {
            int translatedChannelNumber = GetProfileNumberForChannel(channelNumber);

            // Only the exact, case-sensitive string "High" gives 1; anything else, including null
            // or "high", writes 0.
            int alarmLimitValue = (limit == "High") ? 1 : 0;

            ((IFirmwareVersion2CommunicationInterface)DCI).SetProfileXAlarmXLimit(translatedChannelNumber, alarmNumber, alarmLimitValue);
        }

        public double GetChannelXAlarmXThresholdXValue(int channelNumber, int alarmNumber, int thresholdNumber)
        {
            int translatedChannelNumber = GetProfileNumberForChannel(channelNumber);
            // The firmware call uses the translated profile number, while the calibration model is
            // looked up by the channel number itself.
            var profileCalibrationModel = (ISupportDigitalProfileCalibrationModel)GetProfileCalibrationModel<ProfileCalibrationModel>(channelNumber);

            // The threshold is stored on the device as a raw ADC value and turned into a reading
            // with the same conversion used for channel readings.
            uint thresholdADC = ((IFirmwareVersion2CommunicationInterface)DCI).GetProfileXAlarmXThreshold(translatedChannelNumber, alarmNumber, thresholdNumber);
            return profileCalibrationModel.ADCConversionService.ConvertADC(thresholdADC);
        }

        public void SetChannelXAlarmXThresoldXValue(int channelNumber, int alarmNumber, int thresholdNumber, double value)
        {
            int translatedChannelNumber = GetProfileNumberForChannel(channelNumber);

            var profileCalibrationModel = (ISupportDigitalProfileCalibrationModel)GetProfileCalibrationModel<ProfileCalibrationModel>(channelNumber);
            // The profile's conversion service must be a NonLinearizationConversion; for any other
            // type the as-cast yields null and the next line throws NullReferenceException.
            NonLinearizationConversion conversionService = profileCalibrationModel.ADCConversionService as NonLinearizationConversion;

            // This reverses the reading conversion, turning the requested value into the raw ADC
            // count that the firmware compares against.
            uint thresholdADC = conversionService.GetADCFromCalculatedReading(value);

            ((IFirmwareVersion2CommunicationInterface)DCI).SetProfileXAlarmXThreshold(translatedChannelNumber, alarmNumber, thresholdADC, thresholdNumber);
        }

        public void SetChannelXDACCalibrationPoint(int channelNumber, DACCalibrationPoint point)
        {
            var translatedChannelNumber = GetProfileNumberForChannel(channelNumber);
            // The loading-point count is read from the device's digital implementer first and
            // passed in, so the DAC calibration implementer does not fetch it itself.
            var numberOfLoadingPoints = GetChannelXNumberOfLoadingPoints(channelNumber);

            SupportDACCalibration.SetChannelXDACCalibrationPoint(channelNumber, translatedChannelNumber, numberOfLoadingPoints, point);
        }

        public DACCalibrationPoint GetChannelXDACCalibrationPoint(int channelNumber, int loadingPoint, CalibrationDirections direction)
        {
            var translatedChannelNumber = GetProfileNumberForChannel(channelNumber);
            var numberOfLoadingPoints = GetChannelXNumberOfLoadingPoints(channelNumber);

            return SupportDACCalibration.GetChannelXDACCalibrationPoint(channelNumber, translatedChannelNumber, numberOfLoadingPoints, loadingPoint, direction);
        }

        public string GetChannelXDirectionXType(int channelNumber, CalibrationDirections direction)
        {
            var translatedProfileNumber = GetProfileNumberForChannel(channelNumber);
            return DigitalAttributeBase.GetProfileXDirectionType(translatedProfileNumber, direction);
        }

        /// <summary>
        /// The profile-based DAC calibration calls also look up the loading-point count first, but
        /// use the profile number directly with no channel translation.
        /// </summary>
        public void SetProfileXDACCalibrationPoint(int profileNumber, DACCalibrationPoint point)
        {
            var numberOfLoadingPoints = GetProfileXNumberOfLoadingPoints(profileNumber);
            SupportDACCalibration.SetProfileXDACCalibrationPoint(profileNumber, numberOfLoadingPoints, point);
        }

        public DACCalibrationPoint GetProfileXDACCalibrationPoint(int profileNumber, int loadingPoint, CalibrationDirections direction)
        {
            var numberOfLoadingPoints = GetProfileXNumberOfLoadingPoints(profileNumber);
            return SupportDACCalibration.GetProfileXDACCalibrationPoint(profileNumber, numberOfLoadingPoints, loadingPoint, direction);
        }

        /// <summary>
        /// Passes the new profile number on to the digital implementer so that its later calls act
        /// on that profile.
        /// </summary>
        protected override void UpdateProfileChange(int profileNumber)
        {
            DigitalAttributeBase.UpdateProfileNumber(profileNumber);
        }

        public int GetDACMaxVoltage(int channelNumber)
        {
            // The channel's current output range string is turned back into its LUT key, and both
            // the key and the table go to the DAC calibration implementer.
            var outputRange = GetChannelXDACOutputRange(channelNumber);
            var outputRangeKey = DACOutputRangeLUT.DetermineKeyFromValue(outputRange);
            return SupportDACCalibration.GetDACMaxVoltage(channelNumber, outputRangeKey, DACOutputRangeLUT);
        }

        /// <summary>
        /// Indexes ProfileCalibrationModels by the channel number itself, with no
        /// GetProfileNumberForChannel step, and sets the value on the conversion service shared
        /// with readings and alarm thresholds.
        /// </summary>
        public void SetChannelXScaleFactor(int channelNumber, double scaleFactor)
        {
            ((ISupportDigitalProfileCalibrationModel)ProfileCalibrationModels[channelNumber]).ADCConversionService.ScaleFactor = scaleFactor;
        }

        public void SetChannelXOffset(int channelNumber, double offset)
        {
            ((ISupportDigitalProfileCalibrationModel)ProfileCalibrationModels[channelNumber]).ADCConversionService.Offset = offset;
        }

        public StreamDataPoint[] GetStreamingDataConverted(object[] args = null)
        {
            // Like GetStreamingData, this always passes null to the implementer and ignores args.
            return SupportStreaming.GetStreamingDataConverted(null);
        }

        /// <summary>
        /// The remainingStreamData argument is neither read nor changed; this overload does the
        /// same as the other PostStreamingOperations.
        /// </summary>
        public void PostStreamingOperations(ref byte[] remainingStreamData)
        {
            SupportStreaming.PostStreamingOperations(null);
        }
    }
}
