/*
 * Wraps one Gen1 USB device that has five channels (0 to 4) and two calibration profiles. It turns
 * raw ADC counts into readings and drives streaming, shunt and TEDS sensor-memory features. The
 * constructor asks the factory for one helper object per feature, each built from the same
 * ProfileCalibrationModels list. Most public methods check the channel, map it to its selected
 * profile and forward the call to one of those helpers, and calibration, unit and sampling-rate
 * setters raise PropertyChanged. When the item number matches ProEliteItemNumber, construction and
 * every profile change read the connected TEDS; on profile 0 they also rebuild the profile's
 * loading points from the values stored there.
 */
using ALDEVIA.DeviceCommunication;
using ALDEVIA.LookUpTables;
using Newtonsoft.Json.Linq;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;

namespace ALDEVIA.Devices
{
    public class DeviceUSB225 : Gen1DeviceBase, ISupportDigitalCharacteristics, ISupportStreaming, ISupportTemperature, ISupportTEDS, ISupportShuntWithOptions
    {

        /// <summary>
        /// Compared with GetItemNumber() in the constructor and in SetupTEDSIfAvailable. A match
        /// keeps the profile's own sampling-rate table and enables TEDS handling. Any other item
        /// number gets the standard table, and TEDS setup is skipped.
        /// </summary>
        private String ProEliteItemNumber = "FSH04454";

        /// <summary>
        /// Backing value for UseLinearization. Only the setter pushes the value into the conversion
        /// service, so assigning this field directly leaves the conversion unchanged.
        /// </summary>
        private bool _useLinearization;

        private Gen1BaseStreamDataConverter streamDataConverter;

        private string _cachedSamplingRateForTEDS = null;

        /// <summary>
        /// Raised only by SetChannelXSamplingRate, after the rate has been written. The internal
        /// SetProfileXSamplingRate raises PropertyChanged but not this event.
        /// </summary>
        public event EventHandler SamplingRateChanged;

        #region private methods

        internal DeviceUSB225(DeviceFactory factory, string serialNumber, string modelNumber)
            : base(factory, serialNumber, modelNumber)
        {
            
            // The factory must be a DeviceUSB220Gen1Factory, or this cast throws
            // InvalidCastException.
            var deviceFactoryCommon = (DeviceUSB220Gen1Factory)factory;

            // The table swap on model 0 happens before any helper is created from
            // ProfileCalibrationModels.
            if (GetItemNumber() != ProEliteItemNumber)
            {
                (ProfileCalibrationModels[0] as DeviceUSB225ProfileCalibrationModel).SamplingRateLUT = new DeviceUSB225StandardSamplingRateLUT();
            }

            DigitalAttributeBase = deviceFactoryCommon.CreateDigitalCharacteristicImplementer(ProfileCalibrationModels);
            SupportShuntWithOptions = deviceFactoryCommon.CreateSupportShuntWithOptionsCharacteristicImplementer(ProfileCalibrationModels);
            SupportStreaming = deviceFactoryCommon.CreateSupportStreamingCharacteristicImplementer(ProfileCalibrationModels);
            Temperature = deviceFactoryCommon.CreateTemperatureCharacteristicImplementor(ProfileCalibrationModels);
            SupportTEDS = deviceFactoryCommon.CreateSupportTEDSCharacteristicImplementor(ProfileCalibrationModels);
            // Runs last because it uses the TEDS and sampling-rate helpers assigned just above.
            // For a matching item number it includes a three-second Thread.Sleep, so construction
            // blocks for at least that long.
            SetupTEDSIfAvailable();
        }


        protected override string GetFirmwareVersionPatchOrNoPatch()
        {
            // DCI must implement IFirmwareVersion2CommunicationInterface, or the cast throws; the
            // returned string includes the patch part.
            return ((IFirmwareVersion2CommunicationInterface)DCI).GetFirmwareVersionWithPatch();
        }

        protected override void UpdateProfileChange(int profileNumber)
        {
            // The digital helper learns the new profile before TEDS setup reruns. For a matching
            // item number, TEDS scaling is reloaded only when channel 0 is now on profile 0.
            DigitalAttributeBase.UpdateProfileNumber(profileNumber);
            SetupTEDSIfAvailable();
        }

        #endregion

        /// <summary>
        /// The five helper properties below are assigned once in the constructor and hold the
        /// per-feature logic this class forwards to.
        /// </summary>
        private IDigitalCharacteristicImplementer DigitalAttributeBase { get; set; }

        private ISupportShuntWithOptionsCharacteristicImplementer SupportShuntWithOptions { get; set; }

        private ISupportStreamingCharacteristicImplementor SupportStreaming { get; set; }

        private ITemperatureCharacteristicImplementer Temperature { get; set; }

        private ISupportTEDSCharacteristicImplementer SupportTEDS { get; set; }

        public bool UseLinearization
        {
            get { return _useLinearization; }
            // Setting the property also tells the digital helper to switch its conversion to or
            // from linearization; the getter only returns the stored flag.
            set
            {
                _useLinearization = value;
                DigitalAttributeBase.UpdateConversionService(_useLinearization);
            }
        }

        internal IEnumerable<LoadingPoint> GetProfileXAllLoadingPointsForDirection(int profileNumber, CalibrationDirections direction)
        {
            return DigitalAttributeBase.GetAllLoadingPointsForDirection(direction, profileNumber);
        }

        /// <summary>
        /// Every valid channel offers the same two profiles, "0" and "1"; the channel number is
        /// only range-checked.
        /// </summary>
        public override IEnumerable<string> GetAvailableProfilesForChannel(int channelNumber)
        {
            AssertChannelNumber(channelNumber);
            return new List<String>() { "0", "1" };
        }

        /// <summary>
        /// Channel-based accessors check the channel, look up the profile currently selected for it
        /// and then forward. The profile-based variants skip both steps and pass the profile number
        /// straight through.
        /// </summary>
        public LoadingPoint GetChannelXLoadingPoint(int channelNumber, int calibrationPoint, CalibrationDirections direction)
        {
            AssertChannelNumber(channelNumber);
            var profileNumber = GetProfileNumberForChannel(channelNumber);
            return DigitalAttributeBase.GetLoadingPoint(calibrationPoint, direction, profileNumber);
        }

        public string GetChannelXSamplingRate(int channelNumber)
        {
            AssertChannelNumber(channelNumber);
            var profileNumber = GetProfileNumberForChannel(channelNumber);
            return DigitalAttributeBase.GetProfileXSamplingRate(profileNumber);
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

        /// <summary>
        /// Shifts both counts by 8388607 (2^23 - 1) and scales them onto a 2.5 span, then divides
        /// the measured voltage by the excitation current to get R. It returns the plus-sign root
        /// of B*beta*T^2 + B*alpha*T + (B - R) = 0. Example: when R equals B (1000), the square
        /// root equals B*alpha, so the numerator and the result are 0. An excitation count of
        /// exactly 8388607 gives zero current, and the double division then yields infinity or NaN
        /// without throwing.
        /// </summary>
        private double GetRTDConversion(double adc, double excitationCurrentADC) 
        {
            double excitationCurrentAmps = (excitationCurrentADC - 8388607) * (2.5 / 8388607) / 2 * 0.001;
            double ExcitationVoltage = 2.5;
            double ADCBitScale = 8388607;
            double B = 1000;
            double alpha = 0.0039083;
            double beta = - 0.000000577500;
            double resistorScaleFactor = 2;
            double CurrentVoltage = (adc - ADCBitScale) * ExcitationVoltage / ADCBitScale / resistorScaleFactor;
            double CurrentResistance = ((CurrentVoltage) / excitationCurrentAmps);

            // Quadratic formula with a = B*beta, b = B*alpha and c = B - R. Because beta is
            // negative, the denominator is negative too.
            return (-B * alpha + Math.Sqrt(Math.Pow(B, 2) * Math.Pow(alpha, 2) - 4 * B * beta * (B - CurrentResistance))) / (2 * B * beta);
        }

        /// <summary>
        /// Reads the raw count and converts it according to the channel. Channel 1 goes through the
        /// quadratic conversion and its own profile calibration, and channel 2 is scaled linearly.
        /// Channels 1 to 4 return early, so only channel 0 reaches the profile's ADC conversion
        /// service at the end.
        /// </summary>
        public double GetChannelXReading(int channelNumber)
        {
            AssertChannelNumber(channelNumber);
            var adcValue = GetChannelXNormalDataRequest(channelNumber);
            if (channelNumber == 1)
            {
                var pcm = GetProfileCalibrationModel<ProfileCalibrationModel>(channelNumber) as ISupportDigitalProfileCalibrationModel;
                var rawTempADCValue = 0.0;
                // The channel 4 count serves as the excitation reference and is read only when
                // channel 1 has calibration points. With none it stays 0, and the result is
                // replaced with negative infinity below anyway.
                if (pcm.NumberOfLoadingPoints > 0)
                {
                    rawTempADCValue = GetChannelXNormalDataRequest(4);
                }

                var resistanceValue = GetRTDConversion(adcValue, rawTempADCValue);
                var tempValue = double.NaN;

                if (pcm.NumberOfLoadingPoints == 0)
                {
                    // Negative infinity marks an uncalibrated channel 1, whereas channel 0 reports
                    // NaN in the same situation.
                    tempValue = Double.NegativeInfinity;
                }
                else if (pcm.NumberOfLoadingPoints == 1)
                {
                    // With one point, every reading is shifted by the gap between the converted
                    // calibration count and its recorded load. Example: a calibration count that
                    // converts to 20.5 with a recorded load of 20 makes every reading 0.5 lower.
                    var calLoad = pcm.LoadingPointSet.GetLoadingPoint(0, CalibrationDirections.Positive).Load;
                    var calADC = pcm.LoadingPointSet.GetLoadingPoint(0, CalibrationDirections.Positive).ADCValue;
                    var resistanceCal = GetRTDConversion(calADC, rawTempADCValue);
                    tempValue = resistanceValue - (resistanceCal - calLoad);
                }
                else
                {
                    // With two or more points, only the first two positive points are used, and
                    // the reading is interpolated linearly between them. Example: resistance1 0,
                    // resistance2 100 and loads 0 and 50 turn a reading of 40 into 40*50/100 + 0 =
                    // 20.
                    var load1 = pcm.LoadingPointSet.GetLoadingPoint(0, CalibrationDirections.Positive).Load;
                    var load2 = pcm.LoadingPointSet.GetLoadingPoint(1, CalibrationDirections.Positive).Load;
                    var loadOffset = load1;
                    var loadDifference = load2 - loadOffset;
                    var resistance1 = GetRTDConversion(pcm.LoadingPointSet.GetLoadingPoint(0, CalibrationDirections.Positive).ADCValue, rawTempADCValue);
                    var resistance2 = GetRTDConversion(pcm.LoadingPointSet.GetLoadingPoint(1, CalibrationDirections.Positive).ADCValue, rawTempADCValue);


                    // If both calibration counts convert to the same value, the division is by
                    // zero and yields infinity or NaN.
                    tempValue = ((resistanceValue - resistance1) * loadDifference) / (resistance2 - resistance1) + loadOffset;
                }

                return tempValue;
            }
            else if (channelNumber == 2)
            {
                // The cast to double comes before the division, so the fraction is not truncated.
                // A count of 2147483647 (int.MaxValue) reads 2.5, and a count of 0 reads 0.
                return ((double)adcValue / 2147483647u) * 2.5;
            }
            else if (channelNumber == 3)
            {
                return (((adcValue / 2147483647u) * 2.5) - 2.5) * (1 / (50 * Math.Pow(10, -6))) * 0;
            }
            else if (channelNumber == 4)
            {
                return (((adcValue / 2147483647u) * 2.5) - 2.5) * 0 * 0;
            }

            // With no loading points, NaN is returned before ConvertADC is ever called.
            var nOfLP = (GetProfileCalibrationModel<ProfileCalibrationModel>(channelNumber) as ISupportDigitalProfileCalibrationModel).ADCConversionService.NumberOfLoadingPoints;
            if (nOfLP == 0)
            {
                return Double.NaN;
            }

            return (GetProfileCalibrationModel<ProfileCalibrationModel>(channelNumber) as ISupportDigitalProfileCalibrationModel).ADCConversionService.ConvertADC(adcValue);
        }

        public List<string> GetChannelXSamplingRatePossibleValues(int channelNumber)
        {
            AssertChannelNumber(channelNumber);
            // The order of this list matters: streaming and converter selection take its last
            // entry, and TEDS preparation takes its first.
            return GetProfileCalibrationModel<DeviceUSB225ProfileCalibrationModel>(channelNumber).SamplingRateLUT.GetEntryValues();
        }

        /// <summary>
        /// Writes the rate to the channel's current profile, then fires SamplingRateChanged and
        /// PropertyChanged("SamplingRate") in that order. PreTEDSOperations and PostTEDSOperations
        /// receive this method as a callback.
        /// </summary>
        public void SetChannelXSamplingRate(int channelNumber, string samplesRate)
        {
            AssertChannelNumber(channelNumber);
            var profileNumber = GetProfileNumberForChannel(channelNumber);
            DigitalAttributeBase.SetProfileXSamplingRate(profileNumber, samplesRate);
            SamplingRateChanged?.Invoke(this, new EventArgs());
            RaisePropertyChanged("SamplingRate");
        }

        internal void SetProfileXLoadingPoint(int profileNumber, LoadingPoint loadingPoint)
        {
            // Internal profile-based setters skip the channel check. Calibration changes raise
            // PropertyChanged("DigitalCalibration").
            DigitalAttributeBase.SetLoadingPoint(loadingPoint, profileNumber);
            RaisePropertyChanged("DigitalCalibration");
        }

        public void PostStreamingOperations(ref byte[] remainingStreamData)
        {
            // Returns any stream bytes left over after the device's post-streaming step. A null
            // result becomes an empty array, so callers can always read its Length. The converter
            // field is cleared afterwards.
            var remaining = (byte[])(((IFirmwareVersion2CommunicationInterface)DCI).RunPostStreamingOperations());
            if(remaining == null)
            {
                remaining = new byte[0];
            }
            remainingStreamData = remaining;
            streamDataConverter = null;
        }

        internal void SetProfileXNumberOfLoadingPoints(int profileNumber, int numberOfLoadingPoints)
        {
            DigitalAttributeBase.SetNumberOfLoadingPoints(numberOfLoadingPoints, profileNumber);
            RaisePropertyChanged("DigitalCalibration");
        }

        internal void SetProfileXSamplingRate(int profileNumber, string samplingRate)
        {
            // Unlike SetChannelXSamplingRate, this raises only PropertyChanged and does not fire
            // SamplingRateChanged.
            DigitalAttributeBase.SetProfileXSamplingRate(profileNumber, samplingRate);
            RaisePropertyChanged("SamplingRate");
        }

        internal void SetProfileXUnitOfMeasure(int profileNumber, UnitsOfMeasure unitOfMeasure)
        {
            DigitalAttributeBase.SetProfileXUnitOfMeasure(unitOfMeasure, profileNumber);
            RaisePropertyChanged("DigitalCalibration");
        }

        public void SetChannelXUnitOfMeasure(int channelNumber, UnitsOfMeasure unitOfMeasure)
        {
            AssertChannelNumber(channelNumber);
            var profileNumber = GetProfileNumberForChannel(channelNumber);
            DigitalAttributeBase.SetProfileXUnitOfMeasure(unitOfMeasure, profileNumber);
            RaisePropertyChanged("DigitalCalibration");
        }

        public UnitsOfMeasure GetChannelXUnitOfMeasure(int channelNumber)
        {
            AssertChannelNumber(channelNumber);
            var profileNumber = GetProfileNumberForChannel(channelNumber);
            return DigitalAttributeBase.GetProfileXUnitOfMeasure(profileNumber);
        }

        public IEnumerable<LoadingPoint> GetChannelXAllLoadingPointsForDirection(int channelNumber, CalibrationDirections direction)
        {
            AssertChannelNumber(channelNumber);
            var profileNumber = GetProfileNumberForChannel(channelNumber);
            return DigitalAttributeBase.GetAllLoadingPointsForDirection(direction, profileNumber);
        }

        public int GetChannelXNumberOfLoadingPoints(int channelNumber)
        {
            AssertChannelNumber(channelNumber);
            var profileNumber = GetProfileNumberForChannel(channelNumber);
            // While TEDS data is loaded and the channel is on profile 0, reports 2 whatever count
            // is stored. LoadTEDSConversionScaling builds two points per direction.
            if (profileNumber == 0)
            {
                if (SupportTEDS.TEDSData != null)
                {
                    return 2;
                }
            }
            return DigitalAttributeBase.GetNumberOfLoadingPoints(profileNumber);
        }

        public void SetChannelXNumberLoadingPoints(int channelNumber, int numberOfLoadingPoints)
        {
            AssertChannelNumber(channelNumber);
            var profileNumber = GetProfileNumberForChannel(channelNumber);
            // Goes through SetProfileXNumberOfLoadingPoints, which raises the PropertyChanged
            // notification.
            SetProfileXNumberOfLoadingPoints(profileNumber, numberOfLoadingPoints);
        }

        public void SetChannelXLoadingPoint(int channelNumber, LoadingPoint loadingPoint)
        {
            AssertChannelNumber(channelNumber);
            var profileNumber = GetProfileNumberForChannel(channelNumber);
            DigitalAttributeBase.SetLoadingPoint(loadingPoint, profileNumber);
            RaisePropertyChanged("DigitalCalibration");
        }

        public string GetChannelXDirectionXType(int channelNumber, CalibrationDirections direction)
        {
            AssertChannelNumber(channelNumber);
            var profileNumber = GetProfileNumberForChannel(channelNumber);
            return DigitalAttributeBase.GetProfileXDirectionType(profileNumber, direction);
        }

        internal string GetProfileXDirectionXType(int profileNumber, CalibrationDirections direction)
        {
            return DigitalAttributeBase.GetProfileXDirectionType(profileNumber, direction);
        }

        public async Task PreStreamingOperationsAsync(object[] args = null)
        {
            // Waits two seconds before preparing. Both pre-streaming variants give the streaming
            // helper the channel 0 calibration model and the last entry of its sampling-rate
            // table.
            await Task.Delay(2000);
            var pcm = GetProfileCalibrationModel<ProfileCalibrationModel>(0) as ISupportDigitalProfileCalibrationModel;
            SupportStreaming.GetPreStreamingVariables(pcm, GetChannelXSamplingRatePossibleValues(0).Last());
            await SupportStreaming.PreStreamingOperationsAsync(args);
        }

        public void PreStreamingOperations(object[] args = null)
        {
            var pcm = GetProfileCalibrationModel<ProfileCalibrationModel>(0) as ISupportDigitalProfileCalibrationModel;
            SupportStreaming.GetPreStreamingVariables(pcm, GetChannelXSamplingRatePossibleValues(0).Last());
            SupportStreaming.PreStreamingOperations(args);
        }

        public StreamDataPoint[] GetStreamingDataConverted(object[] args = null)
        {
            // Both streaming reads ignore args and always pass null to the helper.
            return SupportStreaming.GetStreamingDataConverted(null);
        }

        public object GetStreamingData(object[] args = null)
        {
            return SupportStreaming.GetStreamingData(null);
        }

        public void PostStreamingOperations(object[] arg = null)
        {
            ((IFirmwareVersion2CommunicationInterface)DCI).RunPostStreamingOperations();
            // Unlike the ref overload, this discards the bytes returned by the device's
            // post-streaming step.
            streamDataConverter = null;
        }

        public StreamDataConverter GetStreamDataConverter(string rawDataFilePath, string convertedDataFilePath)
        {
            // Compares the channel 0 model's SamplingRate string with the last entry of its
            // sampling-rate table, so that last entry is treated as the top rate.
            var pcm = GetProfileCalibrationModel<ProfileCalibrationModel>(0) as ISupportDigitalProfileCalibrationModel;

            var lut = pcm.SamplingRateLUT;
            var maxSR = lut.GetEntryValues().Last();

            // At the maximum rate of the profile's table, the max-SPS converter is used with 3. At
            // any other rate, the single-ADC converter is used with 4.
            if (pcm.SamplingRate == maxSR)
            {
                return new USB225MaxSPSStreamDataConverter(rawDataFilePath, convertedDataFilePath, pcm.ADCConversionService, 3);
            }
            else
            {
                return new SingleADCStreamDataConverter(rawDataFilePath, convertedDataFilePath, pcm.ADCConversionService, 4, true);
            }
        }

        public StreamDataConverter GetStreamDataConverter()
        {
            // Makes the same choice as the file-path overload, but for converters built without
            // file paths; here the max-rate converter also receives true.
            var pcm = GetProfileCalibrationModel<ProfileCalibrationModel>(0) as ISupportDigitalProfileCalibrationModel;

            var lut = pcm.SamplingRateLUT;
            var maxSR = lut.GetEntryValues().Last();

            if (pcm.SamplingRate == maxSR)
            {
                return new USB225MaxSPSStreamDataConverter(pcm.ADCConversionService, 3, true);
            }
            else
            {
                return new SingleADCStreamDataConverter(pcm.ADCConversionService, 4, true);
            }

        }

        public double GetDeviceTemperature()
        {
            return Temperature.GetDeviceTemperature();
        }

        public void SetChannelXScaleFactor(int channelNumber, double scaleFactor)
        {
            // Indexes ProfileCalibrationModels by the channel number itself, not by the profile
            // selected for the channel as the other setters do.
            AssertChannelNumber(channelNumber);
            (ProfileCalibrationModels[channelNumber] as ISupportDigitalProfileCalibrationModel).ADCConversionService.ScaleFactor = scaleFactor;
            RaisePropertyChanged("DigitalCalibration");
        }

        public void SetChannelXOffset(int channelNumber, double offset)
        {
            AssertChannelNumber(channelNumber);
            (ProfileCalibrationModels[channelNumber] as ISupportDigitalProfileCalibrationModel).ADCConversionService.Offset = offset;
            RaisePropertyChanged("DigitalCalibration");
        }

        #region ISupportTEDS
        private void AssertChannelNumber(int channelNumber)
        {
            // Accepts channels 0 through 4 inclusive. The exception's parameter name is the
            // literal "Channel Number".
            if (channelNumber < 0 || channelNumber > 4)
            {
                throw new ArgumentOutOfRangeException("Channel Number");
            }
        }

        public int GetTEDSTemplate()
        {
            return SupportTEDS.GetTEDSTemplate();
        }

        /// <summary>
        /// Has the device load the connected TEDS into the channel and returns the device's status.
        /// </summary>
        public int SetDeviceChannelLoadTeds(int channelNumber)
        {
            return ((IFirmwareVersion2CommunicationInterface)DCI).SetDeviceChannelLoadTeds(channelNumber);
        }

        public byte[] GetTEDSLaser()
        {
            return SupportTEDS.GetTEDSLaser();
        }

        public byte[] GetTEDSData(byte highAddress, byte lowAddress)
        {
            return SupportTEDS.GetTEDSData(highAddress, lowAddress);
        }

        public void SetTEDSData(byte pageNumber, byte blockNumber, byte[] data)
        {
            SupportTEDS.SetTEDSData(pageNumber, blockNumber, data);
        }

        public void ReloadTEDSData() 
        { 
            // Passes the item numbers, the digital helper and the two private TEDS steps as
            // callbacks, so the helper can run GenerateAllTEDSData and LoadTEDSConversionScaling
            // from inside its reload.
            SupportTEDS.ReloadTEDSData(
                GetItemNumber(), 
                ProEliteItemNumber, 
                DigitalAttributeBase, 
                new Action(GenerateAllTEDSData), 
                new Action(LoadTEDSConversionScaling)); 
        }

        private void SetupTEDSIfAvailable()
        {
            // Acts only for the matching item number. Both branches wrap the work in
            // PreTEDSOperations and PostTEDSOperations, so the post step runs even when no TEDS is
            // connected. Scaling from TEDS is applied only when channel 0 is on profile 0;
            // otherwise TEDS data is read without changing calibration.
            if (GetItemNumber() == ProEliteItemNumber && GetDeviceChannelSelectedProfile(0) == 0)
            {
                PreTEDSOperations();
                if (TEDSIsConnected())
                {
                    // Reads the laser-stored bytes before generating the TEDS data; the returned
                    // array is not kept here.
                    GetTEDSLaser();
                    GenerateAllTEDSData();
                    LoadTEDSConversionScaling();
                }
                PostTEDSOperations();
            }
            else if (GetItemNumber() == ProEliteItemNumber)
            {
                PreTEDSOperations();
                if (TEDSIsConnected())
                {
                    GetTEDSLaser();
                    GenerateAllTEDSData();
                }
                PostTEDSOperations();
            }
        }

        private void GenerateAllTEDSData()
        {
            SupportTEDS.GenerateAllTEDSData();
        }

        private void LoadTEDSConversionScaling()
        {
            // Reads fixed-position fields from the checksum-free TEDS bits: a 6-bit unit code at
            // bit 74, 32-bit floats at bits 80, 112, 178 and 576, and an 8-bit value at bit 568
            // that counts only when it equals 0x55. Profile 0's loading points are then rebuilt as
            // two points per direction. These come from the existing calibration slopes and the
            // TEDS full-scale values, and the conversion variables are refreshed at the end.
            var pcm = GetProfileCalibrationModel<ProfileCalibrationModel>(0) as DeviceUSB225ProfileCalibrationModel;

            int startBitIndex = 114 - 40;

            int tedsUnits = ((IFirmwareVersion2CommunicationInterface)DCI).BitsToInteger(
                SupportTEDS.TedsBitArrayNoChecksum,
                startBitIndex,
                6);

            startBitIndex = 160 - 80;

            float positiveLoad1 = ((IFirmwareVersion2CommunicationInterface)DCI).BitsToSingle(
                SupportTEDS.TedsBitArrayNoChecksum,
                startBitIndex,
                32);

            startBitIndex = 112;

            float positiveLoad2 = ((IFirmwareVersion2CommunicationInterface)DCI).BitsToSingle(
                SupportTEDS.TedsBitArrayNoChecksum,
                startBitIndex,
                32);

            startBitIndex = 146;

            ((IFirmwareVersion2CommunicationInterface)DCI).BitsToSingle(
                SupportTEDS.TedsBitArrayNoChecksum,
                startBitIndex,
                32);

            startBitIndex = 178;

            float full_scale_range_positive = ((IFirmwareVersion2CommunicationInterface)DCI).BitsToSingle(
                SupportTEDS.TedsBitArrayNoChecksum,
                startBitIndex,
                32);

            float full_scale_range_negative = ((IFirmwareVersion2CommunicationInterface)DCI).BitsToSingle(
                SupportTEDS.TedsBitArrayNoChecksum,
                576,
                32);

            full_scale_range_positive *= 1000;
            full_scale_range_negative *= 1000;


            bool usesSameCurve = ((IFirmwareVersion2CommunicationInterface)DCI).BitsToInteger(
                SupportTEDS.TedsBitArrayNoChecksum,
                568,
                8) == 0x55;

            List<LoadingPoint> loadingPoints = new List<LoadingPoint>();

            

            // Points are built only when the current model has a positive offset point. Otherwise
            // the list stays empty, and the model ends up with an empty loading point set.
            if (pcm.LoadingPointSet.PositiveDirectionOffset != null)
            {
                var offSetPos = new LoadingPoint();
                offSetPos.Direction = CalibrationDirections.Positive;
                offSetPos.ADCValue = pcm.LoadingPointSet.PositiveDirectionOffset.ADCValue;
                offSetPos.Load = positiveLoad1;
                offSetPos.PointIndex = 0;

                var fullScalePos = new LoadingPoint();
                fullScalePos.Direction = CalibrationDirections.Positive;
                // Positive full-scale count: ADC counts per load unit from the existing positive
                // calibration, times the scaled TEDS range, plus the offset count. Example: offset
                // count 1000 at load 0 and full-scale count 3000 at load 2000 give a slope of 1. A
                // TEDS range of 2.5 becomes 2500, so the new count is 2500 + 1000 = 3500. The TEDS
                // loads replace the old loads.
                fullScalePos.ADCValue = (uint)( 
                    (pcm.LoadingPointSet.PositiveDirectionFullScale.ADCValue - pcm.LoadingPointSet.PositiveDirectionOffset.ADCValue) 
                    / 
                    (pcm.LoadingPointSet.PositiveDirectionFullScale.Load - pcm.LoadingPointSet.PositiveDirectionOffset.Load) 
                    *
                    full_scale_range_positive)
                    +
                    pcm.LoadingPointSet.PositiveDirectionOffset.ADCValue;
                fullScalePos.Load = positiveLoad2;
                fullScalePos.PointIndex = 1;        

                loadingPoints.Add(offSetPos);
                loadingPoints.Add(fullScalePos);
            }


            // Negative points are added only when the value at bit 568 equals 0x55. The branch
            // depends on IsMultipleDirections as it was before the assignment below, and both
            // negative points carry the positive TEDS loads.
            if (pcm.LoadingPointSet.PositiveDirectionOffset != null && usesSameCurve)
            {
                if (pcm.IsMultipleDirections)
                {
                    var offSetNeg = new LoadingPoint();
                    offSetNeg.Direction = CalibrationDirections.Negative;
                    offSetNeg.ADCValue = pcm.LoadingPointSet.NegativeDirectionOffset.ADCValue;
                    offSetNeg.Load = positiveLoad1;
                    offSetNeg.PointIndex = 0;

                    var fullScaleNeg = new LoadingPoint();
                    fullScaleNeg.Direction = CalibrationDirections.Negative;

                    // The model's own negative curve supplies the slope. Its absolute value sets
                    // how far below the negative offset count the full-scale point lies.
                    float firstDivision = pcm.LoadingPointSet.NegativeDirectionOffset.ADCValue - pcm.LoadingPointSet.NegativeDirectionFullScale.ADCValue;
                    float secondDivision = (pcm.LoadingPointSet.NegativeDirectionOffset.Load) - (pcm.LoadingPointSet.NegativeDirectionFullScale.Load);
                    float result = Math.Abs(firstDivision/secondDivision);

                    // Example: a negative offset count of 1000, a slope of 1 and a TEDS range of
                    // -0.4 (scaled to -400) give 1000 - 400 = 600. Math.Abs keeps the step below
                    // the offset whatever the sign of the range.
                    fullScaleNeg.ADCValue = pcm.LoadingPointSet.NegativeDirectionOffset.ADCValue - (uint)Math.Abs(result*full_scale_range_negative);

                    fullScaleNeg.Load = positiveLoad2;
                    fullScaleNeg.PointIndex = 1;

                    loadingPoints.Add(offSetNeg);
                    loadingPoints.Add(fullScaleNeg);
                }
                else
                {
                    // For a single-direction model, the positive curve's offset and slope are
                    // mirrored below the positive offset count to form the negative points.
                    var offSetNeg = new LoadingPoint();
                    offSetNeg.Direction = CalibrationDirections.Negative;
                    offSetNeg.ADCValue = pcm.LoadingPointSet.PositiveDirectionOffset.ADCValue;
                    offSetNeg.Load = positiveLoad1;
                    offSetNeg.PointIndex = 0;

                    var fullScaleNeg = new LoadingPoint();
                    fullScaleNeg.Direction = CalibrationDirections.Negative;

                    float firstDivision = pcm.LoadingPointSet.PositiveDirectionFullScale.ADCValue - pcm.LoadingPointSet.PositiveDirectionOffset.ADCValue;
                    float secondDivision = (pcm.LoadingPointSet.PositiveDirectionFullScale.Load) - (pcm.LoadingPointSet.PositiveDirectionOffset.Load);


                    float result = Math.Abs(firstDivision/secondDivision);


                    fullScaleNeg.ADCValue = pcm.LoadingPointSet.PositiveDirectionOffset.ADCValue - (uint)Math.Abs(result*full_scale_range_negative);

                    fullScaleNeg.Load = positiveLoad2;
                    fullScaleNeg.PointIndex = 1;

                    loadingPoints.Add(offSetNeg);
                    loadingPoints.Add(fullScaleNeg);
                }
            }

            // The old set is replaced only after every point is computed, because all the
            // calculations above read it. The cast of DigitalAttributeBase to
            // Gen1DigitalCharacteristicImplementer must hold for the final refresh.
            pcm.LoadingPointSet = new DigitalCalibrationLoadingPointSet(loadingPoints);
            ((ISupportDigitalProfileCalibrationModel)pcm).IsMultipleDirections = usesSameCurve;
            pcm.TEDSScalingIsEnabled = true;
            // The code is cast straight to TEDSUnitOfMeasureEnum, so a value with no named member
            // is kept as its bare number.
            pcm.TEDSUnitOfMeasure = (TEDSUnitOfMeasureEnum)tedsUnits;
            
            ((Gen1DigitalCharacteristicImplementer)DigitalAttributeBase).UpdateConversionVariables(pcm.ProfileNumber);
        }

        public void SetAllTEDSData()
        {
            // Passes SetupTEDSIfAvailable as a callback so TEDS setup can run again after the data
            // is written.
            SupportTEDS.SetAllTEDSData(DigitalAttributeBase, SetupTEDSIfAvailable);
        }
        public bool GetAutoTEDS()
        {
            // Firmware 4.3.1 and earlier use the original auto-TEDS read, and anything later uses
            // the V1 variant. Example: 3.x and 4.2.9 take the original call, while 4.3.2 and 5.0
            // take V1.
            if (GetFirmwareVersionMajor() < 4)
            {
                return SupportTEDS.GetAutoTEDS();
            }

            else if (GetFirmwareVersionMajor() == 4 && GetFirmwareVersionMinor() < 3)
            {
                return SupportTEDS.GetAutoTEDS();
            }

            else if (GetFirmwareVersionMajor() == 4 &&
                     GetFirmwareVersionMinor() == 3 &&
                     GetFirmwareVersionPatch() <= 1)
            {
                return SupportTEDS.GetAutoTEDS();
            }
            else
            {
                return SupportTEDS.GetAutoTEDSV1();
            }
        }

        public void SetAutoTEDS(bool isSet)
        {
            // Uses the same 4.3.1 cutoff as GetAutoTEDS, so reads and writes of the setting go
            // through matching variants. SetupTEDSIfAvailable is passed in so setup can rerun
            // after a change.
            if (GetFirmwareVersionMajor() < 4)
            {
                SupportTEDS.SetAutoTEDS(isSet, SetupTEDSIfAvailable, DigitalAttributeBase);
            }

            else if (GetFirmwareVersionMajor() == 4 && GetFirmwareVersionMinor() < 3)
            {
                SupportTEDS.SetAutoTEDS(isSet, SetupTEDSIfAvailable, DigitalAttributeBase);
            }

            else if (GetFirmwareVersionMajor() == 4 &&
                     GetFirmwareVersionMinor() == 3 &&
                     GetFirmwareVersionPatch() <= 1)
            {
                SupportTEDS.SetAutoTEDS(isSet, SetupTEDSIfAvailable, DigitalAttributeBase);
            }
            else
            {
                SupportTEDS.SetAutoTEDSV1(isSet, SetupTEDSIfAvailable, DigitalAttributeBase);
            }
        }


        public void PreTEDSOperations()
        {
            // Gives the TEDS helper the sampling-rate setter, channel 0's current rate and the
            // first entry of its sampling-rate table.
            SupportTEDS.PreTEDSOperations(SetChannelXSamplingRate, GetChannelXSamplingRate(0), GetChannelXSamplingRatePossibleValues(0).First());
        }

        public void PostTEDSOperations()
        {
            // Blocks the calling thread for three seconds before the helper's post step, which
            // again receives the sampling-rate setter.
            Thread.Sleep(3000);
            SupportTEDS.PostTEDSOperations(SetChannelXSamplingRate);
        }
        public string GetShuntValue()
        {
            // Creates a new shunt table on each call. Getting, setting and listing shunt values
            // all use DeviceUSB225ShuntLUT.
            var lut = new DeviceUSB225ShuntLUT();
            return SupportShuntWithOptions.GetShuntValue(lut);
        }

        public void SetShuntValue(string shuntValue)
        {
            var lut = new DeviceUSB225ShuntLUT();
            SupportShuntWithOptions.SetShuntValue(shuntValue, lut);          
        }

        public List<string> GetAvailableShuntValues()
        {
            var lut = new DeviceUSB225ShuntLUT();
            return lut.GetEntryValues();
        }

        public bool TEDSIsConnected()
        {
            return SupportTEDS.TEDSIsConnected();
        }

        public String GetTEDSSerialNumber()
        {
            return SupportTEDS.GetTEDSSerialNumber();
        }

        public UInt32 GetTEDSEngineeringUnit()
        {
            return SupportTEDS.GetTEDSEngineeringUnit();
        }
      
        public double GetTEDSMaxCapacity()
        {
            return SupportTEDS.GetTEDSMaxCapacity();
        }

        #endregion
    }
}
