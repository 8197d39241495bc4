/*
 * Drives one analog-output device by mapping channel numbers to calibration profiles and handing
 * each read or write to helper objects made by the device's factory. "ChannelX" methods resolve
 * the profile with GetProfileNumberForChannel and then call the same helper method as the matching
 * "ProfileX" method, which uses its number directly. Offsets and spans are unsigned values kept
 * per profile and calibration direction, while output ranges are strings from lookup tables owned
 * by the range helper. Temperature and sensor health are passed straight to their helpers.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using ALDEVIA.DeviceCommunication;
using ALDEVIA.LookUpTables;

namespace ALDEVIA.Devices
{
    /// <summary>
    /// Has no access modifier, so the class is internal to its assembly.
    /// </summary>
    class DeviceQIA132 : Gen1DeviceBase, ISupportAnalogCharacteristics, ISupportTemperature, ISupportAnalogOutputRange, ISupportSensorHealth
    {
        private IAnalogCharacteristicImplementer analogImplementer { get; set; }
        private IAnalogOutputRangeImplementer analogOutputRangeImplementer { get; set; }
        private ITemperatureCharacteristicImplementer Temperature { get; set; }
        private ISupportSensorHealthCharacteristicImplementer SensorHealth { get; set; }

        /// <summary>
        /// Reads the table from the range helper on every access instead of keeping a copy, so it
        /// always matches what that helper holds.
        /// </summary>
        public CommonLookUpTable SpanRangeLUT
        {
            get
            {
                return analogOutputRangeImplementer.SpanOutputRangeLUT;
            }
        }

        public CommonLookUpTable OffsetRangeLUT
        {
            get
            {
                return analogOutputRangeImplementer.OffsetOutputRangeLUT;
            }
        }

        /// <summary>
        /// The cast throws InvalidCastException unless the factory is a DeviceQIA132Factory. Each
        /// of the four helpers receives the same ProfileCalibrationModels collection from the base.
        /// </summary>
        internal DeviceQIA132(DeviceFactory factory, string serialNumber, string modelNumber) : base(factory, serialNumber, modelNumber)
        {
            DeviceQIA132Factory tempFactory = (DeviceQIA132Factory)factory;

            analogImplementer = tempFactory.CreateAnalogCharacteristicImplementer(ProfileCalibrationModels);
            analogOutputRangeImplementer = tempFactory.CreateAnalogOutputRangeImplementer(ProfileCalibrationModels);
            SensorHealth = tempFactory.CreateSupportSensorHealthCharacteristicImplementer(ProfileCalibrationModels);
            Temperature = tempFactory.CreateTemperatureCharacteristicImplementer(ProfileCalibrationModels);
        }

        public override IEnumerable<String> GetAvailableProfilesForChannel(int channelNumber)
        {
            // Ignores channelNumber and always returns the fifteen strings "0" through "14".
            return Enumerable.Range(0, 15).Select(x => x.ToString()).ToList();
        }

        /// <summary>
        /// Reads the offset stored for one profile and calibration direction.
        /// </summary>
        public uint GetProfileXDirectionXOffset(int profileNumber, CalibrationDirections direction)
        {
            return analogImplementer.GetProfileXDirectionXOffset(profileNumber, direction);
        }

        /// <summary>
        /// Resolves the channel's profile first, so two channels sharing a profile return the same
        /// offset.
        /// </summary>
        public uint GetChannelXDirectionXOffset(int channelNumber, CalibrationDirections direction)
        {
            int profileNumber = GetProfileNumberForChannel(channelNumber);
            return analogImplementer.GetProfileXDirectionXOffset(profileNumber, direction);
        }

        public uint GetProfileXDirectionXSpan(int profileNumber, CalibrationDirections direction)
        {
            return analogImplementer.GetProfileXDirectionXSpan(profileNumber, direction);
        }

        /// <summary>
        /// Resolves the channel's profile first, so two channels sharing a profile return the same
        /// span.
        /// </summary>
        public uint GetChannelXDirectionXSpan(int channelNumber, CalibrationDirections direction)
        {
            int profileNumber = GetProfileNumberForChannel(channelNumber);
            return analogImplementer.GetProfileXDirectionXSpan(profileNumber, direction);
        }

        public void SetProfileXDirectionXOffset(int profileNumber, CalibrationDirections direction, uint offset)
        {
             analogImplementer.SetProfileXDirectionXOffset(profileNumber, direction, offset);
        }

        /// <summary>
        /// Writes to the channel's current profile, so the change also reaches any other channel
        /// that uses that profile.
        /// </summary>
        public void SetChannelXDirectionXOffset(int channelNumber, CalibrationDirections direction, uint offset)
        {
            int profileNumber = GetProfileNumberForChannel(channelNumber);
            analogImplementer.SetProfileXDirectionXOffset(profileNumber, direction, offset);
        }

        public void SetProfileXDirectionXSpan(int profileNumber, CalibrationDirections direction, uint span)
        {
             analogImplementer.SetProfileXDirectionXSpan(profileNumber, direction, span);
        }

        /// <summary>
        /// Like the offset setter, this writes to the profile and not to the channel itself.
        /// </summary>
        public void SetChannelXDirectionXSpan(int channelNumber, CalibrationDirections directions, uint span)
        {
            int profileNumber = GetProfileNumberForChannel(channelNumber);
              analogImplementer.SetProfileXDirectionXSpan(profileNumber, directions, span);
        }

        /// <summary>
        /// The conversion of the raw reading into a temperature is done entirely by the temperature
        /// helper.
        /// </summary>
        public double GetDeviceTemperature()
        {
            return Temperature.GetDeviceTemperature();
        }

        /// <summary>
        /// Returns the span output range of the channel's current profile as a string.
        /// </summary>
        public string GetChannelXSpanOutputRange(int channelNumber)
        {
            int profileNumber = GetProfileNumberForChannel(channelNumber);
            return analogOutputRangeImplementer.GetProfileXSpanOutputRange(profileNumber);
        }

        public string GetChannelXOffsetOutputRange(int channelNumber)
        {
            int profileNumber = GetProfileNumberForChannel(channelNumber);
            return analogOutputRangeImplementer.GetProfileXOffsetOutputRange(profileNumber);
        }

        /// <summary>
        /// The offsetRange string is handed to the range helper unchanged, so it is expected to
        /// match an entry of OffsetRangeLUT.
        /// </summary>
        public void SetChannelXOffsetOutputRange(int channelNumber, string offsetRange)
        {
            int profileNumber = GetProfileNumberForChannel(channelNumber);
            analogOutputRangeImplementer.SetProfileXOffsetOutputRange(profileNumber, offsetRange);
        }

        /// <summary>
        /// The spanRange string is handed on unchanged, so it is expected to match an entry of
        /// SpanRangeLUT.
        /// </summary>
        public void SetChannelXSpanOutputRange(int channelNumber, string spanRange)
        {
            int profileNumber = GetProfileNumberForChannel(channelNumber);
            analogOutputRangeImplementer.SetProfileXSpanOutputRange(profileNumber, spanRange);
        }

        public string GetProfileXSpanOutputRange(int profileNumber)
        {
            return analogOutputRangeImplementer.GetProfileXSpanOutputRange(profileNumber);
        }

        public string GetProfileXOffsetOutputRange(int profileNumber)
        {
            return analogOutputRangeImplementer.GetProfileXOffsetOutputRange(profileNumber);
        }

        public void SetProfileXOffsetOutputRange(int profileNumber, string offsetRange)
        {
            analogOutputRangeImplementer.SetProfileXOffsetOutputRange(profileNumber, offsetRange);
        }

        public void SetProfileXSpanOutputRange(int profileNumber, string spanRange)
        {
            analogOutputRangeImplementer.SetProfileXSpanOutputRange(profileNumber, spanRange);
        }

        /// <summary>
        /// The only channel method here that skips the profile lookup; it passes the channel number
        /// straight to the sensor-health helper.
        /// </summary>
        public string GetChannelXSensorHealth(int channelNumber)
        {
           return SensorHealth.GetChannelXSensorHealth(channelNumber);
        }
    }
}
