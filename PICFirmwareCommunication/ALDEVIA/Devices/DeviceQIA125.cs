/*
 * Exposes one digital device's calibration, readings, sampling rate, unit of measure, temperature
 * and sensor health by delegating to implementers that the constructor gets from a
 * DeviceQIA125Factory. The implementers are all built over the device's ProfileCalibrationModels
 * array, so they share per-profile state. Each calibration operation comes in two forms. The
 * ProfileX methods pass their argument through TranslateChannelNumberToProfileNumber. The ChannelX
 * methods look up the profile currently assigned to the channel with GetProfileNumberForChannel.
 * GetChannelXReading reads the ADC through the base class and converts it with the model's
 * conversion service, not through the digital implementer.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using ALDEVIA.DeviceCommunication;


namespace ALDEVIA.Devices
{
    /// <summary>
    /// Digital device with temperature and sensor health. An analog implementer is created for it
    /// but no member here calls it.
    /// </summary>
    class DeviceQIA125 : Gen1DeviceBase, ISupportDigitalCharacteristics, ISupportTemperature, ISupportSensorHealth
    {
        /// <summary>
        /// Almost every calibration call in this class goes to this implementer; the analog one is
        /// stored but never used.
        /// </summary>
        private IDigitalCharacteristicImplementer _PCIDigitalAttributeService { get; set; }
        private IAnalogCharacteristicImplementer _PCIAnalogAttributeService { get; set; }
        private ITemperatureCharacteristicImplementer Temperature { get; set; }
        private ISupportSensorHealthCharacteristicImplementer SensorHealth { get; set; }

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
                // The field is assigned before the call, so the getter reports the new mode even
                // if UpdateConversionService throws.
                this._PCIDigitalAttributeService.UpdateConversionService(_useLinearization);
            }
        }
        /// <summary>
        /// Starts as false and reflects only values set through UseLinearization, not whichever
        /// conversion the implementer actually holds.
        /// </summary>
        private bool _useLinearization;

        /// <summary>
        /// Only SetChannelXSamplingRate raises this event; the ProfileX sampling-rate setter does
        /// not.
        /// </summary>
        public event EventHandler SamplingRateChanged;

        /// <summary>
        /// The factory must be a DeviceQIA125Factory, or the cast throws.
        /// </summary>
        internal DeviceQIA125(DeviceFactory factory, string serialNumber, string modelNumber)
        : base(factory, serialNumber, modelNumber)
        {
            // The cast comes before any implementer is created, so a wrong factory type leaves
            // every implementer property unset.
            var typedFactory = (DeviceQIA125Factory)factory;

            // All four implementers receive the same ProfileCalibrationModels array, so model
            // changes made by one are visible through the others and through GetChannelXReading.
            this._PCIDigitalAttributeService = typedFactory.CreateDigitalCharacteristicImplementer(this.ProfileCalibrationModels);
            this._PCIAnalogAttributeService = typedFactory.CreateAnalogCharacteristicImplementer(this.ProfileCalibrationModels);
            this.SensorHealth = typedFactory.CreateSupportSensorHealthCharacteristicImplementer(this.ProfileCalibrationModels);
            this.Temperature = typedFactory.CreateTemperatureCharacteristicImplementor(this.ProfileCalibrationModels);
        }

        protected override void UpdateProfileChange(int profileNumber)
        {
            // Only the digital implementer is told of the new profile number; the temperature,
            // sensor health and analog implementers are not.
            this._PCIDigitalAttributeService.UpdateProfileNumber(profileNumber);
        }

        /// <summary>
        /// Every ProfileX accessor below passes its profile number through
        /// TranslateChannelNumberToProfileNumber before delegating.
        /// </summary>
        public IEnumerable<LoadingPoint> GetProfileXAllLoadingPointsForDirection(int profileNumber, CalibrationDirections direction)
        {
            // The translated value is held in channelNumber but is passed in the implementer's
            // profile-number argument.
            var channelNumber = this.TranslateChannelNumberToProfileNumber(profileNumber);
            return this._PCIDigitalAttributeService.GetAllLoadingPointsForDirection(direction, channelNumber);
        }

        public LoadingPoint GetProfileXLoadingPoint(int profileNumber, int calibrationPoint, CalibrationDirections direction)
        {
            var channelNumber = this.TranslateChannelNumberToProfileNumber(profileNumber);
            return this._PCIDigitalAttributeService.GetLoadingPoint(calibrationPoint, direction, channelNumber);
        }

        public int GetProfileXNumberOfLoadingPoints(int profileNumber)
        {
            var channelNumber = this.TranslateChannelNumberToProfileNumber(profileNumber);
            return this._PCIDigitalAttributeService.GetNumberOfLoadingPoints(channelNumber);
        }

        public void SetProfileXLoadingPoint(int profileNumber, LoadingPoint loadingPoint)
        {
            var channelNumber = this.TranslateChannelNumberToProfileNumber(profileNumber);
            this._PCIDigitalAttributeService.SetLoadingPoint(loadingPoint, channelNumber);
        }

        public void SetProfileXNumberOfLoadingPoints(int profileNumber, int numberOfLoadingPoints)
        {
            var channelNumber = this.TranslateChannelNumberToProfileNumber(profileNumber);
            this._PCIDigitalAttributeService.SetNumberOfLoadingPoints(numberOfLoadingPoints, channelNumber);
        }

        /// <summary>
        /// This override is left empty, so no conversion properties are initialized for this
        /// device.
        /// </summary>
        protected override void InitializeConversionProperties()
        {
        }

        public void SetProfileXUnitOfMeasure(int profileNumber, UnitsOfMeasure unitOfMeasure)
        {
            int channelNumber = this.TranslateChannelNumberToProfileNumber(profileNumber);
            this._PCIDigitalAttributeService.SetProfileXUnitOfMeasure(unitOfMeasure, channelNumber);
            // Only this setter raises PropertyChanged for "UnitOfMeasure";
            // SetChannelXUnitOfMeasure changes the unit without notifying.
            this.RaisePropertyChanged("UnitOfMeasure");
        }

        public UnitsOfMeasure GetProfileXUnitOfMeasure(int profileNumber)
        {
            int channelNumber = this.TranslateChannelNumberToProfileNumber(profileNumber);
            return this._PCIDigitalAttributeService.GetProfileXUnitOfMeasure(channelNumber);
        }

        /// <summary>
        /// Without loading points there is no conversion curve, so the reading comes back as NaN.
        /// The ADC value has already been requested from the device by then.
        /// </summary>
        public double GetChannelXReading(int channelNumber)
        {
            // The base class performs the request using the channel number, with no profile
            // lookup.
            uint adc = GetChannelXNormalDataRequest(channelNumber);

            // The model is looked up by channel number and cast to
            // ISupportDigitalProfileCalibrationModel; a model that does not implement that
            // interface throws InvalidCastException here.
            if (((ISupportDigitalProfileCalibrationModel)this.GetProfileCalibrationModel<ProfileCalibrationModel>(channelNumber)).ADCConversionService.NumberOfLoadingPoints == 0)
            {
                return double.NaN;
            }
            // Converting through the model's own service means a ScaleFactor or Offset set by
            // SetChannelXScaleFactor or SetChannelXOffset applies to this reading.
            return ((ISupportDigitalProfileCalibrationModel)this.GetProfileCalibrationModel<ProfileCalibrationModel>(channelNumber)).ADCConversionService.ConvertADC(adc);
        }

        public List<string> GetChannelXSamplingRatePossibleValues(int channelNumber)
        {
            // The model is fetched as DeviceQIA125ProfileCalibrationModel by channel number, and
            // its SamplingRateLUT entry values are returned as the list.
            return this.GetProfileCalibrationModel<DeviceQIA125ProfileCalibrationModel>(channelNumber).SamplingRateLUT.GetEntryValues();
        }

        /// <summary>
        /// As in GetProfileXSamplingRate, the profile number here is translated, and no
        /// SamplingRateChanged event is raised.
        /// </summary>
        public void SetProfileXSamplingRate(int profileNumber, string samplesPerSecond)
        {
            // The translated number goes to the implementer as its profile argument, as in the
            // other ProfileX methods.
            int channelNumber = this.TranslateChannelNumberToProfileNumber(profileNumber);
            this._PCIDigitalAttributeService.SetProfileXSamplingRate(channelNumber, samplesPerSecond);
        }

        public string GetProfileXSamplingRate(int profileNumber)
        {
            int channelNumber = this.TranslateChannelNumberToProfileNumber(profileNumber);
            return this._PCIDigitalAttributeService.GetProfileXSamplingRate(channelNumber);
        }

        /// <summary>
        /// Channels 1 to 4 map only to their own profile; any other channel gets profile 0 plus 5
        /// through 14.
        /// </summary>
        public override IEnumerable<string> GetAvailableProfilesForChannel(int channelNumber)
        {
            var profileNumbers = new List<string>();
            if (channelNumber < 1 || channelNumber > 4)
            {
                // Range(5, 10) yields the ten numbers 5 to 14, so channel 0 gets eleven entries:
                // "0", then "5" through "14". Channel 3, by contrast, gets just "3".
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

        /// <summary>
        /// SamplingRateChanged is raised only after the write has completed without throwing.
        /// </summary>
        public void SetChannelXSamplingRate(int channelNumber, string samplesPerSecond)
        {
            // The profile used is whichever one the channel is currently assigned, so the same
            // channel can write to different profiles over time.
            var profileNumber = this.GetProfileNumberForChannel(channelNumber);
            this._PCIDigitalAttributeService.SetProfileXSamplingRate(profileNumber, samplesPerSecond);
            // Invoked with this device as sender and empty EventArgs; with no subscribers the
            // null-conditional skips it.
            SamplingRateChanged?.Invoke(this, new EventArgs());
        }

        public string GetChannelXSamplingRate(int channelNumber)
        {
            var profileNumber = this.GetProfileNumberForChannel(channelNumber);
            return this._PCIDigitalAttributeService.GetProfileXSamplingRate(profileNumber);
        }

        public void SetChannelXUnitOfMeasure(int channelNumber, UnitsOfMeasure value)
        {
            // Unlike SetProfileXUnitOfMeasure, this path raises no PropertyChanged.
            var profileNumber = this.GetProfileNumberForChannel(channelNumber);
            this._PCIDigitalAttributeService.SetProfileXUnitOfMeasure(value, profileNumber);
        }

        public UnitsOfMeasure GetChannelXUnitOfMeasure(int channelNumber)
        {
            var profileNumber = this.GetProfileNumberForChannel(channelNumber);
            return this._PCIDigitalAttributeService.GetProfileXUnitOfMeasure(profileNumber);
        }

        public IEnumerable<LoadingPoint> GetChannelXAllLoadingPointsForDirection(int channelNumber, CalibrationDirections direction)
        {
            // Like the other ChannelX methods, this delegates with the channel's current profile,
            // not the channel number.
            var profileNumber = this.GetProfileNumberForChannel(channelNumber);
            return this._PCIDigitalAttributeService.GetAllLoadingPointsForDirection(direction, profileNumber);
        }

        public int GetChannelXNumberOfLoadingPoints(int channelNumber)
        {
            var profileNumber = this.GetProfileNumberForChannel(channelNumber);
            return this._PCIDigitalAttributeService.GetNumberOfLoadingPoints(profileNumber);
        }

        /// <summary>
        /// The count is written for the channel's current profile; other profiles keep their own
        /// counts.
        /// </summary>
        public void SetChannelXNumberLoadingPoints(int channelNumber, int value)
        {
            var profileNumber = this.GetProfileNumberForChannel(channelNumber);
            this._PCIDigitalAttributeService.SetNumberOfLoadingPoints(value, profileNumber);
        }

        public LoadingPoint GetChannelXLoadingPoint(int channelNumber, int calibrationPoint, CalibrationDirections direction)
        {
            var profileNumber = this.GetProfileNumberForChannel(channelNumber);
            return this._PCIDigitalAttributeService.GetLoadingPoint(calibrationPoint, direction, profileNumber);
        }

        public void SetChannelXLoadingPoint(int channelNumber, LoadingPoint loadingPoint)
        {
            var profileNumber = this.GetProfileNumberForChannel(channelNumber);
            this._PCIDigitalAttributeService.SetLoadingPoint(loadingPoint, profileNumber);
        }

        /// <summary>
        /// The raw channel number is passed on, not the profile assigned to the channel.
        /// </summary>
        public string GetChannelXSensorHealth(int channelNumber)
        {
            return this.SensorHealth.GetChannelXSensorHealth(channelNumber);
        }

        public double GetDeviceTemperature()
        {
            // Device-wide value; no channel or profile is involved.
            return this.Temperature.GetDeviceTemperature();
        }

        public string GetChannelXDirectionXType(int channelNumber, CalibrationDirections direction)
        {
            // Direction type is stored per profile, so two channels sharing a profile report the
            // same type.
            var profileNumber = this.GetProfileNumberForChannel(channelNumber);
            return this._PCIDigitalAttributeService.GetProfileXDirectionType(profileNumber, direction);
        }

        /// <summary>
        /// ProfileCalibrationModels is indexed by channel number, and the value is changed only in
        /// memory on the conversion service.
        /// </summary>
        public void SetChannelXScaleFactor(int channelNumber, double scaleFactor)
        {
            ((ISupportDigitalProfileCalibrationModel)this.ProfileCalibrationModels[channelNumber]).ADCConversionService.ScaleFactor = scaleFactor;
        }

        /// <summary>
        /// Only the conversion service's Offset is written; the model's ADCConversionOffset
        /// property is left as it was, and the index is the channel number, as in
        /// SetChannelXScaleFactor.
        /// </summary>
        public void SetChannelXOffset(int channelNumber, double offset)
        {
            ((ISupportDigitalProfileCalibrationModel)this.ProfileCalibrationModels[channelNumber]).ADCConversionService.Offset = offset;
        }
    }
}
