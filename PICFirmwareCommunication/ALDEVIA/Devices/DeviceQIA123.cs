/*
 * DeviceQIA123 puts one device's calibration, sampling rate, unit, shunt, power and streaming
 * operations behind several interfaces, passing most calls to three implementer objects that the
 * factory builds from ProfileCalibrationModels. Channel-addressed methods first map the channel to
 * a profile with GetProfileNumberForChannel, then call the same implementer methods that the
 * profile-addressed methods call directly. Shunt, power and the start and stop of streaming talk
 * to DCI cast to the firmware-version-2 interface. Streaming needs an order: a pre-streaming call
 * stores a converter in streamDataConverter, GetStreamingDataConverted uses it, and a
 * post-streaming call clears it again.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using ALDEVIA.DeviceCommunication;
using ALDEVIA.LookUpTables;

namespace ALDEVIA.Devices
{
    public class DeviceQIA123 : Gen1DeviceBase, ISupportDigitalCharacteristics, ISupportStreaming, ISupportAnalogCharacteristics, ISupportShunt
    {
        /// <summary>
        /// The three implementers are set once in the constructor and only read afterwards; digital
        /// calls (loading points, units, sampling rate) go here.
        /// </summary>
        private IDigitalCharacteristicImplementer DigitalAttributeBase { get; set; }
        private IAnalogCharacteristicImplementer analogImplementer { get; set; }
        private ISupportStreamingCharacteristicImplementor SupportStreaming { get; set; }

        public event EventHandler SamplingRateChanged;

        private bool _useLinearization;

        public bool UseLinearization
        {
            get
            {
                return _useLinearization;
            }
            set
            {
                // The field is stored before the implementer is told, so the getter already
                // returns the new value while the conversion service is being updated.
                _useLinearization = value;
                DigitalAttributeBase.UpdateConversionService(_useLinearization);
            }
        }

        public event EventHandler ShuntStateChanged;

        public bool ShuntIsEnabled
        {
            get
            {
                // Reads the switch from the device on every get. Only a reply of 1 counts as
                // enabled; any other value reads as false.
                return ((IFirmwareVersion2CommunicationInterface)DCI).GetDeviceChannelShuntSwitch() == 1;
            }
            set
            {
                ((IFirmwareVersion2CommunicationInterface)DCI).SetDeviceChannelShuntSwitch(value ? 1 : 0);
                // Both notifications fire after every write, even when the value did not change.
                RaisePropertyChanged(nameof(this.ShuntIsEnabled));
                this.ShuntStateChanged?.Invoke(this, new EventArgs());
            }
        }

        internal DeviceQIA123(DeviceFactory factory, string serialNumber, string modelNumber)
        : base(factory, serialNumber, modelNumber)
        {
            // The cast throws InvalidCastException if the factory is not a DeviceQIA123Factory.
            // All three implementers receive the same ProfileCalibrationModels collection.
            var typedFactory = (DeviceQIA123Factory)factory;
            this.DigitalAttributeBase = typedFactory.CreateDigitalCharacteristicImplementer(this.ProfileCalibrationModels);
            this.analogImplementer = typedFactory.CreateAnalogCharacteristicImplementer(this.ProfileCalibrationModels);
            this.SupportStreaming = typedFactory.CreateSupportStreamingCharacteristicImplementer(this.ProfileCalibrationModels);
        }

        internal override Dictionary<string, string> DeviceProperties()
        {
            // The sampling rate reported here is the one for profile 0, read through
            // GetProfileXSamplingRate.
            return new Dictionary<string, string>
            {
                { "DeviceSerialNumber", this.GetInstrumentSerialNumber() },
                { "SamplingRate", this.GetProfileXSamplingRate(0) },
            };
        }

        public override int GetFirmwareVersionMajor()
        {
            var firmwareVersion = this.GetFirmwareVersion();
            // Major is the text before the first dot, e.g. "3.12-beta" gives 3. With no dot,
            // IndexOf returns -1 and Substring throws ArgumentOutOfRangeException.
            var dotIndex = firmwareVersion.IndexOf(".");
            return int.Parse(firmwareVersion.Substring(0, dotIndex));
        }

        public override int GetFirmwareVersionMinor()
        {
            var firmwareVersion = this.GetFirmwareVersion();
            var dotIndex = firmwareVersion.IndexOf(".");
            // Minor is the text after the first dot, up to any dash. For "3.12-beta", "12-beta"
            // has its dash at 2, so "12" is parsed to 12. "3.12" has no dash, so the whole
            // remainder is parsed.
            var subStringAfterDot = firmwareVersion.Substring(dotIndex + 1);
            var dashIndex = subStringAfterDot.IndexOf("-");
            var minorLength = dashIndex >= 0 ? dashIndex : subStringAfterDot.Length;
            return int.Parse(subStringAfterDot.Substring(0, minorLength));
        }

        public override int GetFirmwareVersionPatch()
        {
            // The version string is not read for a patch number; this always returns 0.
            return 0;
        }

        public int GetPowerState()
        {
            // Casts DCI to the concrete FirmwareVersion2CommunicationInterface class, not the
            // interface used elsewhere, so any other DCI implementation throws
            // InvalidCastException here.
            return ((FirmwareVersion2CommunicationInterface)this.DCI).GetSystemPowerSaveState();
        }

        public void SetPowerSaveState(int state)
        {
            ((IFirmwareVersion2CommunicationInterface)DCI).SetSystemPowerSaveState(state);
        }

        /// <summary>
        /// Direction defaults to Positive. The implementer takes the arguments in a different
        /// order: point, direction, then profile.
        /// </summary>
        public LoadingPoint GetProfileXLoadingPoint(int profileNumber, int calibrationPoint, CalibrationDirections direction = CalibrationDirections.Positive)
        {
            return this.DigitalAttributeBase.GetLoadingPoint(calibrationPoint, direction, profileNumber);
        }

        public int GetProfileXNumberOfLoadingPoints(int profileNumber)
        {
            return this.DigitalAttributeBase.GetNumberOfLoadingPoints(profileNumber);
        }

        public void SetProfileXNumberOfLoadingPoints(int profileNumber, int numberOfLoadingPoints)
        {
            this.DigitalAttributeBase.SetNumberOfLoadingPoints(numberOfLoadingPoints, profileNumber);
        }

        public IEnumerable<LoadingPoint> GetProfileXAllLoadingPointsForDirection(int profileNumber, CalibrationDirections direction)
        {
            return this.DigitalAttributeBase.GetAllLoadingPointsForDirection(direction, profileNumber);
        }

        public void SetProfileXLoadingPoint(int profileNumber, LoadingPoint loadingPoint)
        {
            this.DigitalAttributeBase.SetLoadingPoint(loadingPoint, profileNumber);
        }

        public void SetProfileXUnitOfMeasure(int profileNumber, UnitsOfMeasure unitOfMeasure)
        {
            // The profile number goes through TranslateChannelNumberToProfileNumber before it is
            // used, and listeners are told with the property name "UnitOfMeasure".
            int channelNumber = this.TranslateChannelNumberToProfileNumber(profileNumber);
            this.DigitalAttributeBase.SetProfileXUnitOfMeasure(unitOfMeasure, channelNumber);
            this.RaisePropertyChanged("UnitOfMeasure");
        }

        public UnitsOfMeasure GetProfileXUnitOfMeasure(int profileNumber)
        {
            int channelNumber = this.TranslateChannelNumberToProfileNumber(profileNumber);
            return this.DigitalAttributeBase.GetProfileXUnitOfMeasure(channelNumber);
        }

        public double GetChannelXReading(int channelNumber)
        {
            // The raw ADC value is read from the device before the calibration check, so the read
            // happens even when the result will be NaN.
            uint adc = GetChannelXNormalDataRequest(channelNumber);

            // With zero loading points there is nothing to convert against, so NaN is returned
            // instead of calling ConvertADC.
            if (((ISupportDigitalProfileCalibrationModel)this.GetProfileCalibrationModel<ProfileCalibrationModel>(channelNumber)).ADCConversionService.NumberOfLoadingPoints == 0)
            {
                return double.NaN;
            }
            return ((ISupportDigitalProfileCalibrationModel)this.GetProfileCalibrationModel<ProfileCalibrationModel>(channelNumber)).ADCConversionService.ConvertADC(adc);
        }

        public List<string> GetChannelXSamplingRatePossibleValues(int channelNumber)
        {
            // The choices come from the SamplingRateLUT of this channel's model, which must be a
            // DeviceQIA123ProfileCalibrationModel.
            return this.GetProfileCalibrationModel<DeviceQIA123ProfileCalibrationModel>(channelNumber).SamplingRateLUT.GetEntryValues();
        }

        public void SetProfileXSamplingRate(int profileNumber, string samplesPerSecond)
        {
            // Unlike GetProfileXSamplingRate, the profile number is passed through untranslated,
            // and SamplingRateChanged is not raised; only SetChannelXSamplingRate raises it.
            this.DigitalAttributeBase.SetProfileXSamplingRate(profileNumber, samplesPerSecond);
        }

        public string GetProfileXSamplingRate(int profileNumber)
        {
            int channelNumber = this.TranslateChannelNumberToProfileNumber(profileNumber);
            return this.DigitalAttributeBase.GetProfileXSamplingRate(channelNumber);
        }

        public override IEnumerable<string> GetAvailableProfilesForChannel(int channelNumber)
        {
            var profileNumbers = new List<string>();
            // Channels 1 to 4 each offer only their own number. Any other value, including 0,
            // offers "0" plus "5" to "14", since Range(5, 10) yields ten values starting at 5. For
            // example, channel 2 gives ["2"] and channel 0 gives ["0","5",…,"14"].
            if (channelNumber < 1 || channelNumber > 4)
            {
                var quaProfileNumbers = Enumerable.Range(5, 10).Select(x => x.ToString()).ToList();
                profileNumbers.Add("0");
                profileNumbers.AddRange(quaProfileNumbers);
            }
            else
            {
                profileNumbers.Add(channelNumber.ToString());
            }

            return profileNumbers;
        }

        public LoadingPoint GetChannelXLoadingPoint(int channelNumber, int calibrationPoint, CalibrationDirections direction)
        {
            // Channel variants act on whichever profile the channel is currently set to, found
            // through GetProfileNumberForChannel.
            var profileNumber = this.GetProfileNumberForChannel(channelNumber);
            return this.DigitalAttributeBase.GetLoadingPoint(calibrationPoint, direction, profileNumber);
        }

        public void SetChannelXSamplingRate(int channelNumber, string samplesPerSecond)
        {
            var profileNumber = this.GetProfileNumberForChannel(channelNumber);
            this.DigitalAttributeBase.SetProfileXSamplingRate(profileNumber, samplesPerSecond);
            // Raised only after the rate has been written, so handlers that read it back see the
            // new value.
            this.SamplingRateChanged?.Invoke(this, new EventArgs());
        }

        public string GetChannelXSamplingRate(int channelNumber)
        {
            var profileNumber = this.GetProfileNumberForChannel(channelNumber);
            return this.DigitalAttributeBase.GetProfileXSamplingRate(profileNumber);
        }

        public void SetChannelXUnitOfMeasure(int channelNumber, UnitsOfMeasure value)
        {
            var profileNumber = this.GetProfileNumberForChannel(channelNumber);
            this.DigitalAttributeBase.SetProfileXUnitOfMeasure(value, profileNumber);
        }

        public UnitsOfMeasure GetChannelXUnitOfMeasure(int channelNumber)
        {
            var profileNumber = this.GetProfileNumberForChannel(channelNumber);
            return this.DigitalAttributeBase.GetProfileXUnitOfMeasure(profileNumber);
        }

        public IEnumerable<LoadingPoint> GetChannelXAllLoadingPointsForDirection(int channelNumber, CalibrationDirections direction)
        {
            var profileNumber = this.GetProfileNumberForChannel(channelNumber);
            return this.DigitalAttributeBase.GetAllLoadingPointsForDirection(direction, profileNumber);
        }

        public int GetChannelXNumberOfLoadingPoints(int channelNumber)
        {
            var profileNumber = this.GetProfileNumberForChannel(channelNumber);
            return this.DigitalAttributeBase.GetNumberOfLoadingPoints(profileNumber);
        }

        public void SetChannelXNumberLoadingPoints(int channelNumber, int value)
        {
            var profileNumber = this.GetProfileNumberForChannel(channelNumber);
            this.DigitalAttributeBase.SetNumberOfLoadingPoints(value, profileNumber);
        }

        public void SetChannelXLoadingPoint(int channelNumber, LoadingPoint loadingPoint)
        {
            var profileNumber = this.GetProfileNumberForChannel(channelNumber);
            this.DigitalAttributeBase.SetLoadingPoint(loadingPoint, profileNumber);
        }

        public string GetChannelXDirectionXType(int channelNumber, CalibrationDirections direction)
        {
            var profileNumber = this.GetProfileNumberForChannel(channelNumber);
            return this.DigitalAttributeBase.GetProfileXDirectionType(profileNumber, direction);
        }

        protected override void UpdateProfileChange(int profileNumber)
        {
            // Keeps the digital implementer pointed at the newly selected profile when the base
            // class reports a profile change.
            this.DigitalAttributeBase.UpdateProfileNumber(profileNumber);
        }

        public void SetChannelXScaleFactor(int channelNumber, double scaleFactor)
        {
            ((ISupportDigitalProfileCalibrationModel)this.ProfileCalibrationModels[channelNumber]).ADCConversionService.ScaleFactor = scaleFactor;
        }

        public void SetChannelXOffset(int channelNumber, double offset)
        {
            ((ISupportDigitalProfileCalibrationModel)this.ProfileCalibrationModels[channelNumber]).ADCConversionService.Offset = offset;
        }

        public void PreStreamingOperations(object[] args = null)
        {
            ((IFirmwareVersion2CommunicationInterface)DCI).RunPreStreamingOperations();
            // Firmware pre-streaming runs first, then the converter is built on profile 0's
            // conversion service. IncrementChecksum is set to match the converters returned by
            // GetStreamDataConverter.
            var converter = new SingleADCStreamDataConverter(((ISupportDigitalProfileCalibrationModel)this.GetProfileCalibrationModel<ProfileCalibrationModel>(0)).ADCConversionService, 4, false);
            converter.IncrementChecksum = true;
            streamDataConverter = converter;
        }

        public object GetStreamingData(object[] args = null)
        {
            return this.SupportStreaming.GetStreamingData(null);
        }

        public StreamDataPoint[] GetStreamingDataConverted(object[] args = null)
        {
            // Each call wraps one read, stamped with the current local time as text, into a
            // single-item batch. The cast throws if the implementer returns something other than
            // byte[], and a null streamDataConverter throws when no pre-streaming call came first.
            Tuple<string, byte[]> streamData = new Tuple<string, byte[]>(DateTime.Now.ToString(), (byte[])GetStreamingData());
            return this.streamDataConverter.RunDataCollectionParsingLogic(
                new List<Tuple<string, byte[]>>() { streamData }, streamDataConverter.PacketSize, false).ToArray();
        }

        public void PostStreamingOperations(object[] arg = null)
        {
            ((IFirmwareVersion2CommunicationInterface)DCI).RunPostStreamingOperations();
            // Clearing the converter ends use of the converted stream until the next pre-streaming
            // call.
            this.streamDataConverter = null;
        }

        /// <summary>
        /// Shared by the pre-streaming, post-streaming and GetStreamingDataConverted methods; it is
        /// null outside a streaming session.
        /// </summary>
        Gen1BaseStreamDataConverter streamDataConverter = null;

        public StreamDataConverter GetStreamDataConverter(string rawDataFilePath, string convertedDataFilePath)
        {
            var adcConversionService = ((ISupportDigitalProfileCalibrationModel)this.GetProfileCalibrationModel<ProfileCalibrationModel>(0)).ADCConversionService;

            // Builds a new converter on every call, separate from the streamDataConverter field,
            // with the same settings as the pre-streaming converter but reading and writing the
            // given files.
            var streamingDataConverter = new SingleADCStreamDataConverter(rawDataFilePath, convertedDataFilePath, adcConversionService, 4, false);

            streamingDataConverter.IncrementChecksum = true;
            return streamingDataConverter;
        }

        public StreamDataConverter GetStreamDataConverter()
        {
            var adcConversionService = ((ISupportDigitalProfileCalibrationModel)this.GetProfileCalibrationModel<ProfileCalibrationModel>(0)).ADCConversionService;

            // The same as the file-based overload, without file paths; the streamDataConverter
            // field is not changed.
            var streamingDataConverter = new SingleADCStreamDataConverter(adcConversionService, 4, false);

            streamingDataConverter.IncrementChecksum = true;
            return streamingDataConverter;
        }

        public void PostStreamingOperations(ref byte[] remainingStreamData)
        {
            // Hands the caller whatever the firmware post-streaming call returned, cast to byte[],
            // as the data still left after streaming stops.
            remainingStreamData = (byte[])((IFirmwareVersion2CommunicationInterface)DCI).RunPostStreamingOperations();
            this.streamDataConverter = null;
        }

        public uint GetProfileXDirectionXOffset(int profileNumber, CalibrationDirections direction)
        {
            // Analog offset and span calls go to analogImplementer; the profile variants pass the
            // profile number straight through.
            return this.analogImplementer.GetProfileXDirectionXOffset(profileNumber, direction);
        }

        public uint GetChannelXDirectionXOffset(int channelNumber, CalibrationDirections direction)
        {
            var profileNumber = this.GetProfileNumberForChannel(channelNumber);
            // Maps the channel to its current profile first, as the digital channel methods do.
            return this.analogImplementer.GetProfileXDirectionXOffset(profileNumber, direction);
        }

        public uint GetProfileXDirectionXSpan(int profileNumber, CalibrationDirections direction)
        {
            return this.analogImplementer.GetProfileXDirectionXSpan(profileNumber, direction);
        }

        public uint GetChannelXDirectionXSpan(int channelNumber, CalibrationDirections direction)
        {
            var profileNumber = this.GetProfileNumberForChannel(channelNumber);
            return this.analogImplementer.GetProfileXDirectionXSpan(profileNumber, direction);
        }

        public void SetProfileXDirectionXOffset(int profileNumber, CalibrationDirections direction, uint offset)
        {
            this.analogImplementer.SetProfileXDirectionXOffset(profileNumber, direction, offset);
        }

        public void SetChannelXDirectionXOffset(int channelNumber, CalibrationDirections direction, uint offset)
        {
            var profileNumber = this.GetProfileNumberForChannel(channelNumber);
            this.analogImplementer.SetProfileXDirectionXOffset(profileNumber, direction, offset);
        }

        public void SetProfileXDirectionXSpan(int profileNumber, CalibrationDirections direction, uint span)
        {
            this.analogImplementer.SetProfileXDirectionXSpan(profileNumber, direction, span);
        }

        public void SetChannelXDirectionXSpan(int channelNumber, CalibrationDirections directions, uint span)
        {
            var profileNumber = this.GetProfileNumberForChannel(channelNumber);
            // The parameter is named directions but is a single direction, passed on unchanged.
            this.analogImplementer.SetProfileXDirectionXSpan(profileNumber, directions, span);
        }

        public async Task PreStreamingOperationsAsync(object[] args = null)
        {
            // The async version stores the converter before awaiting the firmware call, the
            // reverse of the synchronous order, so the field is already set if that call throws.
            var converter = new SingleADCStreamDataConverter(((ISupportDigitalProfileCalibrationModel)this.GetProfileCalibrationModel<ProfileCalibrationModel>(0)).ADCConversionService, 4, false);
            converter.IncrementChecksum = true;
            streamDataConverter = converter;
            await ((IFirmwareVersion2CommunicationInterface)DCI).RunPreStreamingOperationsAsync();
        }
    }
}
