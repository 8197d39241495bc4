/*
 * Exposes a data-acquisition device's channels, profiles, alarms, DAC output, temperature and
 * streaming to callers. Most channel-based members first resolve the channel to a profile number
 * with GetProfileNumberForChannel. They then either forward to the digital or analog
 * characteristic implementer built in the constructor, or cast DCI to
 * IFirmwareVersion2CommunicationInterface and issue a firmware call. Settings shown to callers as
 * strings are translated to and from integer firmware keys through four lookup tables, and several
 * setters raise a change event once the device call returns. Streaming keeps a converter as shared
 * state: a pre-streaming call creates it from profile 0's sampling rate, GetStreamingDataConverted
 * uses it, and the ref overload of PostStreamingOperations clears it.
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
    /// Driver for the IDC250. Most calls resolve a channel to a profile number, then read or write
    /// that profile through the firmware-version-2 communication interface, mapping between display
    /// strings and firmware keys via the lookup tables.
    /// </summary>
    public class DeviceIDC250 : Gen1DeviceBase, ISupportDigitalCharacteristics, ISupportIOFunctionMapping, ISupportAnalogCharacteristics, ISupportCurrentInput, ISupportDACOutputRange, ISupportTemperature, ISupportStreaming, ISupportDACCalibration
    {

        /// <summary>
        /// Backing field for DACMaxVoltageIsEnabled. It starts false and changes only through that
        /// property's setter, so it reflects what this instance last sent, not a value read from
        /// the device.
        /// </summary>
        private bool _DACMaxVoltageIsEnabled;

        /// <summary>
        /// Null until PreStreamingOperations or PreStreamingOperationsAsync assigns it;
        /// GetStreamingDataConverted dereferences it, and the ref overload of
        /// PostStreamingOperations sets it back to null.
        /// </summary>
        private Gen1BaseStreamDataConverter streamDataConverter;

        /// <summary>
        /// Each instance starts with its own default tables, but the properties are settable, so
        /// assigning a different table changes the string-to-key mapping for every later get and
        /// set that uses it.
        /// </summary>
        public CommonLookUpTable ioFunctionMappingLUT { get; set; } = new IOFunctionMappingLUT();

        public CommonLookUpTable currentInputLUT { get; set; } = new CurrentInputLUT();

        public CommonLookUpTable DACOutputRangeLUT { get; set; } = new DACOutputRangeLUT();

        /// <summary>
        /// Used only by the alarm relay-mode get and set, which map between relay-mode strings and
        /// the firmware's alarm state key.
        /// </summary>
        public CommonLookUpTable RelayModeLUT { get; set; } = new RelayModeLUT();

        /// <summary>
        /// Raised only by SetChannelXCurrentInput; SetProfileXCurrentInput writes the same firmware
        /// setting without raising it.
        /// </summary>
        public event EventHandler<CurrentInputChangedEventArgs> ChannelXCurrentInputChanged;

        internal DeviceIDC250(DeviceFactory factory, string serialNumber, string modelNumber) : base(factory, serialNumber, modelNumber)
        {
            // The factory is cast with "as", so any factory that is not a DeviceIPM505Factory
            // gives null and the next line throws.
            var factoryCast = factory as DeviceIPM505Factory;

            // Both implementers are built from the same ProfileCalibrationModels collection the
            // base class holds, which the reading, streaming and scale-factor methods below also
            // read directly.
            DigitalAttributeBase = factoryCast.CreateDigitalCharacteristicImplementer(this.ProfileCalibrationModels);
            AnalogAttributeBase = factoryCast.CreateAnalogCharacteristicImplementer(this.ProfileCalibrationModels);
        }
        /// <summary>
        /// Assigned only in the constructor; the calibration, unit, loading-point and sampling-rate
        /// members delegate to these two rather than to DCI.
        /// </summary>
        private IDigitalCharacteristicImplementer DigitalAttributeBase { get; set; }
        private IAnalogCharacteristicImplementer AnalogAttributeBase { get; set; }

        /// <summary>
        /// Setting this switches the conversion service of the digital implementer, so later
        /// readings use the new mode.
        /// </summary>
        public bool UseLinearization
        {
            // Returns the cached flag only. It is separate from the per-profile linearization
            // state that SetChannelXLineriazationState writes to the firmware.
            get { return _useLinearization; }
            set
            {
                _useLinearization = value;
                DigitalAttributeBase.UpdateConversionService(_useLinearization);
            }
        }
        private bool _useLinearization;

        /// <summary>
        /// The setter sends the value to the device before updating the cached field, so if the
        /// send throws, the cached value is left unchanged. The getter only returns the cache and
        /// never queries the device.
        /// </summary>
        public bool DACMaxVoltageIsEnabled
        {
            get => _DACMaxVoltageIsEnabled;
            set
            {
                (DCI as IFirmwareVersion2CommunicationInterface).SetDACMaxVoltage((value == true) ? 1 : 0);
                _DACMaxVoltageIsEnabled = value;

            }
        }

        /// <summary>
        /// The ProfileX members take a profile number directly, while the ChannelX members further
        /// down resolve a channel to its profile first and then make the same call.
        /// </summary>
        public IEnumerable<LoadingPoint> GetProfileXAllLoadingPointsForDirection(int profileNumber, CalibrationDirections direction)
        {
            // The implementer takes direction first and profile last, the reverse of this method's
            // own parameter order.
            return DigitalAttributeBase.GetAllLoadingPointsForDirection(direction, profileNumber);
        }

        public LoadingPoint GetProfileXLoadingPoint(int profileNumber, int calibrationPoint, CalibrationDirections direction)
        {
            return DigitalAttributeBase.GetLoadingPoint(calibrationPoint, direction, profileNumber);
        }

        /// <summary>
        /// The bool is sent to the firmware as 1 for true and 0 for false.
        /// </summary>
        public void SetChannelXLineriazationState(int channelNumber, bool enabled)
        {
            int profileNumber = this.GetProfileNumberForChannel(channelNumber);
            (DCI as IFirmwareVersion2CommunicationInterface).SetProfileXLinearizationState(profileNumber, (enabled == true) ? 1 : 0);
        }

        /// <summary>
        /// Returns the firmware's integer state unchanged, so callers get 1 or 0 here while the
        /// setter takes a bool.
        /// </summary>
        public int GetChannelXLinearizationState(int channelNumber)
        {
            int profileNumber = this.GetProfileNumberForChannel(channelNumber);
            return (DCI as IFirmwareVersion2CommunicationInterface).GetProfileXLinearizationState(profileNumber);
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
        /// The channel number is compared directly to pick a formula and is not mapped to a profile
        /// first; the raw count comes from GetChannelXNormalDataRequest before any branch runs.
        /// </summary>
        public double GetChannelXReading(int channelNumber)
        {
            uint value = GetChannelXNormalDataRequest(channelNumber);

            if (channelNumber == 1)
            {
                // Channels 1 and 2 return volts from full scale, not a calibration model: the raw
                // count divided by 2147483647 (2^31 - 1) times 2.5, so 1073741824 gives about
                // 1.25. The division runs in float, so low bits of large counts are lost.
                return (value / 2147483647.0f) * 2.5;
            }
            else if (channelNumber == 2)
            {
                // Same full-scale formula as channel 1; only the unit reported by
                // GetChannelXUnitOfMeasure differs, A instead of V.
                return (value / 2147483647.0f) * 2.5;
            }
            else if (channelNumber == 3)
            {
                // Channels 3 and 4 first shift the scaled count down by 2.5, so a raw 2147483647
                // maps to 0 and a raw 0 to -2.5, before their own scaling.
                double i = ((value / 2147483647.0f) * 2.5 - 2.5);
                // The trailing multiply by zero makes this channel always return 0 (or -0),
                // whatever the raw count.
                return i * (1/(50*Math.Pow(10, -6)))*0;
            }
            else if(channelNumber == 4)
            {
                double i = ((value / 2147483647.0f) * 2.5 - 2.5);
                // As with channel 3, the multiply by zero makes the returned value always 0.
                return i * 0.1 * 0;
            }

            // Only channels outside 1 to 4 reach the calibration model path below.
            var channelModel = this.GetProfileCalibrationModel<ProfileCalibrationModel>(channelNumber) as ISupportDigitalProfileCalibrationModel;
            // A model with no loading points cannot convert, so NaN is returned instead of calling
            // ConvertADC.
            if (channelModel.ADCConversionService.NumberOfLoadingPoints == 0)
            {
                return double.NaN;
            }
            // The unsigned raw count is passed unchanged to the model's conversion service, the
            // same service that converts alarm thresholds read from the device.
            return channelModel.ADCConversionService.ConvertADC(value);
        }

        public List<string> GetChannelXSamplingRatePossibleValues(int channelNumber)
        {
            // The generic lookup asks for a DeviceIPM505ProfileCalibrationModel. The entries come
            // back in table order, and the streaming setup relies on this by treating the last
            // entry as the fastest rate.
            return this.GetProfileCalibrationModel<DeviceIPM505ProfileCalibrationModel>(channelNumber).SamplingRateLUT.GetEntryValues();
        }

        public void SetProfileXLoadingPoint(int profileNumber, LoadingPoint loadingPoint)
        {
            DigitalAttributeBase.SetLoadingPoint(loadingPoint, profileNumber);
        }

        /// <summary>
        /// The implementer takes the count first and the profile second, matching this method's
        /// order but not that of SetChannelXNumberLoadingPoints.
        /// </summary>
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
            // Only this profile variant raises a property change; SetChannelXUnitOfMeasure writes
            // the same setting without one.
            RaisePropertyChanged("UnitOfMeasure");
        }

        public string GetProfileXSamplingRate(int profileNumber)
        {
            return DigitalAttributeBase.GetProfileXSamplingRate(profileNumber);
        }

        public override IEnumerable<string> GetAvailableProfilesForChannel(int channelNumber)
        {
            List<string> list = new List<string>();

            // Channels 1 to 4 each have exactly one profile, named by their own number. Any other
            // channel gets "0" plus "5" to "14"; Enumerable.Range(5, 10) means start 5, count 10.
            if (channelNumber < 1 || channelNumber > 4)
            {
                list.Add("0");
                var vals = Enumerable.Range(5, 10).Select(x => x.ToString()).ToList();
                list.AddRange(vals);
            }
            else
            {
                list.Add(channelNumber.ToString());
            }

          
            // Example: channel 2 gives the single entry "2", while channel 0 or channel 7 gives
            // eleven entries: "0", then "5" through "14".
            return list;
        }

        /// <summary>
        /// The function name is turned into a firmware key before the write. The event carries only
        /// the IO number, so a listener has to call GetIOFunctionForIONumber to learn the new
        /// function.
        /// </summary>
        public void SetIOFunction(int ioNumber, string functionName)
        {
            (DCI as IFirmwareVersion2CommunicationInterface).SDDIF(ioNumber, ioFunctionMappingLUT.DetermineKeyFromValue(functionName));
            IOFunctionMappingChanged?.Invoke(this, new IOFunctionMappingChangedEventArgs() { IONumber = ioNumber });
        }

        public string GetIOFunctionForIONumber(int ioNumber)
        {
            // The firmware returns an integer key, which is mapped back to the function name
            // through the same table the setter uses.
            int value = (DCI as IFirmwareVersion2CommunicationInterface).GDDIF(ioNumber);
            return ioFunctionMappingLUT.DetermineValueFromKey(value);
        }

        public uint GetProfileXDirectionXOffset(int profileNumber, CalibrationDirections direction)
        {
            return AnalogAttributeBase.GetProfileXDirectionXOffset(profileNumber, direction);
        }

        /// <summary>
        /// Differs from GetProfileXDirectionXOffset only in resolving the profile number first;
        /// offsets and spans are raw unsigned values, not converted readings.
        /// </summary>
        public uint GetChannelXDirectionXOffset(int channelNumber, CalibrationDirections direction)
        {
            int profileNumber = GetProfileNumberForChannel(channelNumber);
            return AnalogAttributeBase.GetProfileXDirectionXOffset(profileNumber, direction);
        }

        public uint GetProfileXDirectionXSpan(int profileNumber, CalibrationDirections direction)
        {
            return AnalogAttributeBase.GetProfileXDirectionXSpan(profileNumber, direction);
        }

        public uint GetChannelXDirectionXSpan(int channelNumber, CalibrationDirections direction)
        {
            int profileNumber = GetProfileNumberForChannel(channelNumber);
            return AnalogAttributeBase.GetProfileXDirectionXSpan(profileNumber, direction);
        }

        public void SetProfileXDirectionXOffset(int profileNumber, CalibrationDirections direction, uint offset)
        {
            AnalogAttributeBase.SetProfileXDirectionXOffset(profileNumber, direction, offset);
        }

        /// <summary>
        /// The channel-based setter writes to whichever profile the channel currently maps to, so
        /// changing the channel's profile later points it at different offset and span values.
        /// </summary>
        public void SetChannelXDirectionXOffset(int channelNumber, CalibrationDirections direction, uint offset)
        {
            int profileNumber = GetProfileNumberForChannel(channelNumber);
            AnalogAttributeBase.SetProfileXDirectionXOffset(profileNumber, direction, offset);
        }

        public void SetProfileXDirectionXSpan(int profileNumber, CalibrationDirections direction, uint span)
        {
            AnalogAttributeBase.SetProfileXDirectionXSpan(profileNumber, direction, span);
        }

        public void SetChannelXDirectionXSpan(int channelNumber, CalibrationDirections directions, uint span)
        {
            int profileNumber = GetProfileNumberForChannel(channelNumber);
            AnalogAttributeBase.SetProfileXDirectionXSpan(profileNumber, directions, span);
        }

        public LoadingPoint GetChannelXLoadingPoint(int channelNumber, int calibrationPoint, CalibrationDirections direction)
        {
            int profileNumber = GetProfileNumberForChannel(channelNumber);
            return DigitalAttributeBase.GetLoadingPoint(calibrationPoint, direction, profileNumber);
        }

        /// <summary>
        /// SamplingRateChanged is raised only by SetChannelXSamplingRate, DACOutputStateChanged
        /// only by SetDACOutputState, and ChannelXDACOutputRangeChanged only by
        /// SetChannelXDACOutputRange. The matching profile-based setters raise nothing.
        /// </summary>
        public event EventHandler<IOFunctionMappingChangedEventArgs> IOFunctionMappingChanged;
        public event EventHandler DACOutputStateChanged;
        public event EventHandler<ChannelXDACOutputRangeChangedEventArgs> ChannelXDACOutputRangeChanged;
        public event EventHandler SamplingRateChanged;

        public void SetChannelXSamplingRate(int channelNumber, string samplesPerSecond)
        {
            int profileNumber = GetProfileNumberForChannel(channelNumber);
            DigitalAttributeBase.SetProfileXSamplingRate(profileNumber, samplesPerSecond);
            // The event carries empty arguments, so listeners must read the new rate back with
            // GetChannelXSamplingRate.
            SamplingRateChanged?.Invoke(this, new EventArgs());
        }

        public string GetChannelXSamplingRate(int channelNumber)
        {
            int profileNumber = GetProfileNumberForChannel(channelNumber);
            return DigitalAttributeBase.GetProfileXSamplingRate(profileNumber);
        }

        public string GetChannelXCurrentInput(int channel)
        {
            int profileNumber = GetProfileNumberForChannel(channel);
            // The firmware returns a numeric key, which is mapped to its display string.
            return currentInputLUT.DetermineValueFromKey((DCI as IFirmwareVersion2CommunicationInterface).GetProfileXCurrentInput(profileNumber));
        }

        public void SetChannelXCurrentInput(int channel, string currentInput)
        {
            var profileNumber = GetProfileNumberForChannel(channel);
            // The key is looked up before the firmware call, and the event is raised only after
            // the write returns, carrying the channel number rather than the profile number.
            int key = currentInputLUT.DetermineKeyFromValue(currentInput);
            (DCI as IFirmwareVersion2CommunicationInterface).SetProfileXCurrentInput(profileNumber, key);
            ChannelXCurrentInputChanged?.Invoke(this, new CurrentInputChangedEventArgs() { ChannelNumber = channel});
        }

        /// <summary>
        /// Reads the same firmware setting as GetChannelXCurrentInput, but the caller supplies the
        /// profile number directly.
        /// </summary>
        public string GetProfileXCurrentInput(int profile)
        {
            return currentInputLUT.DetermineValueFromKey(
                (DCI as IFirmwareVersion2CommunicationInterface).GetProfileXCurrentInput(profile));
        }

        /// <summary>
        /// Writes the setting without raising ChannelXCurrentInputChanged.
        /// </summary>
        public void SetProfileXCurrentInput(int profile, string currentInput)
        {
            var key = currentInputLUT.DetermineKeyFromValue(currentInput);
            (DCI as IFirmwareVersion2CommunicationInterface).SetProfileXCurrentInput(profile, key);
        }

        public string GetChannelXDACOutputRange(int channel)
        {
            int profileNumber = GetProfileNumberForChannel(channel);
            // The firmware returns a range key, which is mapped to its display string through
            // DACOutputRangeLUT.
            return DACOutputRangeLUT.DetermineValueFromKey(
                (DCI as IFirmwareVersion2CommunicationInterface).GetProfileXDACOutputRange(profileNumber));
        }

        public string GetProfileXDACOutputRange(int profile)
        {
            return DACOutputRangeLUT.DetermineValueFromKey(
                (DCI as IFirmwareVersion2CommunicationInterface).GetProfileXDACOutputRange(profile));
        }

        /// <summary>
        /// Only a firmware state of exactly 1 counts as enabled; 0 or any other value gives false.
        /// </summary>
        public bool DACOutputIsEnabled()
        {
            return ((DCI as IFirmwareVersion2CommunicationInterface).GetDACOutputState() == 1) ? true : false;
        }

        /// <summary>
        /// The integer state is sent as given, with no range check here, and the event is raised
        /// after every call, whatever the value.
        /// </summary>
        public void SetDACOutputState(int state)
        {
            (DCI as IFirmwareVersion2CommunicationInterface).SetDACOutputState(state);
            DACOutputStateChanged?.Invoke(this, new EventArgs());

        }

        public void SetChannelXDACOutputRange(int channel, string outputRange)
        {
            int profileNumber = GetProfileNumberForChannel(channel);
            // The range string is turned into its key before the write, and the event is raised
            // only after the device call returns.
            int key = DACOutputRangeLUT.DetermineKeyFromValue(outputRange);
            (DCI as IFirmwareVersion2CommunicationInterface).SetProfileXDACOutputRange(profileNumber, key);
            ChannelXDACOutputRangeChanged?.Invoke(this, new ChannelXDACOutputRangeChangedEventArgs() { ChannelNumber = channel });
        }

        public void SetProfileXDACOutputRange(int profile, string outputRange)
        {
            // Writes the range without raising ChannelXDACOutputRangeChanged.
            int key = DACOutputRangeLUT.DetermineKeyFromValue(outputRange);
            (DCI as IFirmwareVersion2CommunicationInterface).SetProfileXDACOutputRange(profile, key);
        }

        public void SetChannelXUnitOfMeasure(int channelNumber, UnitsOfMeasure value)
        {
            int profileNumber = GetProfileNumberForChannel(channelNumber);
            // Stores the unit on the channel's profile without raising a property change. For
            // channels 1 to 4 the getter below ignores it.
            DigitalAttributeBase.SetProfileXUnitOfMeasure(value, profileNumber);
        }

        /// <summary>
        /// Channels 1 to 4 have fixed units and never consult the stored profile unit, so a call to
        /// SetChannelXUnitOfMeasure on them does not change what is returned here.
        /// </summary>
        public UnitsOfMeasure GetChannelXUnitOfMeasure(int channelNumber)
        {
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

            // Channels outside 1 to 4 report whatever unit is stored on their current profile.
            int profileNumber = GetProfileNumberForChannel(channelNumber);
            return DigitalAttributeBase.GetProfileXUnitOfMeasure(profileNumber);
        }

        public IEnumerable<LoadingPoint> GetChannelXAllLoadingPointsForDirection(int channelNumber, CalibrationDirections direction)
        {
            int profileNumber = GetProfileNumberForChannel(channelNumber);
            return DigitalAttributeBase.GetAllLoadingPointsForDirection(direction, profileNumber);
        }

        public int GetChannelXNumberOfLoadingPoints(int channelNumber)
        {
            int profileNumber = GetProfileNumberForChannel(channelNumber);
            // The DAC calibration-point methods below also call this to get the loading-point
            // count they pass to the firmware.
            return DigitalAttributeBase.GetNumberOfLoadingPoints(profileNumber);
        }

        public void SetChannelXNumberLoadingPoints(int channelNumber, int value)
        {
            int profileNumber = GetProfileNumberForChannel(channelNumber);
            // The implementer takes the count first and the profile second.
            DigitalAttributeBase.SetNumberOfLoadingPoints(value, profileNumber);
        }

        public void SetChannelXLoadingPoint(int channelNumber, LoadingPoint loadingPoint)
        {
            int profileNumber = GetProfileNumberForChannel(channelNumber);
            DigitalAttributeBase.SetLoadingPoint(loadingPoint, profileNumber);
        }

        public double GetDeviceTemperature()
        {
            // Returns the firmware's board temperature reading as given, with no conversion here.
            return (DCI as IFirmwareVersion2CommunicationInterface).GetBoardTemperatureReading();
        }

        public void PreStreamingOperations(object[] args = null)
        {
            (DCI as IFirmwareVersion2CommunicationInterface).RunPreStreamingOperations();
            // Streaming setup keys off profile 0's sampling rate. The fastest (last) rate uses the
            // max-rate converter with argument 3, and every other rate uses the single-ADC
            // converter with 4.
            var profileModel = this.GetProfileCalibrationModel<ProfileCalibrationModel>(0) as ISupportDigitalProfileCalibrationModel;
            // This is a string comparison between the model's current rate and the last entry of
            // the rate table, which is read through the DeviceIPM505ProfileCalibrationModel lookup
            // for index 0.
            if (profileModel.SamplingRate == this.GetChannelXSamplingRatePossibleValues(0).Last())
            {
                this.streamDataConverter = new USB225MaxSPSStreamDataConverter(profileModel.ADCConversionService, 3, true);

            }
            else
            {
                this.streamDataConverter = new SingleADCStreamDataConverter(profileModel.ADCConversionService, 4, true);
            }
        }

        /// <summary>
        /// The same converter set-up as PreStreamingOperations, made before the device is switched
        /// to streaming without blocking the caller.
        /// </summary>
        public async Task PreStreamingOperationsAsync(object[] args = null)
        {
            // Unlike the synchronous version, the converter is built before the device is told to
            // prepare. If the model lookup or cast throws, no firmware call has yet been made.
            var profileModel = this.GetProfileCalibrationModel<ProfileCalibrationModel>(0) as ISupportDigitalProfileCalibrationModel;
            if (profileModel.SamplingRate == this.GetChannelXSamplingRatePossibleValues(0).Last())
            {
                this.streamDataConverter = new USB225MaxSPSStreamDataConverter(profileModel.ADCConversionService, 3, true);
            }
            else
            {
                this.streamDataConverter = new SingleADCStreamDataConverter(profileModel.ADCConversionService, 4, true);
            }
            // The device's pre-streaming command runs last and is awaited, so the returned task
            // completes only after the firmware call finishes.
            await (DCI as IFirmwareVersion2CommunicationInterface).RunPreStreamingOperationsAsync();
        }

        public object GetStreamingData(object[] args = null)
        {
            // Returns the raw buffer as an object with no parsing. The caller gets bytes that
            // streamDataConverter has not seen.
            return (DCI as IFirmwareVersion2CommunicationInterface).ReadBufferData();
        }

        /// <summary>
        /// This overload discards whatever RunPostStreamingOperations returns and leaves
        /// streamDataConverter set, unlike the ref overload below.
        /// </summary>
        public void PostStreamingOperations(object[] arg = null)
        {
            (DCI as IFirmwareVersion2CommunicationInterface).RunPostStreamingOperations();
        }

        /// <summary>
        /// Builds a file-to-file converter from the given paths on each call. It is returned to the
        /// caller and never stored in streamDataConverter.
        /// </summary>
        public StreamDataConverter GetStreamDataConverter(string rawDataFilePath, string convertedDataPath)
        {
            var profileModel = this.GetProfileCalibrationModel<ProfileCalibrationModel>(0) as ISupportDigitalProfileCalibrationModel;

            // The fastest rate is the last entry of the profile's own table, as in
            // PreStreamingOperations, so both paths choose the same converter.
            var fastestSamplingRateName = profileModel.SamplingRateLUT.GetEntryValues().Last();

            if (profileModel.SamplingRate == fastestSamplingRateName)
            {
                // The file-based max-rate converter is built without the trailing bool argument
                // that the single-ADC converter receives.
                return new USB225MaxSPSStreamDataConverter(rawDataFilePath, convertedDataPath,
                    profileModel.ADCConversionService, 3);
            }
            else
            {


                return new SingleADCStreamDataConverter(rawDataFilePath, convertedDataPath,
                    profileModel.ADCConversionService, 4, true);
            }
        }

        public string GetChannelXAlarmXRelayMode(int channelNumber, int alarmNumber)
        {
            int profileNumber = GetProfileNumberForChannel(channelNumber);
            // The firmware's alarm state key is mapped to its relay-mode string.
            int result = (DCI as IFirmwareVersion2CommunicationInterface).GetProfileXAlarmXState(profileNumber, alarmNumber);
            return RelayModeLUT.DetermineValueFromKey(result);
        }

        public void SetChannelXAlarmXRelayMode(int channelNumber, int alarmNumber, string value)
        {
            int profileNumber = GetProfileNumberForChannel(channelNumber);
            // The relay-mode string is turned into its key before the write, through the same
            // table the getter uses.
            int key = RelayModeLUT.DetermineKeyFromValue(value);
            (DCI as IFirmwareVersion2CommunicationInterface).SetProfileXAlarmXState(profileNumber, alarmNumber, key);
        }

        public string GetChannelXAlarmXLimit(int channelNumber, int alarmNumber)
        {
            int profileNumber = GetProfileNumberForChannel(channelNumber);
            // Firmware value 0 means "Low"; any other value means "High".
            if ((DCI as IFirmwareVersion2CommunicationInterface).GetProfileXAlarmXLimit(profileNumber, alarmNumber) == 0)
            {
                return "Low";
            }
            else
            {
                return "High";
            }
        }

        public void SetChannelXAlarmXLimit(int channelNumber, int alarmNumber, string limit)
        {
            int profileNumber = GetProfileNumberForChannel(channelNumber);
            // Any string other than exactly "High", case included, is stored as Low (0).
            int limitKey = (limit == "High") ? 1 : 0;
            (DCI as IFirmwareVersion2CommunicationInterface).SetProfileXAlarmXLimit(profileNumber, alarmNumber, limitKey);
        }

        public double GetChannelXAlarmXThresholdXValue(int channelNumber, int alarmNumber, int thresholdNumber)
        {
            int profileNumber = GetProfileNumberForChannel(channelNumber);
            // The firmware call uses the resolved profile number, while the calibration model used
            // for conversion is looked up by channel number.
            var profileModel = this.GetProfileCalibrationModel<ProfileCalibrationModel>(channelNumber)
                as ISupportDigitalProfileCalibrationModel;
            // The threshold comes back as a raw unsigned count, in the same units as a live
            // reading's raw count.
            uint result = (DCI as IFirmwareVersion2CommunicationInterface).GetProfileXAlarmXThreshold(profileNumber, alarmNumber, thresholdNumber);
            // The raw threshold is converted with the channel's ADC model, as live readings are.
            return profileModel.ADCConversionService.ConvertADC(result);
        }

        public void SetChannelXAlarmXThresholdXValue(int channelNumber, int alarmNumber, int thresholdNumber, double value)
        {
            int profileNumber = GetProfileNumberForChannel(channelNumber);
            // As in the getter, the firmware call uses the profile number while the model is
            // looked up by channel number.
            var profileModel = this.GetProfileCalibrationModel<ProfileCalibrationModel>(channelNumber)
                as ISupportDigitalProfileCalibrationModel;


            // The reverse conversion needs the conversion service to be a
            // NonLinearizationConversion. With any other type, the "as" cast gives null and this
            // line throws.
            uint convertedToSend = (profileModel.ADCConversionService as NonLinearizationConversion).GetADCFromCalculatedReading(value);
            (DCI as IFirmwareVersion2CommunicationInterface).SetProfileXAlarmXThreshold(profileNumber, alarmNumber, convertedToSend, thresholdNumber);
        }

        public void SetChannelXDACCalibrationPoint(int channel, DACCalibrationPoint point)
        {
            int profileNumber = GetProfileNumberForChannel(channel);
            // The current loading-point count is passed along, since the firmware call takes it
            // together with the point index.
            int numberOfLoadingPoints = GetChannelXNumberOfLoadingPoints(channel);
            (DCI as IFirmwareVersion2CommunicationInterface).SetProfileXDigitalToAnalogCalibrationValueAtPointX(point.BitCount, point.PointIndex, profileNumber, point.Direction, numberOfLoadingPoints);
        }

        /// <summary>
        /// Mirrors the setter: the firmware read also takes the channel's current loading-point
        /// count together with the point index and direction.
        /// </summary>
        public DACCalibrationPoint GetChannelXDACCalibrationPoint(int channel, int loadingPoint, CalibrationDirections direction)
        {
            int profileNumber = GetProfileNumberForChannel(channel);
            int numberOfLoadingPoints = GetChannelXNumberOfLoadingPoints(channel);

            return (DCI as IFirmwareVersion2CommunicationInterface).GetDACCalibrationPoint(loadingPoint, direction, profileNumber, numberOfLoadingPoints);
        }


        public string GetChannelXDirectionXType(int channelNumber, CalibrationDirections direction)
        {
            int profileNumber = GetProfileNumberForChannel(channelNumber);
            // The direction type comes from the digital implementer for the resolved profile, with
            // no firmware call made here.
            return DigitalAttributeBase.GetProfileXDirectionType(profileNumber, direction);
        }

        public void SetProfileXDACCalibrationPoint(int profileNumber, DACCalibrationPoint point)
        {
            // Same as SetChannelXDACCalibrationPoint, but the loading-point count is read by
            // profile number, so no channel mapping is involved.
            int numberOfLoadingPoints = GetProfileXNumberOfLoadingPoints(profileNumber);
            (DCI as IFirmwareVersion2CommunicationInterface).SetProfileXDigitalToAnalogCalibrationValueAtPointX(point.BitCount, point.PointIndex, profileNumber, point.Direction, numberOfLoadingPoints);
        }

        public DACCalibrationPoint GetProfileXDACCalibrationPoint(int profileNumber, int loadingPoint, CalibrationDirections direction)
        {
            int numberOfLoadingPoints = GetProfileXNumberOfLoadingPoints(profileNumber);

            return (DCI as IFirmwareVersion2CommunicationInterface).GetDACCalibrationPoint(loadingPoint, direction, profileNumber, numberOfLoadingPoints);
        }

        public int GetChannelXAveragingWeight(int channelNumber)
        {
            int profileNumber = this.GetProfileNumberForChannel(channelNumber);
            // The weight is returned as the firmware's integer, with no scaling or lookup.
            return (this.DCI as IFirmwareVersion2CommunicationInterface).GetProfileXAveragingWeight(profileNumber);
        }

        public void SetChannelXAveragingWeight(int channelNumber, int weight)
        {
            int profileNumber = this.GetProfileNumberForChannel(channelNumber);
            (this.DCI as IFirmwareVersion2CommunicationInterface).SetProfileXAveragingWeight(profileNumber, weight);
        }

        public int GetChannelXAveragingState(int channelNumber)
        {
            int profileNumber = this.GetProfileNumberForChannel(channelNumber);
            // Returns the firmware's integer averaging state unchanged; the setter below likewise
            // sends an int, not a bool.
            return (this.DCI as IFirmwareVersion2CommunicationInterface).GetProfileXAveragingState(profileNumber);
        }

        public void SetChannelXAveragingState(int channelNumber, int state)
        {
            int profileNumber = this.GetProfileNumberForChannel(channelNumber);
            (this.DCI as IFirmwareVersion2CommunicationInterface).SetProfileXAveragingState(profileNumber, state);
        }

        protected override void UpdateProfileChange(int profileNumber)
        {
            // Only the digital implementer is given the new profile number; the analog implementer
            // receives no update here.
            DigitalAttributeBase.UpdateProfileNumber(profileNumber);
        }

        public int GetDACMaxVoltage(int channelNumber)
        {
            // The current range string is read back from the device and mapped to its key to look
            // up the maximum voltage, so this costs a device round trip.
            var rangeKey = DACOutputRangeLUT.DetermineKeyFromValue(GetChannelXDACOutputRange(channelNumber));
            // GetMaxVoltage exists only on the concrete DACOutputRangeLUT. If DACOutputRangeLUT
            // has been replaced by another CommonLookUpTable type, the cast gives null and this
            // line throws.
            return (this.DACOutputRangeLUT as DACOutputRangeLUT).GetMaxVoltage(rangeKey);
        }

        /// <summary>
        /// This indexes ProfileCalibrationModels directly by channel number and does not map it to
        /// a profile number first, unlike the other channel methods.
        /// </summary>
        public void SetChannelXScaleFactor(int channelNumber, double scaleFactor)
        {
            (this.ProfileCalibrationModels[channelNumber] as ISupportDigitalProfileCalibrationModel).ADCConversionService.ScaleFactor = scaleFactor;
        }

        /// <summary>
        /// Like SetChannelXScaleFactor, this sends nothing to the device. It changes only the
        /// conversion service of the in-memory model at that index.
        /// </summary>
        public void SetChannelXOffset(int channelNumber, double offset)
        {
            (this.ProfileCalibrationModels[channelNumber] as ISupportDigitalProfileCalibrationModel).ADCConversionService.Offset = offset;
        }

        public StreamDataPoint[] GetStreamingDataConverted(object[] args = null)
        {
            // Each buffer read is stamped with local time as a string and parsed as a batch of
            // one. PreStreamingOperations must run first so that streamDataConverter is set.
            Tuple<string, byte[]> streamData = new Tuple<string, byte[]>(DateTime.Now.ToString(), (this.DCI as IFirmwareVersion2CommunicationInterface).ReadBufferData() as byte[]);
            // The parsed points are copied into an array. Because the converter type was chosen at
            // pre-streaming, a sampling-rate change made since then has no effect on it until a
            // pre-streaming call runs again.
            return this.streamDataConverter.RunDataCollectionParsingLogic(
                new List<Tuple<string, byte[]>>() { streamData }, 3, false).ToArray();
        }

        public void PostStreamingOperations(ref byte[] remainingStreamData)
        {
            // Any bytes left over when streaming stops are handed back through the ref argument.
            // The converter is then cleared, so GetStreamingDataConverted will throw until
            // PreStreamingOperations runs again.
            remainingStreamData = (DCI as IFirmwareVersion2CommunicationInterface).RunPostStreamingOperations() as byte[];
            this.streamDataConverter = null;
        }
        /// <summary>
        /// The version string, patch part included, is read from the device on each call through
        /// the firmware-version-2 interface.
        /// </summary>
        protected override string GetFirmwareVersionPatchOrNoPatch()
        {
            return (this.DCI as IFirmwareVersion2CommunicationInterface).GetFirmwareVersionWithPatch();
        }
    }
}
