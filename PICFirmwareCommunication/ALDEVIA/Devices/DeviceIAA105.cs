/*
 * Exposes a device's temperature, sensor health, gain, bandwidth, analog offset and span, output
 * ranges and shunt settings by passing each call to an implementer object that the factory builds
 * in the constructor. Each implementer is built from the same ProfileCalibrationModels. Each
 * channel method first resolves the profile assigned to that channel with
 * GetProfileNumberForChannel, then calls the same implementer method as its profile counterpart.
 * Gain and bandwidth calls carry lookup tables held on the instance, and the shunt and system
 * control calls build a fresh table on each call. Firmware version, sensitivity, excitation
 * voltage and system control device go straight to DCI through the firmware interface.
 */
using ALDEVIA.DeviceCommunication;
using ALDEVIA.LookUpTables;
using ALDEVIA.LookUpTables.Gen1LookupTables;
using System;
using System.Collections.Generic;
using System.Linq;

namespace ALDEVIA.Devices
{
    /// <summary>
    /// Every capability interface listed here is served either by one of the private implementer
    /// properties below or by a direct DCI call; the class keeps no per-channel values of its own.
    /// </summary>
    public class DeviceIAA105 : Gen1DeviceBase, 
        ISupportTemperature, 
        ISupportSensorHealth, 
        ISupportGainWithDirection, 
        ISupportBandwidth, 
        ISupportAnalogCharacteristics,
        ISupportAnalogOutputRange,
        ISupportShuntWithOptions
        
    {
        /// <summary>
        /// The base constructor runs first, so ProfileCalibrationModels is already available when
        /// each implementer is created from it; the implementers are assigned only here, so no
        /// method below works unless construction finished.
        /// </summary>
        internal DeviceIAA105(DeviceFactory factory, string serialNumber, string modelNumber) :
            base(factory, serialNumber, modelNumber)
        {
            // Every implementer comes from the DeviceIAA105Factory, so this class must be built by
            // that factory or these casts give null.
            analogImplementer = (factory as DeviceIAA105Factory).CreateAnalogCharacteristicImplementer(ProfileCalibrationModels);
            analogOutputImplementer = (factory as DeviceIAA105Factory).CreateAnalogOutputRangeImplementer(ProfileCalibrationModels);
            Temperature = (factory as DeviceIAA105Factory).CreateTemperatureCharacteristicImplementor(ProfileCalibrationModels);
            SensorHealth = (factory as DeviceIAA105Factory).CreateSupportSensorHealthCharacteristicImplementor(ProfileCalibrationModels);
            GainWithDirection = (factory as DeviceIAA105Factory).CreateSupportGainWithDirectionCharacteristicImplementor(ProfileCalibrationModels);
            Bandwidth = (factory as DeviceIAA105Factory).CreateSupportBandwidthCharacteristicImplementor(ProfileCalibrationModels);
            ShuntWithOptions = (factory as DeviceIAA105Factory).CreateSupportShuntWithOptionsCharacteristicImplementor(ProfileCalibrationModels);
        }
        /// <summary>
        /// Reads and writes the raw unsigned offset and span values per profile and direction; both
        /// the channel and the profile Offset and Span methods end up here.
        /// </summary>
        private IAnalogCharacteristicImplementer analogImplementer
        {
            get;
            set;
        }
        /// <summary>
        /// Owns the span and offset output range tables and the range strings; SpanRangeLUT and
        /// OffsetRangeLUT read its tables directly.
        /// </summary>
        private IAnalogOutputRangeImplementer analogOutputImplementer
        {
            get;
            set;
        }
        private ITemperatureCharacteristicImplementer Temperature
        {
            get;
            set;
        }
        private ISupportSensorHealthCharacteristicImplementer SensorHealth
        {
            get;
            set;
        }
        private ISupportGainWithDirectionCharacteristicImplementer GainWithDirection
        {
            get;
            set;
        }
        private ISupportBandwidthCharacteristicImplementer Bandwidth
        {
            get;
            set;
        }

        private ISupportShuntWithOptionsCharacteristicImplementer ShuntWithOptions
        {
            get;
            set;
        }
        /// <summary>
        /// Created once per device instance and handed to every gain call, so listing, reading and
        /// writing gains all use the same table object.
        /// </summary>
        public CommonLookUpTable GainLUT { get; private set; } = new IAA105GainLUT();
        /// <summary>
        /// Shared by the filter mode getters and setters and by GetAvailableBandwidths.
        /// </summary>
        public CommonLookUpTable BandwidthLUT { get; private set; } = new IAA105BandwidthLUT();

        /// <summary>
        /// Left empty: this class caches nothing per profile, since each channel method looks up
        /// its profile again when called.
        /// </summary>
        protected override void UpdateProfileChange(int profileNumber)
        {
            
        }

        /// <summary>
        /// Reads the implementer's table on every access instead of keeping its own copy.
        /// </summary>
        public CommonLookUpTable SpanRangeLUT
        {
            get
            {
                return analogOutputImplementer.SpanOutputRangeLUT;
            }
        }

        public CommonLookUpTable OffsetRangeLUT
        {
            get
            {
                return analogOutputImplementer.OffsetOutputRangeLUT;
            }
        }

        public List<string> GetAllGainPossibleValues()
        {
            return GainWithDirection.GetAllGainPossibleValues(GainLUT);
        }

        /// <summary>
        /// If DCI does not implement IFirmwareVersion2CommunicationInterface, the as cast yields
        /// null and this call throws NullReferenceException; the same holds for every other DCI
        /// cast in this class.
        /// </summary>
        protected override string GetFirmwareVersionPatchOrNoPatch()
        {
            return (DCI as IFirmwareVersion2CommunicationInterface).GetFirmwareVersionWithPatch();
        }

        public override IEnumerable<string> GetAvailableProfilesForChannel(int channelNumber)
        {
            // Profiles 0 to 14 are offered for every channel, so fifteen entries, whatever the
            // channel number.
            return Enumerable.Range(0, 15).Select(x => x.ToString()).ToList();
        }

        public List<string> GetAvailableBandwidths()
        {
            return Bandwidth.GetAvailableBandwidths(BandwidthLUT);
        }

        /// <summary>
        /// Channel variants only add the profile lookup, so a channel and the profile it maps to
        /// give the same result through either method.
        /// </summary>
        public string GetChannelXDirectionXGain(int channelNumber, CalibrationDirections direction)
        {
            var profile = GetProfileNumberForChannel(channelNumber);
            return GainWithDirection.GetChannelXDirectionXGain(profile, direction, GainLUT);
        }

        public uint GetChannelXDirectionXOffset(int channelNumber, CalibrationDirections direction)
        {
            var profile = GetProfileNumberForChannel(channelNumber);
            return analogImplementer.GetProfileXDirectionXOffset(profile, direction);
        }

        public uint GetChannelXDirectionXSpan(int channelNumber, CalibrationDirections direction)
        {
            var profile = GetProfileNumberForChannel(channelNumber);
            return analogImplementer.GetProfileXDirectionXSpan(profile, direction);
        }

        public string GetChannelXFilterMode(int channelNumber)
        {
            var profile = GetProfileNumberForChannel(channelNumber);
            // The implementer's channel-named method receives the resolved profile number here,
            // not the channel number.
            return Bandwidth.GetChannelXFilterMode(profile, BandwidthLUT);
        }

        public string GetChannelXOffsetOutputRange(int channelNumber)
        {
            var profile = GetProfileNumberForChannel(channelNumber);
            return analogOutputImplementer.GetProfileXOffsetOutputRange(profile);
        }

        public string GetChannelXSensorHealth(int channelNumber)
        {
            // The channel number goes straight to the firmware call without being turned into a
            // profile, unlike the other channel methods here.
            var excitationCurrent = (DCI as FirmwareVersion2CommunicationInterface).GetDeviceChannelExcitationCurrent(channelNumber);
            // A raw excitation reading of 92 or below counts as an open circuit, and one of 3776
            // or above as a short; the limits are inclusive.
            if (excitationCurrent <= 92)
            {
                // The three results are fixed strings, not lookup table entries, so callers
                // compare against these literals.
                return "Open Circuit";
            }
            if (excitationCurrent >= 3776)
            {
                return "Short Circuit";
            }
            // Every reading from 93 to 3775 ends here; for example a reading of 2000 passes both
            // checks and gives "In Range".
            return "In Range";
        }

        public string GetChannelXSpanOutputRange(int channelNumber)
        {
            var profile = GetProfileNumberForChannel(channelNumber);
            return analogOutputImplementer.GetProfileXSpanOutputRange(profile);
        }

        /// <summary>
        /// The value is returned exactly as the implementer reports it, with no unit conversion
        /// here.
        /// </summary>
        public double GetDeviceTemperature()
        {
            return Temperature.GetDeviceTemperature();
        }

        /// <summary>
        /// The profile methods pass the profile number through unchanged, while the channel methods
        /// first resolve the profile for that channel.
        /// </summary>
        public string GetProfileXDirectionXGain(int profileNumber, CalibrationDirections direction)
        {
            return GainWithDirection.GetProfileXDirectionXGain(profileNumber, direction, GainLUT);
        }

        public uint GetProfileXDirectionXOffset(int profileNumber, CalibrationDirections direction)
        {
            return analogImplementer.GetProfileXDirectionXOffset(profileNumber, direction);
        }

        public uint GetProfileXDirectionXSpan(int profileNumber, CalibrationDirections direction)
        {
            return analogImplementer.GetProfileXDirectionXSpan(profileNumber, direction);
        }

        public string GetProfileXFilterMode(int profileNumber)
        {
            return Bandwidth.GetProfileXFilterMode(profileNumber, BandwidthLUT);
        }

        public string GetProfileXOffsetOutputRange(int profileNumber)
        {
            return analogOutputImplementer.GetProfileXOffsetOutputRange(profileNumber);
        }

        public string GetProfileXSpanOutputRange(int profileNumber)
        {
            return analogOutputImplementer.GetProfileXSpanOutputRange(profileNumber);
        }

        /// <summary>
        /// As with the filter mode, the implementer's channel-named setter is given the profile
        /// number resolved for the channel.
        /// </summary>
        public void SetChannelXDirectionXGain(int channelNumber, CalibrationDirections direction, string value)
        {
            var profile = GetProfileNumberForChannel(channelNumber);
            // The gain arrives as a string and is passed on together with GainLUT; this method
            // does no validation of its own.
            GainWithDirection.SetChannelXDirectionXGain(profile, direction, value, GainLUT);
        }
        
        public void SetChannelXDirectionXOffset(int channelNumber, CalibrationDirections direction, uint offset)
        {
            var profile = GetProfileNumberForChannel(channelNumber);
            analogImplementer.SetProfileXDirectionXOffset(profile, direction, offset);
        }

        /// <summary>
        /// The parameter is named directions but is a single direction, passed on unchanged.
        /// </summary>
        public void SetChannelXDirectionXSpan(int channelNumber, CalibrationDirections directions, uint span)
        {
            var profile = GetProfileNumberForChannel(channelNumber);
            analogImplementer.SetProfileXDirectionXSpan(profile, directions, span);
        }

        public void SetChannelXFilterMode(int channelNumber, string filterMode)
        {
            var profile = GetProfileNumberForChannel(channelNumber);
            Bandwidth.SetChannelXFilterMode(profile, filterMode, BandwidthLUT);
        }

        public void SetChannelXOffsetOutputRange(int channelNumber, string offsetRange)
        {
            var profile = GetProfileNumberForChannel(channelNumber);
            analogOutputImplementer.SetProfileXOffsetOutputRange(profile, offsetRange);
        }

        public void SetChannelXSpanOutputRange(int channelNumber, string spanRange)
        {
            var profile = GetProfileNumberForChannel(channelNumber);
            analogOutputImplementer.SetProfileXSpanOutputRange(profile, spanRange);
        }

        /// <summary>
        /// Writes to the profile directly, so every channel currently mapped to this profile sees
        /// the new gain.
        /// </summary>
        public void SetProfileXDirectionXGain(int profileNumber, CalibrationDirections direction, string value)
        {
            GainWithDirection.SetProfileXDirectionXGain(profileNumber, direction, value, GainLUT);
        }
        public void SetProfileXDirectionXOffset(int profileNumber, CalibrationDirections direction, uint offset)
        {
            analogImplementer.SetProfileXDirectionXOffset(profileNumber, direction, offset);
        }

        public void SetProfileXDirectionXSpan(int profileNumber, CalibrationDirections direction, uint span)
        {
            analogImplementer.SetProfileXDirectionXSpan(profileNumber, direction, span);
        }

        public void SetProfileXFilterMode(int profileNumber, string filterMode)
        {
            Bandwidth.SetProfileXFilterMode(profileNumber, filterMode, BandwidthLUT);
        }

        public void SetProfileXOffsetOutputRange(int profileNumber, string offsetRange)
        {
            analogOutputImplementer.SetProfileXOffsetOutputRange(profileNumber, offsetRange);
        }
        public void SetProfileXSpanOutputRange(int profileNumber, string spanRange)
        {
            analogOutputImplementer.SetProfileXSpanOutputRange(profileNumber, spanRange);
        }

        /// <summary>
        /// A new shunt lookup table is built on each call, so get, set and list all use the same
        /// mapping without shared state.
        /// </summary>
        public string GetShuntValue()
        {
            var lut = new IAA105ShuntLUT();

            return ShuntWithOptions.GetShuntValue(lut);
        }

        /// <summary>
        /// A new system control lookup table is built on each call; source must be one of its
        /// display values, and what happens for an unknown value depends on DetermineKeyFromValue,
        /// not on this method.
        /// </summary>
        public void SetSystemControlDevice(string source)
        {
            var lut = new IAA105SystemControlDeviceLUT();
            // The display name is mapped back to its key.
            var key = lut.DetermineKeyFromValue(source);
            (DCI as IFirmwareVersion2CommunicationInterface).SetSystemControlDevice(key);
        }

        public void SetShuntValue(string shuntValue)
        {
            var lut = new IAA105ShuntLUT();

            // The shunt string and a fresh table go to the implementer, which does the
            // translation; nothing is checked here.
            ShuntWithOptions.SetShuntValue(shuntValue, lut);
        }

        public List<string> GetAvailableShuntValues()
        {
            var lut = new IAA105ShuntLUT();

            // The list comes from a newly built table, so it matches what GetShuntValue and
            // SetShuntValue use.
            return ShuntWithOptions.GetAvailableShuntValues(lut);
        }

        /// <summary>
        /// Sensitivity and excitation voltage go directly through the firmware interface without a
        /// characteristic implementer, so DCI has to implement
        /// IFirmwareVersion2CommunicationInterface.
        /// </summary>
        public void SetProfileXDirectionXSensitivity(int profileNumber, CalibrationDirections direction, float value)
        {
            (DCI as IFirmwareVersion2CommunicationInterface).SetProfileXDirectionXSensitivity(profileNumber, direction, value);
        }
        /// <summary>
        /// The float is returned as the firmware reports it; sensitivity has only profile variants,
        /// so callers must pass a profile number, not a channel.
        /// </summary>
        public float GetProfileXDirectionXSensitivity(int profileNumber, CalibrationDirections direction)
        {
            return (DCI as IFirmwareVersion2CommunicationInterface).GetProfileXDirectionXSensitivity(profileNumber, direction);
        }
        /// <summary>
        /// Excitation voltage is stored per profile only, with no direction argument, unlike
        /// sensitivity.
        /// </summary>
        public void SetProfileXExcitationVoltage(int profileNumber, float value)
        {
            (DCI as IFirmwareVersion2CommunicationInterface).SetProfileXExcitationVoltage(profileNumber, value);
        }
        public float GetProfileXExcitationVoltage(int profileNumber)
        {
          // Reads back the same per-profile value that SetProfileXExcitationVoltage writes.
          return  (DCI as IFirmwareVersion2CommunicationInterface).GetProfileXExcitationVoltage(profileNumber);
        }
    }
}
