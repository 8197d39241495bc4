/*
 * Channel and profile requests follow one path: a channel member turns the channel into its
 * profile through the base class's GetProfileNumberForChannel, then hands that profile to the
 * digital or analog implementer, while profile members pass the number straight on. The base
 * constructor runs first and fills DCI and ProfileCalibrationModels, and the constructor here then
 * builds both implementers over that same array. A reading asks the device for the raw ADC value
 * and converts it through the channel model's ADCConversionService. Data logging skips the
 * implementers and calls the firmware-2 interface directly.
 */
using System;
using System.Collections.Generic;
using ALDEVIA.DeviceCommunication;
using ALDEVIA.Devices.Factories.Gen1Factories;
using ALDEVIA.EventArgExtensions;
using ALDEVIA.Models.DataLogging;

namespace ALDEVIA.Devices
{
    /// <summary>
    /// Handheld display on Gen1 firmware, with digital calibration and analog offset and span.
    /// Channel members act on the profile the channel has selected; profile members take the
    /// profile number as given.
    /// </summary>
    public class DeviceIHH505 : Gen1DeviceBase, ISupportDigitalCharacteristics, ISupportAnalogCharacteristics
    {
        /// <summary>
        /// Handles loading points, units, sampling rate, direction type and the linearization mode
        /// of the conversion service.
        /// </summary>
        private IDigitalCharacteristicImplementer DigitalAttributeBase { get; set; }
        /// <summary>
        /// Handles only the analog offset and span per profile and direction.
        /// </summary>
        private IAnalogCharacteristicImplementer AnalogAttributeBase { get; set; }
        /// <summary>
        /// Starts false, and the constructor does not push it to the digital implementer, so the
        /// implementer only learns a value once the setter runs.
        /// </summary>
        private bool _useLinearization;

        /// <summary>
        /// Raised with empty EventArgs by SetChannelXSamplingRate. The profile-level path has no
        /// setter here, so nothing else raises it.
        /// </summary>
        public event EventHandler SamplingRateChanged;

        /// <summary>
        /// Progress of DownloadLog, raised once per read of the device's buffer.
        /// </summary>
        public event EventHandler<LogDownloadUpdateEventArgs> LogDownloadUpdate;

        /// <summary>
        /// The factory must be the Gen1 DeviceIHH505Factory, or the cast throws.
        /// </summary>
        internal DeviceIHH505(DeviceFactory factory, string serialNumber, string modelNumber) : base(factory, serialNumber, modelNumber)
        {
            // The cast is made once so that both implementers come from the Gen1 factory, which
            // has the Create methods the base DeviceFactory lacks.
            var typedFactory = (DeviceIHH505Factory)factory;
            // ProfileCalibrationModels is already filled by the base constructor at this point, so
            // the implementer gets the models with each channel's selected profile read in.
            DigitalAttributeBase = typedFactory.CreateDigitalCharacteristicImplementer(ProfileCalibrationModels);
            AnalogAttributeBase = typedFactory.CreateAnalogCharacteristicImplementer(ProfileCalibrationModels);
            ((IFirmwareVersion2CommunicationInterface)DCI).LogDownloadUpdate += (sender, e) => LogDownloadUpdate?.Invoke(this, e);
        }

        /// <summary>
        /// Setting this switches the conversion service of the digital implementer, so later
        /// readings use the new mode.
        /// </summary>
        public bool UseLinearization
        {
            // Returns only the cached field and never queries the device.
            get { return _useLinearization; }
            set
            {
                _useLinearization = value;
                DigitalAttributeBase.UpdateConversionService(_useLinearization);
            }
        }

        /// <summary>
        /// Only the digital implementer is told of the new profile. The analog implementer is not,
        /// because its members take the profile number on every call.
        /// </summary>
        protected override void UpdateProfileChange(int profileNumber)
        {
            DigitalAttributeBase.UpdateProfileNumber(profileNumber);
        }

        #region ISupportDigitalCharacteristics
        /// <summary>
        /// The profile number goes to the implementer untranslated, so it is not run through
        /// TranslateChannelNumberToProfileNumber.
        /// </summary>
        public LoadingPoint GetProfileXLoadingPoint(int profileNumber, int calibrationPoint, CalibrationDirections direction)
        {
            return DigitalAttributeBase.GetLoadingPoint(calibrationPoint, direction, profileNumber);
        }

        public LoadingPoint GetChannelXLoadingPoint(int channelNumber, int calibrationPoint, CalibrationDirections direction)
        {
            // For a channel that has a model, this is the cached ProfileNumber. For example,
            // channel 2 whose model holds profile 7 acts on profile 7, and only a channel beyond
            // the array asks the device.
            int profileNumber = GetProfileNumberForChannel(channelNumber);
            return DigitalAttributeBase.GetLoadingPoint(calibrationPoint, direction, profileNumber);
        }

        public int GetProfileXNumberOfLoadingPoints(int profileNumber)
        {
            return DigitalAttributeBase.GetNumberOfLoadingPoints(profileNumber);
        }

        public int GetChannelXNumberOfLoadingPoints(int channelNumber)
        {
            int profileNumber = GetProfileNumberForChannel(channelNumber);
            return DigitalAttributeBase.GetNumberOfLoadingPoints(profileNumber);
        }

        /// <summary>
        /// This changes only the point count of the profile and raises no event.
        /// </summary>
        public void SetChannelXNumberLoadingPoints(int channelNumber, int value)
        {
            int profileNumber = GetProfileNumberForChannel(channelNumber);
            DigitalAttributeBase.SetNumberOfLoadingPoints(value, profileNumber);
        }

        public IEnumerable<LoadingPoint> GetChannelXAllLoadingPointsForDirection(int channelNumber, CalibrationDirections direction)
        {
            int profileNumber = GetProfileNumberForChannel(channelNumber);
            return DigitalAttributeBase.GetAllLoadingPointsForDirection(direction, profileNumber);
        }

        public void SetChannelXLoadingPoint(int channelNumber, LoadingPoint loadingPoint)
        {
            int profileNumber = GetProfileNumberForChannel(channelNumber);
            DigitalAttributeBase.SetLoadingPoint(loadingPoint, profileNumber);
        }

        public void SetChannelXUnitOfMeasure(int channelNumber, UnitsOfMeasure value)
        {
            int profileNumber = GetProfileNumberForChannel(channelNumber);
            DigitalAttributeBase.SetProfileXUnitOfMeasure(value, profileNumber);
            // Raised only after the write returns, so a throwing write notifies nobody.
            RaisePropertyChanged("UnitOfMeasure");
        }

        /// <summary>
        /// The profile number is used as given. The channel variant below resolves the profile
        /// first.
        /// </summary>
        public UnitsOfMeasure GetProfileXUnitOfMeasure(int profileNumber)
        {
            return DigitalAttributeBase.GetProfileXUnitOfMeasure(profileNumber);
        }

        public UnitsOfMeasure GetChannelXUnitOfMeasure(int channelNumber)
        {
            int profileNumber = GetProfileNumberForChannel(channelNumber);
            return DigitalAttributeBase.GetProfileXUnitOfMeasure(profileNumber);
        }

        /// <summary>
        /// Without loading points there is no conversion curve, so the reading is NaN.
        /// </summary>
        public double GetChannelXReading(int channelNumber)
        {
            // The ADC value is requested before the loading-point check, so the device is read
            // even when the result will be NaN.
            uint adc = GetChannelXNormalDataRequest(channelNumber);
            // The model is taken by channel index directly, not by profile number.
            var profileCalibrationModel = GetProfileCalibrationModel<ProfileCalibrationModel>(channelNumber) as ISupportDigitalProfileCalibrationModel;
            if (profileCalibrationModel.ADCConversionService.NumberOfLoadingPoints == 0)
            {
                return double.NaN;
            }
            return profileCalibrationModel.ADCConversionService.ConvertADC(adc);
        }

        /// <summary>
        /// Each channel's model carries its own table (IHH505SamplingRateLUT, or the second ADC's
        /// table on channels 1 to 4).
        /// </summary>
        public List<string> GetChannelXSamplingRatePossibleValues(int channelNumber)
        {
            // Looks up the model by channel index and reads the list of allowed rate strings from
            // that model's lookup table.
            return GetProfileCalibrationModel<DeviceIPM505ProfileCalibrationModel>(channelNumber).SamplingRateLUT.GetEntryValues();
        }

        public void SetChannelXSamplingRate(int channelNumber, string samplesPerSecond)
        {
            // The write goes to the channel's current profile, so every channel that shares the
            // profile gets the new rate.
            int profileNumber = GetProfileNumberForChannel(channelNumber);
            DigitalAttributeBase.SetProfileXSamplingRate(profileNumber, samplesPerSecond);
            // Raised after the write has returned, so listeners can read back the new rate.
            SamplingRateChanged?.Invoke(this, new EventArgs());
        }

        /// <summary>
        /// The profile number is not translated here, unlike the QIA123 getter.
        /// </summary>
        public string GetProfileXSamplingRate(int profileNumber)
        {
            return DigitalAttributeBase.GetProfileXSamplingRate(profileNumber);
        }

        public string GetChannelXSamplingRate(int channelNumber)
        {
            int profileNumber = GetProfileNumberForChannel(channelNumber);
            return DigitalAttributeBase.GetProfileXSamplingRate(profileNumber);
        }

        public string GetChannelXDirectionXType(int channelNumber, CalibrationDirections direction)
        {
            int profileNumber = GetProfileNumberForChannel(channelNumber);
            // Returns the type the implementer stores for one direction of the channel's profile.
            return DigitalAttributeBase.GetProfileXDirectionType(profileNumber, direction);
        }

        /// <summary>
        /// Scale factor and offset change the channel's conversion in memory only.
        /// </summary>
        public void SetChannelXScaleFactor(int channelNumber, double scaleFactor)
        {
            (ProfileCalibrationModels[channelNumber] as ISupportDigitalProfileCalibrationModel).ADCConversionService.ScaleFactor = scaleFactor;
        }

        /// <summary>
        /// Like the scale factor, this indexes the array by channel, so a channel beyond its length
        /// throws IndexOutOfRangeException.
        /// </summary>
        public void SetChannelXOffset(int channelNumber, double offset)
        {
            (ProfileCalibrationModels[channelNumber] as ISupportDigitalProfileCalibrationModel).ADCConversionService.Offset = offset;
        }
        #endregion

        #region ISupportAnalogCharacteristics
        public uint GetProfileXDirectionXOffset(int profileNumber, CalibrationDirections direction)
        {
            // The value comes from the analog implementer for that profile and direction, with no
            // channel lookup.
            return AnalogAttributeBase.GetProfileXDirectionXOffset(profileNumber, direction);
        }

        public uint GetChannelXDirectionXOffset(int channelNumber, CalibrationDirections direction)
        {
            // Same call as the profile variant, once the channel's current profile is known.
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

        /// <summary>
        /// Analog writes raise no event and leave the digital conversion service untouched.
        /// </summary>
        public void SetProfileXDirectionXOffset(int profileNumber, CalibrationDirections direction, uint offset)
        {
            AnalogAttributeBase.SetProfileXDirectionXOffset(profileNumber, direction, offset);
        }

        public void SetChannelXDirectionXOffset(int channelNumber, CalibrationDirections direction, uint offset)
        {
            int profileNumber = GetProfileNumberForChannel(channelNumber);
            AnalogAttributeBase.SetProfileXDirectionXOffset(profileNumber, direction, offset);
        }

        public void SetProfileXDirectionXSpan(int profileNumber, CalibrationDirections direction, uint span)
        {
            AnalogAttributeBase.SetProfileXDirectionXSpan(profileNumber, direction, span);
        }

        /// <summary>
        /// The parameter is named directions but carries a single direction, just as in the offset
        /// setter.
        /// </summary>
        public void SetChannelXDirectionXSpan(int channelNumber, CalibrationDirections directions, uint span)
        {
            int profileNumber = GetProfileNumberForChannel(channelNumber);
            AnalogAttributeBase.SetProfileXDirectionXSpan(profileNumber, directions, span);
        }
        #endregion

        #region Data logging
        /// <summary>
        /// The header of a stored log: its state, time stamp, source, rate, length and the
        /// calibration of the profile it was taken with.
        /// </summary>
        public ISupportDataLoggingPreamble GetDataLoggingPreamble(int logIndex)
        {
            // The preamble object gets the index as a byte, while the interface read gets the int
            // index and false.
            return new IHH505DataLoggingPreamble((byte)logIndex, ((IFirmwareVersion2CommunicationInterface)DCI).GetDataLoggingPreamble(logIndex, false));
        }

        /// <summary>
        /// Downloads the log that the preamble describes; LogDataService turns the preamble and
        /// these bytes into readings. The length asked for counts the reply's 5 leading bytes.
        /// </summary>
        public byte[] DownloadLog(ISupportDataLoggingPreamble preamble)
        {
            // For example, a preamble Length of 100 asks the device for 105 bytes. Progress comes
            // through LogDownloadUpdate, which the constructor forwards with this device as the
            // sender.
            return ((IFirmwareVersion2CommunicationInterface)DCI).GetDeviceLogData(preamble.LogNoteIndex, preamble.Length + 5);
        }
        #endregion
    }
}
