/*
 * Gives Gen0 devices their averaging, calibration-point, sampling-rate, unit, shunt, decimal-point
 * and channel-name operations by passing each call to one of two helpers. Calibration,
 * sampling-rate, unit, reading and direction-type calls go to the digital-characteristic
 * implementer that the factory builds in the constructor. Averaging, load-switch, decimal, EEPROM
 * and board-type calls go straight to DCI, cast to a Gen0 communication type. Most methods that
 * take a number first map it to a profile. ProfileX methods use
 * TranslateChannelNumberToProfileNumber, and most ChannelX methods use GetProfileNumberForChannel.
 * Averaging state and weight share one device setting, so each setter reads it back and rewrites
 * only its own half.
 */
using System;
using System.Collections.Generic;
using ALDEVIA.DeviceCommunication;
using ALDEVIA.LookUpTables;
using ALDEVIA.Devices;

namespace ALDEVIA.Devices
{
    /// <summary>
    /// Subclasses must supply PossileAmountOfDecimalPoints. DCI, ProfileCalibrationModels and both
    /// number-mapping methods are inherited from Device.
    /// </summary>
    abstract class Gen0DeviceBase : Device, ISupportAveraging, ISupportDigitalCharacteristics, ISupportChannelName, ISupportShunt
    {
        /// <summary>
        /// Cached shunt state that the getter returns. It starts false and changes only through the
        /// ShuntIsEnabled setter, never by reading the device.
        /// </summary>
        bool _shuntIsSet = false;

        internal Gen0DeviceBase(DeviceFactory factory)
            : this(factory, string.Empty, string.Empty)
        {
        }

        /// <summary>
        /// A new lookup for each instance. GetChannelXChannelName uses it to turn the key built
        /// from the device's direction value into the name it returns.
        /// </summary>
        public CommonLookUpTable ChannelNameLUT { get; private set; } = new ChannelNameLUT();

        internal Gen0DeviceBase(DeviceFactory factory, string serialNumber, string modelNumber)
            : base(factory, serialNumber, modelNumber)
        {
            // The factory must implement ICreateDigitalCharacteristicImplementer, or the as cast
            // yields null and this line throws NullReferenceException. ProfileCalibrationModels is
            // read here, after the base constructor has run.
            DigitalAttributeBase = (factory as ICreateDigitalCharacteristicImplementer).CreateDigitalCharacteristicImplementer(ProfileCalibrationModels);
        }

        public abstract int PossileAmountOfDecimalPoints
        {
            get;
        }

        /// <summary>
        /// Set once in the constructor. Every calibration-point, sampling-rate, unit, reading and
        /// direction-type call in this class goes through it.
        /// </summary>
        internal IDigitalCharacteristicImplementer DigitalAttributeBase
        {
            get; set;
        }

        /// <summary>
        /// Raised by both sampling-rate setters after the new rate is passed on. It carries plain
        /// EventArgs, so listeners must read the rate back.
        /// </summary>
        public event EventHandler SamplingRateChanged;

        public IEnumerable<LoadingPoint> GetProfileXAllLoadingPointsForDirection(int profileNumber, CalibrationDirections direction)
        {
            var profile = TranslateChannelNumberToProfileNumber(profileNumber);
            return DigitalAttributeBase.GetAllLoadingPointsForDirection(direction, profile);
        }

        public LoadingPoint GetProfileXLoadingPoint(int profileNumber, int calibrationPoint, CalibrationDirections direction)
        {
            var profile = TranslateChannelNumberToProfileNumber(profileNumber);
            return DigitalAttributeBase.GetLoadingPoint(calibrationPoint, direction, profile);
        }

        public List<string> GetPossibleAveragingWeights()
        {
            // Builds a new list of eight fixed strings on each call, so a caller may change it
            // without affecting others.
            return new List<string> { "2", "4", "8", "16", "32", "64", "128", "256" };
        }

        public event EventHandler ShuntStateChanged;
        public bool ShuntIsEnabled
        {
            get
            {
                return _shuntIsSet;
            }
            set
            {
                (DCI as IGen0DeviceCommunicationInterface).SetLoadSwitch(0, value ? 1 : 0);
                _shuntIsSet = value;
                // PropertyChanged is raised before ShuntStateChanged, and both fire even when the
                // value is unchanged.
                RaisePropertyChanged(nameof(ShuntIsEnabled));
                ShuntStateChanged?.Invoke(this, new EventArgs());
            }
        }

        public bool UseLinearization
        {
            get
            {
                throw new NotImplementedException();
            }
            set
            {
                throw new NotImplementedException();
            }
        }

        public int GetProfileXAveragingState(int profileNumber)
        {
            var profile = TranslateChannelNumberToProfileNumber(profileNumber);
            // The average setting packs two fields: bits 4–7 hold the state and bits 0–3 the
            // weight. Mask 240 then /16 takes the high four bits, e.g. a setting of 37 (0x25)
            // gives state 2.
            return ((DCI as IGen0DeviceCommunicationInterface).GetAverageSetting(profile) & 240)/16;
        }

        public int GetProfileXAveragingWeight(int profileNumber)
        {
            var profile = TranslateChannelNumberToProfileNumber(profileNumber);
            // Mask 15 keeps the low four bits, so the same setting of 37 gives weight 5.
            return (DCI as IGen0DeviceCommunicationInterface).GetAverageSetting(profile) & 15;
        }

        public int GetProfileXNumberOfLoadingPoints(int profileNumber)
        {
            var profile = TranslateChannelNumberToProfileNumber(profileNumber);
            return DigitalAttributeBase.GetNumberOfLoadingPoints(profile);
        }

        public string GetProfileXSamplingRate(int profileNumber = -1)
        {
            var profile = TranslateChannelNumberToProfileNumber(profileNumber);
            return DigitalAttributeBase.GetProfileXSamplingRate(profile);
        }

        public UnitsOfMeasure GetProfileXUnitOfMeasure(int profileNumber = -1)
        {
            var profile = TranslateChannelNumberToProfileNumber(profileNumber);
            return DigitalAttributeBase.GetProfileXUnitOfMeasure(profile);
        }

        public double GetChannelXReading(int channelNumber)
        {
            var profile = GetProfileNumberForChannel(channelNumber);
            // The channel is mapped with GetProfileNumberForChannel, unlike the ProfileX methods
            // above.
            return DigitalAttributeBase.GetReading(profile);
        }

        public double GetChannelXReadingConvertedToUnit(int channelNumber, UnitsOfMeasure convertedToUnit)
        {
            throw new NotImplementedException();
        }

        public List<string> GetChannelXSamplingRatePossibleValues(int channelNumber)
        {
            // The unmapped channelNumber is used to fetch the calibration model as a
            // DeviceUSBGenericProfileCalibrationModel. The list is that model's SamplingRateLUT
            // entry values.
            return GetProfileCalibrationModel<DeviceUSBGenericProfileCalibrationModel>(channelNumber).SamplingRateLUT.GetEntryValues();
        }

        public void ResetBoard()
        {
            (DCI as IGen0DeviceCommunicationInterface).ResetBoard();
        }

        public void SetLoadSwitch(int simulatedLoad, int profileNumber = -1)
        {
            var dci = DCI as IGen0DeviceCommunicationInterface;
            var profile = TranslateChannelNumberToProfileNumber(profileNumber);
            // The interface takes the profile first and the load value second, the reverse of this
            // method's parameters.
            dci.SetLoadSwitch(profile, simulatedLoad);
        }

        public void SetProfileXAveragingState(int profileNumber, int state)
        {
            var profile = TranslateChannelNumberToProfileNumber(profileNumber);
            var newAvgValue = 0;
            // Only states 1 and 2 set a state bit (16 or 32). Any other value, including 0, leaves
            // the state bits clear.
            switch (state)
            {
                case 1:
                    newAvgValue = 16;
                    break;
                case 2:
                    newAvgValue = 32;
                    break;
            }
            var dci = DCI as IGen0DeviceCommunicationInterface;
            // Read-modify-write: the current weight in the low four bits is kept and added back.
            // E.g. a setting of 19 (state 1, weight 3) given state 2 becomes 32 + 3 = 35.
            var currentOption = dci.GetAverageSetting(profile) & 15;
            newAvgValue += currentOption;
            dci.SetAverageSetting(profile, newAvgValue);
        }

        public void SetProfileXAveragingWeight(int profileNumber, int weight)
        {
            var profile = TranslateChannelNumberToProfileNumber(profileNumber);
            var newAverageOption = 0;
            var dci = DCI as IGen0DeviceCommunicationInterface;
            var averageState = dci.GetAverageSetting(profile);
            // Only stored states 0, 1 and 2 are carried over; a stored state of 3 or more is
            // written back as 0. The old weight bits are dropped.
            if (((averageState & 240) / 16) == 0)
            {
                newAverageOption = 0;
            }
            else if (((averageState & 240) / 16) == 1)
            {
                newAverageOption = 16;
            }
            else if (((averageState & 240) / 16) == 2)
            {
                newAverageOption = 32;
            }
            // weight is added unmasked, so it must be 0–15 to stay out of the state bits. E.g.
            // state 1 with weight 4 writes 20.
            newAverageOption += weight;
            dci.SetAverageSetting(profile, newAverageOption);
        }

        /// <summary>
        /// The profile number is translated, like in the other profile methods in this class.
        /// </summary>
        public void SetProfileXLoadingPoint(int profileNumber, LoadingPoint loadingPoint)
        {
            var profile = TranslateChannelNumberToProfileNumber(profileNumber);
            DigitalAttributeBase.SetLoadingPoint(loadingPoint, profile);
        }

        public void SetProfileXNumberOfLoadingPoints(int profileNumber, int numberOfLoadingPoints)
        {
            var profile = TranslateChannelNumberToProfileNumber(profileNumber);
            DigitalAttributeBase.SetNumberOfLoadingPoints(numberOfLoadingPoints, profile);
        }

        /// <summary>
        /// Here too the number is translated and a SamplingRateChanged event is raised, like
        /// SetChannelXSamplingRate.
        /// </summary>
        public void SetProfileXSamplingRate(int profileNumber, string samplesPerSecond)
        {
            var profile = TranslateChannelNumberToProfileNumber(profileNumber);
            DigitalAttributeBase.SetProfileXSamplingRate(profile, samplesPerSecond);
            SamplingRateChanged?.Invoke(this, new EventArgs());
        }

        public void SetProfileXUnitOfMeasure(int profileNumber, UnitsOfMeasure unitOfMeasure)
        {
            var profile = TranslateChannelNumberToProfileNumber(profileNumber);
            DigitalAttributeBase.SetProfileXUnitOfMeasure(unitOfMeasure, profile);
            // The property name is the literal "UnitOfMeasure", which is not a member of this
            // class. Both unit setters raise it, so listeners must watch that exact name.
            RaisePropertyChanged("UnitOfMeasure");
        }

        public void SetChannelXSamplingRate(int channelNumber, string samplesPerSecond)
        {
            // Unlike the other ChannelX methods, this one and GetChannelXSamplingRate map the
            // channel with TranslateChannelNumberToProfileNumber, the same as the ProfileX
            // sampling-rate methods.
            var profile = TranslateChannelNumberToProfileNumber(channelNumber);
            DigitalAttributeBase.SetProfileXSamplingRate(profile, samplesPerSecond);
            SamplingRateChanged?.Invoke(this, new EventArgs());
        }

        public string GetChannelXSamplingRate(int channelNumber)
        {
            var profile = TranslateChannelNumberToProfileNumber(channelNumber);
            return DigitalAttributeBase.GetProfileXSamplingRate(profile);
        }

        public void SetChannelXUnitOfMeasure(int channelNumber, UnitsOfMeasure value)
        {
            var profile = GetProfileNumberForChannel(channelNumber);
            DigitalAttributeBase.SetProfileXUnitOfMeasure(value, profile);
            RaisePropertyChanged("UnitOfMeasure");
        }

        public UnitsOfMeasure GetChannelXUnitOfMeasure(int channelNumber)
        {
            var profile = GetProfileNumberForChannel(channelNumber);
            return DigitalAttributeBase.GetProfileXUnitOfMeasure(profile);
        }

        public IEnumerable<LoadingPoint> GetChannelXAllLoadingPointsForDirection(int channelNumber, CalibrationDirections direction)
        {
            var profile = GetProfileNumberForChannel(channelNumber);
            return DigitalAttributeBase.GetAllLoadingPointsForDirection(direction, profile);
        }

        public int GetChannelXNumberOfLoadingPoints(int channelNumber)
        {
            var profile = GetProfileNumberForChannel(channelNumber);
            return DigitalAttributeBase.GetNumberOfLoadingPoints(profile);
        }

        public void SetChannelXNumberLoadingPoints(int channelNumber, int value)
        {
            var profile = GetProfileNumberForChannel(channelNumber);
            DigitalAttributeBase.SetNumberOfLoadingPoints(value, profile);
        }

        public LoadingPoint GetChannelXLoadingPoint(int channelNumber, int calibrationPoint, CalibrationDirections direction)
        {
            var profile = GetProfileNumberForChannel(channelNumber);
            return DigitalAttributeBase.GetLoadingPoint(calibrationPoint, direction, profile);
        }

        public void SetChannelXLoadingPoint(int channelNumber, LoadingPoint loadingPoint)
        {
            var profile = GetProfileNumberForChannel(channelNumber);
            DigitalAttributeBase.SetLoadingPoint(loadingPoint, profile);
        }

        /// <summary>
        /// DCI must be the concrete Gen0USBDeviceCommunicationInterface, or the as cast yields null
        /// and the call throws NullReferenceException. The profile is passed as an int here, while
        /// the getter below narrows it to a byte.
        /// </summary>
        public void SetChannelXNumberOfDecimal(int channelNumber, int numberOfDecimal)
        {
            var profile = GetProfileNumberForChannel(channelNumber);
            (DCI as Gen0USBDeviceCommunicationInterface).SetDecimalPoint(profile, numberOfDecimal);
        }

        public int GetChannelXNumberOfDecimal(int channelNumber)
        {
            var profile = GetProfileNumberForChannel(channelNumber);
            // The cast to byte keeps only the low eight bits of the mapped profile.
            return (DCI as Gen0USBDeviceCommunicationInterface).GetDecimalPoint((byte)profile);
        }

        public int GetChannelXAveragingState(int channelNumber)
        {
            throw new NotImplementedException();
        }

        public int GetChannelXAveragingWeight(int channelNumber)
        {
            throw new NotImplementedException();
        }

        public void SetChannelXAveragingState(int channelNumber, int state)
        {
            throw new NotImplementedException();
        }

        public void SetChannelXAveragingWeight(int profileNumber, int weight)
        {
            throw new NotImplementedException();
        }

        public string GetChannelXDirectionXType(int channelNumber, CalibrationDirections direction)
        {
            var profile = GetProfileNumberForChannel(channelNumber);
            return DigitalAttributeBase.GetProfileXDirectionType(profile, direction);
        }

        public void SetChannelXDirectionType(int channelNumber, string directionType, string channelName, bool isMultipleDirection)
        {
            // DigitalAttributeBase must be a Gen0USBDigtialCharacteristicImplementer. The
            // direction type, channel name and multiple-direction flag are written together in one
            // call.
            var profile = GetProfileNumberForChannel(channelNumber);
            (DigitalAttributeBase as Gen0USBDigtialCharacteristicImplementer).SetProfileXDirectionType(profile, directionType, channelName, isMultipleDirection);
        }

        public override void SetChannelXNumberOfDirections(int channel, int numberOfDirections)
        {
            // The current name and positive-direction type are read and written back, so only the
            // multiple-direction flag changes. A count of 2 sets the flag, and any other count
            // clears it.
            var channelName = GetChannelXChannelName(channel);
            var directionType = GetChannelXDirectionXType(channel, CalibrationDirections.Positive);
            SetChannelXDirectionType(channel, directionType, channelName, numberOfDirections == 2);
        }

        public string GetChannelXChannelName(int channel)
        {
            var profile = GetProfileNumberForChannel(channel);
            // The device's direction value is turned into a key by
            // UtilityFunctions.GetChannelName, and ChannelNameLUT maps that key to the name
            // returned.
            var channelName = UtilityFunctions.GetChannelName((DCI as Gen0USBDeviceCommunicationInterface).GetDirection(profile));
            return ChannelNameLUT.DetermineValueFromKey(channelName);
        }

        public void SetChannelXChannelName(int channel, string name)
        {
            var directionType = GetChannelXDirectionXType(channel, CalibrationDirections.Positive);
            // The current direction count is read back, so a rename keeps a two-direction channel
            // flagged as multiple-direction.
            var multipleDirection = GetChannelXNumberOfDirections(channel);
            SetChannelXDirectionType(channel, directionType, name, (multipleDirection == 2));
        }

        public byte[] ReadEEPROMAddress(byte eepromAddress)
        {
            // This method and GetBoardType skip profile mapping, and both need DCI to be a
            // Gen0USBDeviceCommunicationInterface.
            return (DCI as Gen0USBDeviceCommunicationInterface).ReadEEPROMAddress(eepromAddress);
        }

        public string GetBoardType()
        {
            return ((DCI as Gen0USBDeviceCommunicationInterface).GetBoardType());
        }

        public void SetChannelXScaleFactor(int channelNumber, double scaleFactor)
        {
            throw new NotImplementedException();
        }

        public void SetChannelXOffset(int channelNumber, double offset)
        {
            throw new NotImplementedException();
        }
    }
}
