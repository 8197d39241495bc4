/*
 * Turns raw 24-bit channel data into readings and exposes calibration, streaming and analog offset
 * and span settings for one device model. Each call is forwarded to one of three implementers
 * built by the factory, after mapping a channel number to a profile number where needed. All three
 * implementers work over the base class's ProfileCalibrationModels, so a value stored through one
 * is seen by the others. Readings for most channels go through the profile's conversion service,
 * while channels 6, 7 and 8 use fixed formulas. For streaming, PreStreamingOperations or its async
 * form runs first, then data is read, then PostStreamingOperations.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using ALDEVIA.DeviceCommunication;

namespace ALDEVIA.Devices
{
    /// <summary>
    /// Device class with five profiles; channels 6, 7 and 8 are converted by fixed formulas instead
    /// of calibration points.
    /// </summary>
    class DeviceQIA131 : Gen1DeviceBase, ISupportDigitalCharacteristics, ISupportStreaming, ISupportAnalogCharacteristics
    {
        /// <summary>
        /// Raised only by SetChannelXSamplingRate; SetProfileXSamplingRate changes the rate without
        /// notifying subscribers.
        /// </summary>
        public event EventHandler SamplingRateChanged;
        /// <summary>
        /// Set to null by the ref overload of PostStreamingOperations; converted stream data comes
        /// from SupportStreaming, not from this field.
        /// </summary>
        Gen1BaseStreamDataConverter streamDataConverter;
        /// <summary>
        /// Loading points, sampling rate, unit of measure and the conversion service mode all go
        /// through this implementer.
        /// </summary>
        private IDigitalCharacteristicImplementer DigitalAttributeBase { get; set; }
        /// <summary>
        /// Handles the streaming steps and the conversion of streamed bytes.
        /// </summary>
        private ISupportStreamingCharacteristicImplementor SupportStreaming { get; set; }
        /// <summary>
        /// Holds the per-direction offset and span values read and written by the analog methods.
        /// </summary>
        private IAnalogCharacteristicImplementer AnalogAttributeBase { get; set; }

        /// <summary>
        /// Setting this switches the conversion service of the digital implementer, so later
        /// readings use the new mode.
        /// </summary>
        public bool UseLinearization
        {
            get { return _useLinearization; }
            set
            {
                _useLinearization = value;
                DigitalAttributeBase.UpdateConversionService(_useLinearization);
            }
        }
        /// <summary>
        /// Starts false, and the digital implementer hears of the mode only when the setter runs,
        /// not at construction.
        /// </summary>
        private bool _useLinearization;

        internal DeviceQIA131(DeviceFactory factory, string serialNumber, string modelNumber) : base(factory, serialNumber, modelNumber)
        {
            // A factory of any other type makes the as cast return null, and these calls then
            // throw NullReferenceException.
            DigitalAttributeBase = (factory as DeviceQIA131Factory).CreateDigitalCharacteristicImplementer(ProfileCalibrationModels);
            // The streaming implementer gets the same model collection, so PreStreamingOperations
            // can later hand it profile 0's model.
            SupportStreaming = (factory as DeviceQIA131Factory).CreateSupportStreamingCharacteristicImplementer(ProfileCalibrationModels);
            AnalogAttributeBase = (factory as DeviceQIA131Factory).CreateAnalogCharacteristicImplementer(ProfileCalibrationModels);
        }

        /// <summary>
        /// Always offers profiles "0" to "4", whatever the channel number.
        /// </summary>
        public override IEnumerable<String> GetAvailableProfilesForChannel(int channelNumber)
        {
            // ToList builds a new list on each call, so callers can change it without affecting
            // later results.
            return Enumerable.Range(0, 5).Select(x => x.ToString()).ToList();
        }

        public IEnumerable<LoadingPoint> GetChannelXAllLoadingPointsForDirection(int channelNumber, CalibrationDirections direction)
        {
            // Each ChannelX method maps the channel to its profile first, then makes the same
            // implementer call as its ProfileX counterpart.
            int profileNumber = GetProfileNumberForChannel(channelNumber);
            return DigitalAttributeBase.GetAllLoadingPointsForDirection(direction, profileNumber);
        }

        public string GetChannelXDirectionXType(int channelNumber, CalibrationDirections direction)
        {
            int profileNumber = GetProfileNumberForChannel(channelNumber);
            return DigitalAttributeBase.GetProfileXDirectionType(profileNumber, direction);
        }

        public LoadingPoint GetChannelXLoadingPoint(int channelNumber, int calibrationPoint, CalibrationDirections direction)
        {
            int profileNumber = GetProfileNumberForChannel(channelNumber);
            return DigitalAttributeBase.GetLoadingPoint(calibrationPoint, direction, profileNumber);
        }

        public int GetChannelXNumberOfLoadingPoints(int channelNumber)
        {
            int profileNumber = GetProfileNumberForChannel(channelNumber);
            return DigitalAttributeBase.GetNumberOfLoadingPoints(profileNumber);
        }

        public double GetChannelXReading(int channelNumber)
        {
            // The device read happens before any branching, so channels 6 to 8 also cost one read
            // even though they skip the calibration models.
            System.UInt32 normalizedLoad = GetChannelXNormalDataRequest(channelNumber);

            // Channel 6 is centred on the 24-bit mid code 8388607, then scaled by 2.5 * 3 /
            // 10066328.4. Example: the code 11743914 gives about 2.5.
            if (channelNumber == 6)
            {
                return ((double)normalizedLoad - 8388607) * 2.5 * 3 / 10066328.4;
            }
            else if (channelNumber == 7 || channelNumber == 8)
            {
                // ADC is the offset from the mid code scaled by 2.5 / 3355.4428, so the mid code
                // gives 0, and a code near 9730784 gives about 1000.
                double ADC = (((double)normalizedLoad - 8388607) * 2.5 / 3355.4428);
                // num / denom is the quadratic-formula root T of 1000 * (1 + 3.9083e-3 * T -
                // 5.775e-7 * T squared) = ADC, so ADC = 1000 gives a square root of 3.9083, num =
                // 0 and a result of 0.
                double num = ((-3908.3 * (Math.Pow(10, -3))) + Math.Sqrt((Math.Pow(1000, 2) * Math.Pow((3.9083 * (Math.Pow(10, -3))), 2)) - ((-23100 * Math.Pow(10, -7)) * (1000 - ADC))));
                double denom = -1 * ((double)11550 * Math.Pow(10, -7));
                // Traced for the mid code: ADC = 0, the square root is about 4.1934, num about
                // 0.2851, and dividing by -0.001155 gives about -246.9.
                return num / denom;
            }

            // With zero loading points there is nothing to convert against, so NaN is returned
            // instead of a value.
            if (GetProfileCalibrationModel<ProfileCalibrationModel>(channelNumber) is ISupportDigitalProfileCalibrationModel profileCalibrationModel
                && profileCalibrationModel.ADCConversionService.NumberOfLoadingPoints == 0)
            {
                return Double.NaN;
            }

            // The profile model is looked up again here; its conversion service applies the
            // loading points, scale factor, offset and linearization mode to the raw value.
            return ((GetProfileCalibrationModel<ProfileCalibrationModel>(channelNumber)) as ISupportDigitalProfileCalibrationModel).ADCConversionService.ConvertADC(normalizedLoad);
        }

        public String GetChannelXSamplingRate(int channelNumber)
        {
            int profileNumber = GetProfileNumberForChannel(channelNumber);
            return DigitalAttributeBase.GetProfileXSamplingRate(profileNumber);
        }

        public List<String> GetChannelXSamplingRatePossibleValues(int channelNumber)
        {
            // The list comes from the profile model's own SamplingRateLUT; PreStreamingOperations
            // takes the last entry of channel 0's list.
            return GetProfileCalibrationModel<DeviceQIA131ProfileCalibrationModel>(channelNumber).SamplingRateLUT.GetEntryValues();
        }

        public UnitsOfMeasure GetChannelXUnitOfMeasure(int channelNumber)
        {
            int profileNumber = GetProfileNumberForChannel(channelNumber);
            return DigitalAttributeBase.GetProfileXUnitOfMeasure(profileNumber);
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

        public string GetProfileXSamplingRate(int profileNumber)
        {
            return DigitalAttributeBase.GetProfileXSamplingRate(profileNumber);
        }

        public UnitsOfMeasure GetProfileXUnitOfMeasure(int profileNumber)
        {
            // The number goes to the implementer unchanged, with no
            // TranslateChannelNumberToProfileNumber step as in DeviceQIA128.
            return DigitalAttributeBase.GetProfileXUnitOfMeasure(profileNumber);
        }

        /// <summary>
        /// Unlike the other classes, this converter gets the service cast to
        /// NonLinearizationConversion, so any other service type reaches it as null.
        /// </summary>
        public StreamDataConverter GetStreamDataConverter(string rawDataFilePath, string convertedDataFilePath)
        {
            ISupportDigitalProfileCalibrationModel profileCalibrationModel = GetProfileCalibrationModel<ProfileCalibrationModel>(0) as ISupportDigitalProfileCalibrationModel;
            // Both file paths are passed to the converter unchanged, together with profile 0's
            // conversion service.
            return new SingleADCStreamDataConverter(rawDataFilePath, convertedDataFilePath, profileCalibrationModel.ADCConversionService as NonLinearizationConversion, 18, true);
        }

        public object GetStreamingData(object[] args = null)
        {
            // The args parameter is ignored; the implementer always receives null.
            return SupportStreaming.GetStreamingData(null);
        }

        /// <summary>
        /// The value returned by the interface is discarded here, and streamDataConverter is left
        /// as it is, unlike in the ref overload.
        /// </summary>
        public void PostStreamingOperations(object[] arg = null)
        {
            (DCI as IFirmwareVersion2CommunicationInterface).RunPostStreamingOperations();
        }

        public void PreStreamingOperations(object[] args = null)
        {
            // The implementer gets profile 0's model and the last sampling rate entry before its
            // own pre-streaming step runs, so that step already sees them.
            SupportStreaming.GetPreStreamingVariables(GetProfileCalibrationModel<ProfileCalibrationModel>(0) as ISupportDigitalProfileCalibrationModel, GetChannelXSamplingRatePossibleValues(0).Last());
            SupportStreaming.PreStreamingOperations(args);
        }

        public async Task PreStreamingOperationsAsync(object[] args = null)
        {
            SupportStreaming.GetPreStreamingVariables(GetProfileCalibrationModel<ProfileCalibrationModel>(0) as ISupportDigitalProfileCalibrationModel, GetChannelXSamplingRatePossibleValues(0).Last());
            // Same order as the synchronous form: variables are handed over first, then the
            // pre-streaming step is awaited.
            await SupportStreaming.PreStreamingOperationsAsync(args);
        }

        public void SetChannelXLoadingPoint(int channelNumber, LoadingPoint loadingPoint)
        {
            int profileNumber = GetProfileNumberForChannel(channelNumber);
            DigitalAttributeBase.SetLoadingPoint(loadingPoint, profileNumber);
        }

        public void SetChannelXNumberLoadingPoints(int channelNumber, int value)
        {
            int profileNumber = GetProfileNumberForChannel(channelNumber);
            DigitalAttributeBase.SetNumberOfLoadingPoints(value, profileNumber);
        }

        public void SetChannelXSamplingRate(int channelNumber, string samplesPerSecond)
        {
            int profileNumber = GetProfileNumberForChannel(channelNumber);
            DigitalAttributeBase.SetProfileXSamplingRate(profileNumber, samplesPerSecond);
            // Subscribers run after the implementer has stored the rate, so reading the rate in a
            // handler returns the new value.
            SamplingRateChanged?.Invoke(this, new EventArgs());
        }

        public void SetChannelXUnitOfMeasure(int channelNumber, UnitsOfMeasure value)
        {
            int profileNumber = GetProfileNumberForChannel(channelNumber);
            DigitalAttributeBase.SetProfileXUnitOfMeasure(value, profileNumber);
            // The notification is raised after the store, so views that refresh read the new unit.
            RaisePropertyChanged("UnitOfMeasure");
        }

        public void SetProfileXLoadingPoint(int profileNumber, LoadingPoint loadingPoint)
        {
            DigitalAttributeBase.SetLoadingPoint(loadingPoint, profileNumber);
        }

        public void SetProfileXNumberOfLoadingPoints(int profileNumber, int numberOfLoadingPoints)
        {
            DigitalAttributeBase.SetNumberOfLoadingPoints(numberOfLoadingPoints, profileNumber);
        }

        public void SetProfileXSamplingRate(int profileNumber, string samplesPerSecond)
        {
            // Raises no SamplingRateChanged event, unlike the channel form.
            DigitalAttributeBase.SetProfileXSamplingRate(profileNumber, samplesPerSecond);
        }

        public void SetProfileXUnitOfMeasure(int profileNumber, UnitsOfMeasure unitOfMeasure)
        {
            DigitalAttributeBase.SetProfileXUnitOfMeasure(unitOfMeasure, profileNumber);
            RaisePropertyChanged("UnitOfMeasure");
        }

        /// <summary>
        /// ProfileCalibrationModels is indexed by the channel number itself, with no
        /// channel-to-profile mapping; a model that is not digital makes the as cast give null and
        /// the assignment throw.
        /// </summary>
        public void SetChannelXScaleFactor(int channelNumber, double scaleFactor)
        {
            (ProfileCalibrationModels[channelNumber] as ISupportDigitalProfileCalibrationModel).ADCConversionService.ScaleFactor = scaleFactor;
        }

        public void SetChannelXOffset(int channelNumber, double offset)
        {
            (ProfileCalibrationModels[channelNumber] as ISupportDigitalProfileCalibrationModel).ADCConversionService.Offset = offset;
        }

        public StreamDataPoint[] GetStreamingDataConverted(object[] args = null)
        {
            // Conversion is left entirely to the streaming implementer, which uses the variables
            // handed over in PreStreamingOperations.
            return SupportStreaming.GetStreamingDataConverted(null);
        }

        /// <summary>
        /// A null result from the interface becomes an empty array, so callers never get a null
        /// buffer back.
        /// </summary>
        public void PostStreamingOperations(ref byte[] remainingStreamData)
        {
            var temp = (DCI as IFirmwareVersion2CommunicationInterface).RunPostStreamingOperations() as byte[];
            remainingStreamData = temp == null ? new byte[0] : temp;

            // Clearing the field means no converter is kept once streaming has ended.
            streamDataConverter = null;
        }

        /// <summary>
        /// Offset and span reads and writes go to the analog implementer under the given direction.
        /// </summary>
        public uint GetProfileXDirectionXOffset(int profileNumber, CalibrationDirections direction)
        {
            return AnalogAttributeBase.GetProfileXDirectionXOffset(profileNumber, direction);
        }

        /// <summary>
        /// The channel is mapped to a profile before the analog lookup, as with the digital
        /// getters.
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

        public void SetProfileXDirectionXSpan(int profileNumber, CalibrationDirections direction, uint span)
        {
            AnalogAttributeBase.SetProfileXDirectionXSpan(profileNumber, direction, span);
        }

        /// <summary>
        /// Unlike SetChannelXDirectionXOffset, the span goes through the analog implementer with
        /// the mapped profile and the given direction.
        /// </summary>
        public void SetChannelXDirectionXSpan(int channelNumber, CalibrationDirections directions, uint span)
        {
            int profileNumber = GetProfileNumberForChannel(channelNumber);
            AnalogAttributeBase.SetProfileXDirectionXSpan(profileNumber, directions, span);
        }

        /// <summary>
        /// The direction argument is not used; the single offset of the conversion service for this
        /// channel index is replaced.
        /// </summary>
        public void SetChannelXDirectionXOffset(int channelNumber, CalibrationDirections direction, uint offset)
        {
            (ProfileCalibrationModels[channelNumber] as ISupportDigitalProfileCalibrationModel).ADCConversionService.Offset = offset;
        }
    }
}
