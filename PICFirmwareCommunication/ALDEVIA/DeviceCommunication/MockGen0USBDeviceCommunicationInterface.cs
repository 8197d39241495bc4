/*
 * Simulates a USB sensor device in memory behind the IGen0USBDeviceCommunicationInterface
 * contract. Settings such as sampling rate, unit of measure, average setting and serial numbers
 * live in single properties: Set methods overwrite them and Get methods return them, whatever
 * profile or sensor-output number is passed. Readings come from a sine-wave table built in the
 * constructor, which NormalDataRequest steps through cyclically. Calibration data is a list of
 * LoadingPoint objects that the direction getters filter by Direction and the point setters update
 * or extend by PointIndex. CreateDeviceType picks a device factory from ModelNumber, so
 * ModelNumber and DeviceSerialNumber need values before it is called.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace ALDEVIA.DeviceCommunication
{
    internal class MockGen0USBDeviceCommunicationInterface : DeviceCommunicationInterface, IGen0USBDeviceCommunicationInterface
    {
        /// <summary>
        /// One value shared by every profile: SetAverageSetting overwrites it, and
        /// GetAverageSetting returns it for any profile number.
        /// </summary>
        private int AverageSetting { get; set; }
        public int GetAverageSetting(int profileNumber)
        {
            return AverageSetting;
        }

        #region Creating a fake sinewave buffer

        /// <summary>
        /// 10001 samples filled once by the constructor. NormalDataRequest reads them in order and
        /// wraps after the last one.
        /// </summary>
        private uint[] SineWaveBuffer = new uint[10001];
        /// <summary>
        /// Index of the next sample NormalDataRequest returns. It starts at 0 and stays within
        /// 0..10000.
        /// </summary>
        private int adcTracker;
        private int streamingCounter;

        private void GenerateSineWave()
        {
            int samplingFrequency = 2500; //2500 samples per second
            uint amplitude = 5000;
            int sineFreq = 60; //freq of 60Hz

            // Each sample is 5000·sin(2π·i·60/2500) + 5000, so values run from 0 to 10000 around a
            // midpoint of 5000. One cycle spans 2500/60 ≈ 41.7 samples: i = 0 gives 5000 and i ≈
            // 10.4 gives the peak of 10000, so the table holds about 240 cycles. Convert.ToUInt32
            // rounds to the nearest integer, and the offset keeps results from going negative.
            for (int i = 0; i <= SineWaveBuffer.Length - 1; i++)
                SineWaveBuffer[i] = Convert.ToUInt32(amplitude * Math.Sin(2 * Math.PI * i * sineFreq / samplingFrequency) + 5000);

        }
        #endregion

        /// <summary>
        /// Calibration points shared by all profiles. Index 0 maps load 0 to ADC 0, and index 1
        /// maps load 100 to ADC 5000. Direction is not set in these initializers, so the direction
        /// getters match them only when that property's value equals the requested direction.
        /// </summary>
        List<Devices.LoadingPoint> loadingPoints { get; set; } = new List<Devices.LoadingPoint>()
        {
             new Devices.LoadingPoint() { Load = 0, ADCValue = 0, PointIndex = 0 },
             new Devices.LoadingPoint() { Load = 100, ADCValue = 5000, PointIndex = 1 }

        };

        public string ItemNumber { get; set; } = "FSH03927";
        public int SamplingRate { get; set; } = 6;
        public Devices.UnitsOfMeasure UnitOfMeasure { get; set; } = Devices.UnitsOfMeasure.ft_lb;
        /// <summary>
        /// Returned by GetProfileXNumberOfLoadingPoints and changed only by
        /// SetProfileXNumberOfLoadingPoints. Adding points to loadingPoints does not update it.
        /// </summary>
        public int NumberOfLoadingPoints { get; set; } = 2;
        public uint SensorSerialNumber { get; set; } = 222;
        public int NumberOfDirections { get; set; } = 1;

        /// <summary>
        /// Fills the sine table before any call to NormalDataRequest, so readings are available as
        /// soon as the object exists.
        /// </summary>
        internal MockGen0USBDeviceCommunicationInterface(int systemIndex) : base(systemIndex)
        {
            GenerateSineWave();
        }

        public override bool PortIsOpen
        {
            get { throw new NotImplementedException(); }
            set { throw new NotImplementedException(); }
        }

        /// <summary>
        /// Full-scale load is the Load of the last matching point in list order, so it depends on
        /// insertion order rather than PointIndex. The Count check covers only an empty list: if
        /// points exist but none match the direction, Last throws InvalidOperationException. For
        /// the initial list with a matching direction, the result is 100.
        /// </summary>
        public float GetFullscaleLoadDirectionX(int sensorOutputNumber, int direction)
        {
            if (loadingPoints.Count == 0)
                return float.NaN;
            else
                return loadingPoints.Where(x => (int)x.Direction == direction).Last().Load;
        }

        /// <summary>
        /// Same selection as the full-scale load, but it returns ADCValue, which is 5000 for the
        /// initial points.
        /// </summary>
        public uint GetFullScaleValueDirectionX(int sensorOutputNumber, int direction)
        {
            if (loadingPoints.Count == 0)
                return 0;
            else
                return loadingPoints.Where(x => (int)x.Direction == direction).Last().ADCValue;
        }

        /// <summary>
        /// Gives the ADC values of matching points in list order. It returns an empty list both
        /// when there are no points and when none match, because Select over an empty sequence does
        /// not throw.
        /// </summary>
        public IList<uint> GetLoadingPointsDirectionX(int sensorOutputNumber, int direction)
        {
            if (loadingPoints.Count == 0)
                return new List<uint>();
            else
                return loadingPoints.Where(x => (int)x.Direction == direction).Select(x=>x.ADCValue).ToList();
        }

        public IList<float> GetLoadOfLoadingPointsDirectionX(int sensorOutputNumber, int direction)
        {
            if (loadingPoints.Count == 0)
                return new List<float>();
            else
                return loadingPoints.Where(x => (int)x.Direction == direction).Select(x => x.Load).ToList();
        }

        /// <summary>
        /// The offset is the first matching point in list order, load 0 for the initial list. Like
        /// the full-scale getters, First throws when points exist but none match.
        /// </summary>
        public float GetOffsetLoadDirectionX(int sensorOutputNumber, int direction)
        {
            if (loadingPoints.Count == 0)
                return float.NaN;
            else
                return loadingPoints.Where(x => (int)x.Direction == direction).First().Load;
        }

        public uint GetOffsetValueDirectionX(int sensorOutputNumber, int direction)
        {
            if (loadingPoints.Count == 0)
                return 0;
            else
                return loadingPoints.Where(x => (int)x.Direction == direction).First().ADCValue;
        }

        public void SetAverageSetting(int sensorOutputNumber, int averageSetting)
        {
            AverageSetting = averageSetting;
        }

        /// <summary>
        /// Finds the point by PointIndex, not by position. An unknown index appends a point with
        /// ADC 0, which then comes last in list order and so becomes the full-scale point for
        /// whatever direction it matches.
        /// </summary>
        public void SetLoadOfLoadingPoint(int sensorOutputNumber, int loadingPoint, float loadValue)
        {
            var loadingPointValue = loadingPoints.FirstOrDefault(x => x.PointIndex == loadingPoint);

            if (loadingPointValue != null)
                loadingPointValue.Load = loadValue;
            else
                loadingPoints.Add(new Devices.LoadingPoint() { PointIndex = loadingPoint, Load = loadValue, ADCValue = 0 });

        }

        public void SetLoadSwitch(int sensorOutputNumber, int simulatedLoad)
        {
            throw new NotImplementedException();
        }

        public void SetSensorConfiguration(int sensorOutputNumber, int sensorConfiguration)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Null until SetInstrumentSerialNumber or this setter assigns it. CreateDeviceType passes
        /// it to the device as the serial number.
        /// </summary>
        public string DeviceSerialNumber { get; set; }

        public override string GetInstrumentSerialNumber()
        {
            return DeviceSerialNumber;
        }

        /// <summary>
        /// Returns the current sample, then advances; profileNumber is ignored. After index 10000
        /// the tracker wraps to 0. Call 10001 returns the sample at index 10000, and call 10002
        /// starts over with 5000.
        /// </summary>
        public override uint NormalDataRequest(int profileNumber)
        {
            var result = SineWaveBuffer[adcTracker];

            if (adcTracker < SineWaveBuffer.Count() - 1)
                adcTracker++;
            else
                adcTracker = 0;

            return result;
        }

        public override bool SlaveActivityInquiry()
        {
            throw new NotImplementedException();
        }

        public string GetDeviceItemNumber()
        {
            return ItemNumber;
        }

        /// <summary>
        /// Firmware and hardware identity strings are fixed and do not depend on any stored state.
        /// </summary>
        public override string GetFirmwareVersion()
        {
            return "008";
        }

        public override string GetFirmwareYear()
        {
            return "2015";
        }

        public override string GetFirmwareMonth()
        {
            return "06";
        }

        public override string GetHardwareVersion()
        {
            return "001";
        }

        public override int GetProfileXSamplingRate(int profileNumber)
        {
            return SamplingRate;
        }

        /// <summary>
        /// Stores the configuration value as the sampling rate for all profiles, with no range
        /// check.
        /// </summary>
        public override void SetProfileXSamplingRate(int profileNumber, int adcConfiguration)
        {
            SamplingRate = adcConfiguration;
        }

        public override void SetInstrumentSerialNumber(string serialNumber)
        {
            DeviceSerialNumber = serialNumber;
        }

        public override void ClosePort()
        {
            throw new NotImplementedException();
        }

        public override void OpenPort()
        {
            throw new NotImplementedException();
        }

        public override Devices.Device CreateDeviceType()
        {            
            Devices.Device device = null;

            // The match on ModelNumber is exact and case-sensitive. A null or unrecognised model
            // reaches the default branch and the method returns null, so callers must handle a
            // null device.
            switch (ModelNumber)
            {
                case "USB220":
                    // Each recognised model wraps its factory, built around this mock, in a
                    // DeviceUSBGeneric with the current serial and model numbers.
                    device = new Devices.DeviceUSBGeneric(new Devices.DeviceUSB220Factory(this), GetInstrumentSerialNumber(), GetDeviceModelNumber());
                    break;
                case "USB215":
                    device = new Devices.DeviceUSBGeneric(new Devices.DeviceUSB215Factory(this), GetInstrumentSerialNumber(), GetDeviceModelNumber());
                    break;
                case "USB320":
                    device = new Devices.DeviceUSBGeneric(new Devices.DeviceUSB320Factory(this), GetInstrumentSerialNumber(), GetDeviceModelNumber());
                    break;
                default:
                    device = null;
                    break;
            }

            return device;
        }
        /// <summary>
        /// Reports a single channel and a single profile, consistent with
        /// GetDeviceChannelSelectedProfile always answering 0.
        /// </summary>
        internal override int GetDeviceMaximumNumberOfChannels()
        {
            return 1;
        }

        internal override int GetDeviceMaximumNumberOfProfiles()
        {
            return 1;
        }

        public string ModelNumber { get; set; }

        internal override string GetDeviceModelNumber()
        {
            return ModelNumber;
        }

        internal override void SetCurrentProfileNumber(int profileNumber)
        {
            throw new NotImplementedException();
        }

        internal override void SetDeviceChannelSelectedProfile(int channelNumber, int profileNumber)
        {
            throw new NotImplementedException();
        }

        public int GetProfileXNumberOfLoadingPoints(int sensorOutputNumber)
        {
            return NumberOfLoadingPoints;
        }

        /// <summary>
        /// Ignores profile and direction and selects only by PointIndex. An index with no point
        /// makes First throw InvalidOperationException.
        /// </summary>
        public Devices.LoadingPoint GetProfileXDirectionXLoadingPointX(int profileNumber, int direction, int pointIndex)
        {
            return loadingPoints.Where(x => x.PointIndex == pointIndex).First();
        }

        public Devices.UnitsOfMeasure GetProfileXUnitOfMeasure(int profileNumber)
        {
            return UnitOfMeasure;
        }

        public void SetProfileXUnitOfMeasure(int profileNumber, Devices.UnitsOfMeasure unitOfMeasure)
        {
            UnitOfMeasure = unitOfMeasure;
        }

        internal override int GetDeviceChannelSelectedProfile(int channelNumber)
        {
            return 0;
        }

        public void SetProfileXNumberOfLoadingPoints(int profileNumber, int numberOfLoadingPoints)
        {
            NumberOfLoadingPoints = numberOfLoadingPoints;
        }

        /// <summary>
        /// Counterpart of SetLoadOfLoadingPoint for the ADC side. It updates the point with that
        /// PointIndex, or appends a new point with load 0.
        /// </summary>
        public void SetProfileXLoadingPointValue(int profileNumber, int loadingPoint, uint value)
        {
            var loadingPointValue = loadingPoints.FirstOrDefault(x => x.PointIndex == loadingPoint);

            if (loadingPointValue != null)
                loadingPointValue.ADCValue = value;
            else
                loadingPoints.Add(new Devices.LoadingPoint() { PointIndex = loadingPoint, Load = 0, ADCValue = value });

        }

        public override List<int> GetAvailableBaudRates()
        {
            throw new NotImplementedException();
        }

        public override Devices.Device CreateDeviceType(string modelNumber, string serialNumber)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// A single sensor serial number is shared by every profile.
        /// </summary>
        public override void SetProfileXSensorSerialNumber(int profileNumber, uint serialNumber)
        {
            SensorSerialNumber = serialNumber;
        }

        public override uint GetProfileXSensorSerialNumber(int profileNumber)
        {
            return SensorSerialNumber;
        }

        /// <summary>
        /// Always reports direction 0 for any sensor output.
        /// </summary>
        public int GetDirection(int sensorOutputNumber)
        {
            return 0;
        }

        public void PreStreamingLogic(int profile)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Builds one string of 20 records, each made of the loop index followed by the same fixed
        /// text. The indexes run from 0 to 19, and the profile argument is not used.
        /// </summary>
        public object GetStreamingDataForProfileX(int profile)
        {
            string data = "";

            for (int i = 0; i < 20; i++)
            {
                string subString = ",15,13214336,,Tuesday, October 18,2011,2:29:27 PM,";
                var s = i.ToString() + subString;
                data += s;
            }

            return data;             
        }

        public void PostStreamingLogic(int profile)
        {
            throw new NotImplementedException();
        }

        public void SetProfileXGain(int profile, int value)
        {
            throw new NotImplementedException();
        }

        public int GetProfileXGain(int profile)
        {
            throw new NotImplementedException();
        }

        public int GetProfileXEEPromBackupPage(int profile)
        {
            throw new NotImplementedException();
        }

        public void SetProfileXEEPromBackupPage(int profile, int backupPage)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Returns the single stored count, initially 1, for any profile.
        /// </summary>
        public override int GetProfileXNumberOfDirections(int profile)
        {
            return NumberOfDirections;
        }

        /// <summary>
        /// Accepts any arguments and reports OK without storing anything.
        /// </summary>
        public Devices.SetCommandResult SetDigitalComponents(int sensorOutputNumber, byte switchNumber, byte highByte, byte lowByte)
        {
            return Devices.SetCommandResult.OK;
        }

        public int GetExcitation(int sensorOutputNumber)
        {
            throw new NotImplementedException();
        }

        public int GetShuntResistor(int sensorOutputNumber)
        {
            throw new NotImplementedException();
        }

        public int GetProfileXAnalogVoltageOutput(int profile)
        {
            throw new NotImplementedException();
        }

        public void ResetBoard()
        {
            throw new NotImplementedException();
        }

        public override string GetComPort()
        {
            throw new NotImplementedException();
        }
    }
}
