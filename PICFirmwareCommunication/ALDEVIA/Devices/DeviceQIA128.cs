/*
 * Drives one digital measuring device by mapping channel numbers to calibration profiles and
 * handing each read or write to helper objects the constructor gets from the device's factory.
 * Most "ChannelX" methods first resolve the channel's profile with GetProfileNumberForChannel and
 * then call the same helper as the matching "ProfileX" method. The unit-of-measure "ProfileX"
 * methods are the exception: they pass their argument through
 * TranslateChannelNumberToProfileNumber. Readings and streamed bytes are turned into values by the
 * ADCConversionService of a profile calibration model. Streaming is stateful: a pre-streaming call
 * builds the converter that GetStreamingDataConverted uses, and a post-streaming call clears it.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using ALDEVIA.DeviceCommunication;
using Newtonsoft.Json;
using ALDEVIA.LookUpTables;

namespace ALDEVIA.Devices
{
    /// <summary>
    /// Constructed only through a DeviceQIA128Factory, because the constructor casts its factory
    /// argument to that type.
    /// </summary>
    public class DeviceQIA128 : Gen1DeviceBase, ISupportDigitalCharacteristics, ISupportGainWithDirection, ISupportStreaming, ISupportTemperature
    {
        /// <summary>
        /// Raised only by SetChannelXSamplingRate; SetProfileXSamplingRate changes the rate without
        /// raising it.
        /// </summary>
        public event EventHandler SamplingRateChanged;
        /// <summary>
        /// Starts false, as any bool field does, until UseLinearization is set.
        /// </summary>
        bool _useLinearization;
        /// <summary>
        /// Null until PreStreamingOperations or PreStreamingOperationsAsync runs, and reset to null
        /// by both PostStreamingOperations overloads, so GetStreamingDataConverted only works
        /// between those calls.
        /// </summary>
        private Gen1BaseStreamDataConverter streamDataConverter;

        private IDigitalCharacteristicImplementer DigitalAttributeBase { get; set; }
        private ITemperatureCharacteristicImplementer Temperature { get; set; }
        private ISupportStreamingCharacteristicImplementor SupportStreaming { get; set; }
        private ISupportGainWithDirectionCharacteristicImplementer GainWithDirection { get; set; }
        /// <summary>
        /// The getter returns only the stored flag; setting it also rebuilds conversion in
        /// DigitalAttributeBase, so later readings use the new choice.
        /// </summary>
        public bool UseLinearization
        {
            // Setter and getter
            get { return _useLinearization; }
            set
            {
                _useLinearization = value;

                DigitalAttributeBase.UpdateConversionService(_useLinearization);
            }
        }
        /// <summary>
        /// One lookup table built with the device and passed to every gain get and set, so gain
        /// strings are translated through the same entries that GetAllGainPossibleValues lists.
        /// </summary>
        public CommonLookUpTable GainLUT
        {
            get;
        } = new QIA128GainLUT();

        /// <summary>
        /// The base constructor runs first; each helper then receives the same
        /// ProfileCalibrationModels collection. The cast throws InvalidCastException for any other
        /// factory type.
        /// </summary>
        internal DeviceQIA128(DeviceFactory factory, string serialNumber, string modelNumber) : base(factory, serialNumber, modelNumber)
        {
            DeviceQIA128Factory tempFactory = (DeviceQIA128Factory)factory;

            DigitalAttributeBase = tempFactory.CreateDigitalCharacteristicImplementer(ProfileCalibrationModels);
            Temperature = tempFactory.CreateTemperatureCharacteristicImplementor(ProfileCalibrationModels);
            SupportStreaming = tempFactory.CreateSupportStreamingCharacteristicImplementer(ProfileCalibrationModels);
            GainWithDirection = tempFactory.CreateGainWithDirectionsCharacteristicImplementer(ProfileCalibrationModels);
        }

        protected override string GetFirmwareVersionPatchOrNoPatch()
        {
            // Requires DCI to implement IFirmwareVersion2CommunicationInterface, because the
            // result of the "as" cast is used without a null check.
            return (DCI as IFirmwareVersion2CommunicationInterface).GetFirmwareVersionWithPatch();
        }

        public override IEnumerable<string> GetAvailableProfilesForChannel(int channelNumber)
        {
            // Ignores channelNumber and always returns the fifteen strings "0" through "14".
            return Enumerable.Range(0, 15).Select(x => x.ToString()).ToList();
        }

        public IEnumerable<LoadingPoint> GetChannelXAllLoadingPointsForDirection(int channelNumber, CalibrationDirections direction)
        {
            int profileNumber = GetProfileNumberForChannel(channelNumber);
            return DigitalAttributeBase.GetAllLoadingPointsForDirection(direction, profileNumber);
        }

        /// <summary>
        /// The profile's direction type is read only for item numbers FMW00035 or FMW00036, or when
        /// the firmware major version is above 4. For example, any other item on major version 4
        /// gets an empty string.
        /// </summary>
        public string GetChannelXDirectionXType(int channelNumber, CalibrationDirections direction)
        {
            if (GetItemNumber() == "FMW00035" || GetItemNumber() == "FMW00036")
            {
                int profileNumber = GetProfileNumberForChannel(channelNumber);
                return DigitalAttributeBase.GetProfileXDirectionType(profileNumber, direction);
            }
            else if (GetFirmwareVersionMajor() > 4)
            {
                int profileNumber = GetProfileNumberForChannel(channelNumber);
                return DigitalAttributeBase.GetProfileXDirectionType(profileNumber, direction);
            }
            else
            {
                return "";
            }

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

        /// <summary>
        /// The device is queried for the raw value before the calibration check, so the request is
        /// made even when NaN is returned.
        /// </summary>
        public double GetChannelXReading(int channelNumber)
        {
            UInt32 normalizedLoad = GetChannelXNormalDataRequest(channelNumber);

            // A digital model with zero loading points has no calibration to convert with, so NaN
            // is returned instead of calling ConvertADC.
            if (GetProfileCalibrationModel<ProfileCalibrationModel>(channelNumber) is ISupportDigitalProfileCalibrationModel profileCalibrationModel
                && profileCalibrationModel.ADCConversionService.NumberOfLoadingPoints == 0)
            {
                return Double.NaN;
            }

            return ((GetProfileCalibrationModel<ProfileCalibrationModel>(channelNumber)) as ISupportDigitalProfileCalibrationModel).ADCConversionService.ConvertADC(normalizedLoad);
        }

        /// <summary>
        /// Needs the channel's model to be the QIA128-specific type, because only that type carries
        /// SamplingRateLUT.
        /// </summary>
        public List<String> GetChannelXSamplingRatePossibleValues(int channelNumber)
        {
            return GetProfileCalibrationModel<DeviceQIA128ProfileCalibrationModel>(channelNumber).SamplingRateLUT.GetEntryValues();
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

        /// <summary>
        /// Unlike the other ProfileX getters, this one passes its argument through
        /// TranslateChannelNumberToProfileNumber before using it as an index.
        /// </summary>
        public UnitsOfMeasure GetProfileXUnitOfMeasure(int profileNumber)
        {
            int IndexForProfile = TranslateChannelNumberToProfileNumber(profileNumber);
            return DigitalAttributeBase.GetProfileXUnitOfMeasure(IndexForProfile);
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

        /// <summary>
        /// The event fires only after the new rate has been written, and its EventArgs carries no
        /// data.
        /// </summary>
        public void SetChannelXSamplingRate(int channelNumber, string samplesPerSecond)
        {
            int profileNumber = GetProfileNumberForChannel(channelNumber);
            DigitalAttributeBase.SetProfileXSamplingRate(profileNumber, samplesPerSecond);
            SamplingRateChanged?.Invoke(this, new EventArgs());
        }

        /// <summary>
        /// The "UnitOfMeasure" property-change notice is sent after the write, so listeners read
        /// the new unit.
        /// </summary>
        public void SetChannelXUnitOfMeasure(int channelNumber, UnitsOfMeasure value)
        {
            int profileNumber = GetProfileNumberForChannel(channelNumber);
            DigitalAttributeBase.SetProfileXUnitOfMeasure(value, profileNumber);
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
            DigitalAttributeBase.SetProfileXSamplingRate(profileNumber, samplesPerSecond);
        }

        /// <summary>
        /// Applies the same translation as GetProfileXUnitOfMeasure, so reads and writes of the
        /// unit use the same index.
        /// </summary>
        public void SetProfileXUnitOfMeasure(int profileNumber, UnitsOfMeasure unitOfMeasure)
        {
            int IndexForProfile = TranslateChannelNumberToProfileNumber(profileNumber);
            DigitalAttributeBase.SetProfileXUnitOfMeasure(unitOfMeasure, IndexForProfile);
            RaisePropertyChanged("UnitOfMeasure");
        }

        public string GetChannelXSamplingRate(int channelNumber)
        {
            int profileNumber = GetProfileNumberForChannel(channelNumber);
            return DigitalAttributeBase.GetProfileXSamplingRate(profileNumber);
        }

        /// <summary>
        /// GainWithDirection turns the stored setting into a gain string through GainLUT.
        /// </summary>
        public string GetChannelXDirectionXGain(int channelNumber, CalibrationDirections direction)
        {
            int profileNumber = GetProfileNumberForChannel(channelNumber);
            return GainWithDirection.GetChannelXDirectionXGain(profileNumber, direction, GainLUT);
        }

        public void SetChannelXDirectionXGain(int channelNumber, CalibrationDirections direction, string value)
        {
            int profileNumber = GetProfileNumberForChannel(channelNumber);
     
             // The value string is translated through GainLUT by the helper, so it is expected to
             // be one of the entries GetAllGainPossibleValues returns.
             GainWithDirection.SetChannelXDirectionXGain(profileNumber, direction, value, GainLUT);         
        }

        public List<String> GetAllGainPossibleValues()
        {
            return GainLUT.GetEntryValues();
        }

        public string GetProfileXDirectionXGain(int profileNumber, CalibrationDirections direction)
        {
            return GainWithDirection.GetProfileXDirectionXGain(profileNumber, direction, GainLUT);
        }

        public void SetProfileXDirectionXGain(int profileNumber, CalibrationDirections direction, string value)
        {
            GainWithDirection.SetProfileXDirectionXGain(profileNumber, direction, value, GainLUT);
        }

        /// <summary>
        /// Indexes ProfileCalibrationModels directly by channel number, with no profile lookup, and
        /// changes that model's conversion scale.
        /// </summary>
        public void SetChannelXScaleFactor(int channelNumber, double scaleFactor)
        {
            (ProfileCalibrationModels[channelNumber] as ISupportDigitalProfileCalibrationModel).ADCConversionService.ScaleFactor = scaleFactor;
        }

        /// <summary>
        /// Uses the same direct channel indexing as SetChannelXScaleFactor, changing only the
        /// offset applied by the conversion service.
        /// </summary>
        public void SetChannelXOffset(int channelNumber, double offset)
        {
            (ProfileCalibrationModels[channelNumber] as ISupportDigitalProfileCalibrationModel).ADCConversionService.Offset = offset;
        }

        /// <summary>
        /// Tells the device to prepare first, then builds the converter from the conversion service
        /// of the model for channel 0 only; args is ignored.
        /// </summary>
        public void PreStreamingOperations(object[] args = null)
        {
            (DCI as IFirmwareVersion2CommunicationInterface).RunPreStreamingOperations();

            streamDataConverter = new SingleADCStreamDataConverter((GetProfileCalibrationModel<ProfileCalibrationModel>(0) as ISupportDigitalProfileCalibrationModel).ADCConversionService, 4, false);
        }

        /// <summary>
        /// args is ignored and null is passed on; the caller receives whatever object the streaming
        /// helper returns.
        /// </summary>
        public object GetStreamingData(object[] args = null)
        {
            return SupportStreaming.GetStreamingData(null);
        }

        /// <summary>
        /// Wraps one buffer, stamped with the current local time as a string, in a single-item list
        /// and parses it with the converter's own PacketSize. The buffer must be a byte array,
        /// because the cast throws otherwise.
        /// </summary>
        public StreamDataPoint[] GetStreamingDataConverted(object[] args = null)
        {
            Tuple<string, byte[]> streamData = new Tuple<string, byte[]>(DateTime.Now.ToString(), (byte[])GetStreamingData());
            return streamDataConverter.RunDataCollectionParsingLogic(
                new List<Tuple<string, byte[]>>() { streamData }, streamDataConverter.PacketSize, false).ToArray();
        }

        /// <summary>
        /// Discards anything the device returns when streaming stops.
        /// </summary>
        public void PostStreamingOperations(object[] arg = null)
        {
           (DCI as IFirmwareVersion2CommunicationInterface).RunPostStreamingOperations();

            streamDataConverter = null;
        }

        public void PostStreamingOperations(ref byte[] remainingStreamData)
        {
           // A null result, or one that is not a byte array, becomes an empty array, so the caller
           // never receives null.
           var temp = (DCI as IFirmwareVersion2CommunicationInterface).RunPostStreamingOperations() as byte[];
           remainingStreamData = temp == null ? new byte[0] : temp;

            streamDataConverter = null;
        }

        /// <summary>
        /// Builds a new file-based converter on each call, separate from the one used during live
        /// streaming, again from channel 0's model.
        /// </summary>
        public StreamDataConverter GetStreamDataConverter(string rawDataFilePath, string convertedDataFilePath)
        {
            ISupportDigitalProfileCalibrationModel profileCalibrationModel = GetProfileCalibrationModel<ProfileCalibrationModel>(0) as ISupportDigitalProfileCalibrationModel;
            return new SingleADCStreamDataConverter(rawDataFilePath, convertedDataFilePath, profileCalibrationModel.ADCConversionService, 4, false);
        }

        public StreamDataConverter GetStreamDataConverter()
        {
            return new SingleADCStreamDataConverter((GetProfileCalibrationModel<ProfileCalibrationModel>(0) as ISupportDigitalProfileCalibrationModel).ADCConversionService, 4, false);
        }

        /// <summary>
        /// Maps the raw board reading linearly: N = 1200 − (16777215 − raw) / 6990.5067, and the
        /// result is −40 + (N − 80) / 0.28. For example, a raw value of about 9,026,141.2 gives N =
        /// 91.2 and 0 degrees, and about 8,947,847.5 gives N = 80 and −40. Each 6990.5 raw counts
        /// move the result by about 3.57.
        /// </summary>
        public double GetDeviceTemperature()
        {
            double temp = (DCI as IFirmwareVersion2CommunicationInterface).GetBoardTemperatureReading();
            double top = 16777215.0;
            double t82 = 1200.0;
            double slope = (6990.506666666667);
            double t50 = 80.0;
            double t42 = -40.0;
            double slope2 = 0.28;
            double N = t82 - (top - temp) / slope;
            return t42 + (N - t50) / (slope2);
        }

        /// <summary>
        /// Waits a fixed 2000 ms and builds the converter before preparing the device, the reverse
        /// of the order in PreStreamingOperations; args is ignored.
        /// </summary>
        public async Task PreStreamingOperationsAsync(object[] args = null)
        {
            await Task.Delay(2000);

            streamDataConverter = new SingleADCStreamDataConverter((GetProfileCalibrationModel<ProfileCalibrationModel>(0) as ISupportDigitalProfileCalibrationModel).ADCConversionService, 4, false);
            await (DCI as IFirmwareVersion2CommunicationInterface).RunPreStreamingOperationsAsync();
        }
    }
}
