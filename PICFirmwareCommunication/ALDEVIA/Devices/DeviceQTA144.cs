/*
 * Maps a channel-based and profile-based device API onto four helper objects that the device
 * factory builds from one shared set of profile calibration models. Channel members first turn the
 * channel into its profile number with GetProfileNumberForChannel, then forward to the digital,
 * analog, pulse-rotation or encoder-reading helper. Profile members skip that lookup and forward
 * directly. Some pulses-per-rotation and encoder-state operations bypass the helpers and call the
 * communication interface DCI, cast to the firmware-version-2 interface. A channel reading is a
 * raw ADC request converted by the conversion service of that channel's calibration model.
 */
using ALDEVIA.DeviceCommunication;
using ALDEVIA.LookUpTables;
using ALDEVIA.Models.Encoder;
using System;
using System.Collections.Generic;
using System.Linq;
namespace ALDEVIA.Devices
{
    /// <summary>
    /// Device type that implements the analog, digital, encoder-reading and pulses-per-rotation
    /// interfaces by delegating to helper objects created in its constructor.
    /// </summary>
    class DeviceQTA144 : Gen1DeviceBase, ISupportAnalogCharacteristics, ISupportDigitalCharacteristics, ISupportEncoderReading, ISupportPulsesPerRotation
    {
        /// <summary>
        /// Raised only by SetChannelXSamplingRate, after the new rate has been written;
        /// SetProfileXSamplingRate does not raise it.
        /// </summary>
        public event EventHandler SamplingRateChanged;

        /// <summary>
        /// Lookup table passed to every encoder-reading call (readings, sampling-rate get/set and
        /// the list of possible values); replacing it through the setter changes how all later
        /// encoder sampling rates are translated.
        /// </summary>
        public CommonLookUpTable encoderLUT { get; set; } = new QTA144EncoderSamplingRateLUT();

        IDigitalCharacteristicImplementer DigitalAttributeBase { get; set; }

        IAnalogCharacteristicImplementer AnalogAttributeBase { get; set; }

        IPulseRotationCharacteristicImplementer SupportPulsesPerRotation {  get; set; }
        ISupportEncoderReadingCharacteristicImplementer SupportEncoderReading {  get; set; }
        /// <summary>
        /// The factory must be a DeviceQTA144Factory, or the cast throws InvalidCastException. The
        /// base constructor runs first, and all four helpers receive the ProfileCalibrationModels
        /// it leaves behind, so they share that calibration state.
        /// </summary>
        internal DeviceQTA144(DeviceFactory factory, string serialNumber, string modelNumber) : base(factory, serialNumber, modelNumber)
        {
            DeviceQTA144Factory qta144Factory = (DeviceQTA144Factory)factory;
            
            DigitalAttributeBase = qta144Factory.CreateDigitalCharacteristicImplementer(ProfileCalibrationModels);

            AnalogAttributeBase = qta144Factory.CreateAnalogCharacteristicImplementer(ProfileCalibrationModels);

            SupportPulsesPerRotation = qta144Factory.CreatePulseRotationCharacteristicImplementer(ProfileCalibrationModels);

            SupportEncoderReading = qta144Factory.CreateSupportEncoderReadingCharacteristicImplementer(ProfileCalibrationModels);
        }

        /// <summary>
        /// Channels 1 to 4 each map to the single profile with the same number: channel 3 gives
        /// ["3"]. Any other channel number, such as 0 or 5, gets profile "0" plus
        /// Enumerable.Range(5, 10), which is profiles 5 through 14. That makes eleven entries: "0",
        /// "5", …, "14".
        /// </summary>
        public override IEnumerable<string> GetAvailableProfilesForChannel(int channelNumber)
        {
            List<string> availableProfiles = new List<string>();
            if (channelNumber < 1 || channelNumber > 4)
            {
                List<string> stringList = Enumerable.Range(5, 10).Select(x => x.ToString()).ToList();
                availableProfiles.Add("0");
                availableProfiles.AddRange(stringList);
            }
            else { availableProfiles.Add(channelNumber.ToString());}
            return availableProfiles;
        }

        /// <summary>
        /// Like the other ChannelX members, this resolves the profile currently assigned to the
        /// channel, so the result follows whichever profile that channel uses at the moment of the
        /// call.
        /// </summary>
        public IEnumerable<LoadingPoint> GetChannelXAllLoadingPointsForDirection(int channelNumber, CalibrationDirections direction)
        {
            int profileNumber = GetProfileNumberForChannel(channelNumber);
            return DigitalAttributeBase.GetAllLoadingPointsForDirection(direction, profileNumber);
        }
        
        public string GetChannelXDirectionXType(int channelNumber, CalibrationDirections direction)
        {
            int profileNumber = GetProfileNumberForChannel(channelNumber);
            return DigitalAttributeBase.GetProfileXDirectionType(profileNumber,direction);
        }

        public uint GetChannelXDirectionXOffset(int channelNumber, CalibrationDirections direction)
        {
            int profileNumber = GetProfileNumberForChannel(channelNumber);
            return AnalogAttributeBase.GetProfileXDirectionXOffset(profileNumber, direction);
        }

        public uint GetChannelXDirectionXSpan(int channelNumber, CalibrationDirections direction)
        {
            int profileNumber = GetProfileNumberForChannel(channelNumber);
            return AnalogAttributeBase.GetProfileXDirectionXSpan(profileNumber, direction);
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
        /// The raw ADC value is requested before the calibration check, so the device is queried
        /// even when the result turns out to be NaN.
        /// </summary>
        public double GetChannelXReading(int channelNumber)
        {
            uint adcValue = GetChannelXNormalDataRequest(channelNumber);
            // A calibration with zero loading points has nothing to convert against, so the
            // reading is reported as NaN instead of being passed to ConvertADC.
            if(((GetProfileCalibrationModel<ProfileCalibrationModel>(channelNumber) as ISupportDigitalProfileCalibrationModel).ADCConversionService.NumberOfLoadingPoints) == 0)
            {
                return double.NaN;
            }
            return(GetProfileCalibrationModel<ProfileCalibrationModel>(channelNumber) as ISupportDigitalProfileCalibrationModel).ADCConversionService.ConvertADC(adcValue);
        }

        public double GetChannelXReadingConvertedToUnit(int channelNumber, UnitsOfMeasure convertedToUnit)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Returns the sampling rate as the string form stored in the profile.
        /// GetChannelXSamplingRatePossibleValues lists the accepted strings.
        /// </summary>
        public string GetChannelXSamplingRate(int channelNumber)
        {
            int profileNumber = GetProfileNumberForChannel(channelNumber);
            return DigitalAttributeBase.GetProfileXSamplingRate(profileNumber);
        }

        public List<string> GetChannelXSamplingRatePossibleValues(int channelNumber)
        {
            // The model for the channel must be a DeviceQTA144ProfileCalibrationModel, because the
            // possible rates come from that type's own SamplingRateLUT.
            var readProfile = GetProfileCalibrationModel<DeviceQTA144ProfileCalibrationModel>(channelNumber);
            return readProfile.SamplingRateLUT.GetEntryValues();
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

        public uint GetProfileXDirectionXOffset(int profileNumber, CalibrationDirections direction)
        {
            return AnalogAttributeBase.GetProfileXDirectionXOffset(profileNumber, direction);
        }

        public uint GetProfileXDirectionXSpan(int profileNumber, CalibrationDirections direction)
        {
            return AnalogAttributeBase.GetProfileXDirectionXSpan(profileNumber, direction);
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
            return DigitalAttributeBase.GetProfileXUnitOfMeasure(profileNumber);
        }

        public void SetChannelXDirectionXOffset(int channelNumber, CalibrationDirections direction, uint offset)
        {
            int profileNumber = GetProfileNumberForChannel(channelNumber);
            AnalogAttributeBase.SetProfileXDirectionXOffset(profileNumber, direction, offset);
        }

        public void SetChannelXDirectionXSpan(int channelNumber, CalibrationDirections directions, uint span)
        {
            int profileNumber = GetProfileNumberForChannel(channelNumber);
            AnalogAttributeBase.SetProfileXDirectionXSpan(profileNumber, directions, span);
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
        /// The rate is written before SamplingRateChanged fires, so handlers that read it back see
        /// the new value.
        /// </summary>
        public void SetChannelXSamplingRate(int channelNumber, string samplesPerSecond)
        {
            int profileNumber = GetProfileNumberForChannel(channelNumber);
            DigitalAttributeBase.SetProfileXSamplingRate(profileNumber, samplesPerSecond);
            SamplingRateChanged?.Invoke(this, new EventArgs());
        }

        public void SetChannelXUnitOfMeasure(int channelNumber, UnitsOfMeasure value)
        {
            int profileNumber = GetProfileNumberForChannel(channelNumber);
            DigitalAttributeBase.SetProfileXUnitOfMeasure(value, profileNumber);
            // Both unit setters raise the same "UnitOfMeasure" notification, whether the unit was
            // changed through a channel or through a profile.
            this.RaisePropertyChanged("UnitOfMeasure");
        }

        public void SetProfileXDirectionXOffset(int profileNumber, CalibrationDirections direction, uint offset)
        {
            AnalogAttributeBase.SetProfileXDirectionXOffset(profileNumber, direction, offset);
        }

        public void SetProfileXDirectionXSpan(int profileNumber, CalibrationDirections direction, uint span)
        {
            AnalogAttributeBase.SetProfileXDirectionXSpan(profileNumber, direction, span);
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

        public void SetProfileXUnitOfMeasure(int profileNumber, UnitsOfMeasure unitOfMeasure)
        {
            DigitalAttributeBase.SetProfileXUnitOfMeasure(unitOfMeasure, profileNumber);
            this.RaisePropertyChanged("UnitOfMeasure");
        }

        #region EncoderReading
        /// <summary>
        /// Returns RPM and angle together, using encoderLUT to interpret the encoder settings.
        /// </summary>
        public EncoderReadingModel GetEncoderReadings()
        {
            return SupportEncoderReading.GetRPMandAngle(encoderLUT);
        }
        #endregion

        #region Pulses Per Rotation
        public int GetChannelXPulsesPerRotation(int channelNumber)
        {
            int profileNumber = GetProfileNumberForChannel(channelNumber);
            // The channel variant goes through the pulse-rotation helper, while the profile
            // variant below reads the value directly from the firmware interface.
            return SupportPulsesPerRotation.GetChannelXPulsesPerRotation(profileNumber);
        }

        public int GetProfileXPulsesPerRotation(int profileNumber)
        {
            // Reads pulses per rotation straight from the firmware-version-2 interface and
            // converts the value to int.
            var iface = DCI as IFirmwareVersion2CommunicationInterface;
            return (int)iface.GetProfileXEncoderPPR(profileNumber);
        }

        public void SetChannelXPulsesPerRotation(int channelNumber, int value)
        {
            int profileNumber = GetProfileNumberForChannel(channelNumber);
            SupportPulsesPerRotation.SetChannelXPulsesPerRotation(profileNumber, value);
        }

        public void SetProfileXPulsesPerRotation(int profileNumber, int value)
        {
            var iface = DCI as IFirmwareVersion2CommunicationInterface;
            // The value is narrowed to ushort. In the default unchecked context, values outside
            // 0–65535 wrap: 70000 is sent as 4464.
            iface.SetProfileXEncoderPPR(profileNumber, (ushort)value);
        }
        #endregion
        #region EncoderRPM

        public string GetChannelXEncoderSamplingRate(int channelNumber)
        {
            int profileNumber = GetProfileNumberForChannel(channelNumber);
            // Translates between the stored encoder sampling setting and its string through
            // encoderLUT. The setter below uses the same table, so a value set here reads back in
            // the same form.
            return SupportEncoderReading.GetChannelXEncoderSamplingRate(profileNumber, encoderLUT);
        }

        public void SetChannelXEncoderSamplingRate(int channelNumber, string samplingRate)
        {
            int profileNumber = GetProfileNumberForChannel(channelNumber);
            SupportEncoderReading.SetChannelXEncoderSamplingRate(profileNumber, samplingRate, encoderLUT);
        }
        /// <summary>
        /// Returns the encoder sampling-rate strings that encoderLUT accepts. These are independent
        /// of any channel or profile.
        /// </summary>
        public List<string> GetPossibleEncoderSamplingRateValues()
        {
            return SupportEncoderReading.GetPossibleEncoderSamplingRateValues(encoderLUT);
        }
        #endregion

        /// <summary>
        /// Runs when a profile change happens. Only the digital helper is told the new profile
        /// number; the analog, pulse-rotation and encoder helpers are not notified here.
        /// </summary>
        protected override void UpdateProfileChange(int profileNumber)
        {
            DigitalAttributeBase.UpdateProfileNumber(profileNumber);
        }

        /// <summary>
        /// The `new` modifier hides the base member, so callers that hold a base-class reference
        /// still run the base version. The model is picked by indexing ProfileCalibrationModels
        /// with the channel number directly, not through GetProfileCalibrationModel. The change
        /// takes effect in the next ConvertADC call made by GetChannelXReading.
        /// </summary>
        public new void SetChannelXScaleFactor(int channelNumber, double scaleFactor)
        {
            (ProfileCalibrationModels[channelNumber] as ISupportDigitalProfileCalibrationModel).ADCConversionService.ScaleFactor = scaleFactor;
        }

        /// <summary>
        /// Same hiding and direct indexing as SetChannelXScaleFactor, but this one sets the
        /// conversion service's offset.
        /// </summary>
        public new void SetChannelXOffset(int channelNumber, double offset)
        {
            (ProfileCalibrationModels[channelNumber] as ISupportDigitalProfileCalibrationModel).ADCConversionService.Offset = offset;
        }

        public EncoderSynchronization GetChannelXEncoderSynchronization(int channelNumber)
        {
            throw new NotImplementedException();
        }

        public void SetChannelXEncoderSynchronization(int channelNumber, EncoderSynchronization mode)
        {
            throw new NotImplementedException();
        }
        /// <summary>
        /// Converts the pulses-per-rotation int to uint; in an unchecked context a negative value
        /// would wrap to a large number.
        /// </summary>
        public uint GetChannelXEncoderPPR(int channelNumber)
        {
            return (uint)GetChannelXPulsesPerRotation(channelNumber);
        }

        public void SetChannelXEncoderState(int channel, bool doEnable)
        {
            var iface = DCI as IFirmwareVersion2CommunicationInterface;
            // The firmware takes the enable flag as an integer: 1 for enabled, 0 for disabled.
            iface.SetDeviceChannelEncoderState(channel, doEnable ? 1 : 0);
        }
        public bool ChannnelXEncoderIsEnabled(int channel)
        {
            var iface = DCI as IFirmwareVersion2CommunicationInterface;
            // Any nonzero state reported by the firmware counts as enabled, not only the value 1
            // written by SetChannelXEncoderState.
            return iface.GetDeviceChannelEncoderState(channel) != 0;
        }

        public bool UseLinearization 
        { 
            get => throw new NotImplementedException();
            set => throw new NotImplementedException(); 
        }
    }
}
