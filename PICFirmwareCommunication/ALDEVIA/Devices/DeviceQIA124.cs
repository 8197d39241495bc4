/*
 * Routes calls on a Gen1 device to three implementers, all built by its factory from the base
 * class's ProfileCalibrationModels: one for analog offset and span, one for analog output ranges,
 * and one for temperature. Most public members just forward to one of these implementers. The
 * ChannelX members first look up the channel's profile with GetProfileNumberForChannel, then make
 * the same implementer call that the matching ProfileX member makes. The implementers are assigned
 * only in the constructor, so none of the other members can be used until it has run.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using ALDEVIA.DeviceCommunication;
using ALDEVIA.LookUpTables;

namespace ALDEVIA.Devices
{
    /// <summary>
    /// Analog-only device with temperature and output ranges. The offset/span and output-range
    /// accessors come in two forms: the ProfileX form takes the profile number as given, and the
    /// ChannelX form first resolves the channel's current profile.
    /// </summary>
    public class DeviceQIA124 : Gen1DeviceBase, ISupportAnalogCharacteristics, ISupportTemperature, ISupportAnalogOutputRange
    {
        /// <summary>
        /// These three implementers are set once in the constructor and never reassigned in this
        /// class; each one receives this.ProfileCalibrationModels as read at construction time.
        /// </summary>
        private IAnalogCharacteristicImplementer analogImplementer { get; set; }
        private IAnalogOutputRangeImplementer analogOutputRangeImplementer { get; set; }
        /// <summary>
        /// Despite its property-style name, this is a private implementer, and only
        /// GetDeviceTemperature reads it.
        /// </summary>
        private ITemperatureCharacteristicImplementer Temperature { get; set; }
        
        /// <summary>
        /// This comes straight from the output-range implementer, so it always reflects that
        /// implementer's current table.
        /// </summary>
        public CommonLookUpTable SpanRangeLUT
        {
            get { return this.analogOutputRangeImplementer.SpanOutputRangeLUT; }
        }

        /// <summary>
        /// Like SpanRangeLUT, this reads the implementer's table on every get rather than caching a
        /// copy here.
        /// </summary>
        public CommonLookUpTable OffsetRangeLUT
        {
            get { return this.analogOutputRangeImplementer.OffsetOutputRangeLUT; }
        }

        /// <summary>
        /// The factory must be a DeviceQIA124Factory, or the cast throws before any implementer is
        /// assigned.
        /// </summary>
        internal DeviceQIA124(DeviceFactory factory, string serialNumber, string modelNumber)
        : base(factory, serialNumber, modelNumber)
        {
            var typedFactory = (DeviceQIA124Factory)factory;
            this.analogImplementer = typedFactory.CreateAnalogCharacteristicImplementer(this.ProfileCalibrationModels);
            analogOutputRangeImplementer = typedFactory.CreateAnalogOutputRangeImplementer(this.ProfileCalibrationModels);
            Temperature = typedFactory.CreateTemperatureCharacteristicImplementor(this.ProfileCalibrationModels);
        }

        /// <summary>
        /// Every channel is offered the same fifteen profiles, 0 to 14 inclusive, regardless of the
        /// channel number.
        /// </summary>
        public override IEnumerable<string> GetAvailableProfilesForChannel(int channelNumber)
        {
            // A new list is built on each call, so a caller that changes the returned list does
            // not affect later results.
            return Enumerable.Range(0, 15).Select(x => x.ToString()).ToList();
        }

        /// <summary>
        /// The version string is returned exactly as the device sends it, patch included, with no
        /// parsing here.
        /// </summary>
        protected override string GetFirmwareVersionPatchOrNoPatch()
        {
            // The direct cast throws InvalidCastException if DCI does not implement
            // IFirmwareVersion2CommunicationInterface.
            return ((IFirmwareVersion2CommunicationInterface)this.DCI).GetFirmwareVersionWithPatch();
        }

        public uint GetProfileXDirectionXOffset(int profileNumber, CalibrationDirections direction)
        {
            return this.analogImplementer.GetProfileXDirectionXOffset(profileNumber, direction);
        }

        public uint GetChannelXDirectionXOffset(int channelNumber, CalibrationDirections direction)
        {
            // The profile is looked up at call time. For example, if channel 2 is on profile 5,
            // this reads profile 5's offset. If the channel's profile changes between a read and a
            // later write, the two calls act on different profiles.
            var profileNumber = this.GetProfileNumberForChannel(channelNumber);
            return this.analogImplementer.GetProfileXDirectionXOffset(profileNumber, direction);
        }

        public uint GetProfileXDirectionXSpan(int profileNumber, CalibrationDirections direction)
        {
            return this.analogImplementer.GetProfileXDirectionXSpan(profileNumber, direction);
        }

        public uint GetChannelXDirectionXSpan(int channelNumber, CalibrationDirections direction)
        {
            var profileNumber = this.GetProfileNumberForChannel(channelNumber);
            return this.analogImplementer.GetProfileXDirectionXSpan(profileNumber, direction);
        }

        /// <summary>
        /// No range check happens here, so a profile number outside the 0 to 14 offered by
        /// GetAvailableProfilesForChannel is passed on unchanged.
        /// </summary>
        public void SetProfileXDirectionXOffset(int profileNumber, CalibrationDirections direction, uint offset)
        {
            this.analogImplementer.SetProfileXDirectionXOffset(profileNumber, direction, offset);
        }

        public void SetChannelXDirectionXOffset(int channelNumber, CalibrationDirections direction, uint offset)
        {
            var profileNumber = this.GetProfileNumberForChannel(channelNumber);
            this.analogImplementer.SetProfileXDirectionXOffset(profileNumber, direction, offset);
        }

        public void SetProfileXDirectionXSpan(int profileNumber, CalibrationDirections direction, uint span)
        {
            this.analogImplementer.SetProfileXDirectionXSpan(profileNumber, direction, span);
        }

        /// <summary>
        /// The parameter is named in the plural but holds a single direction, and it is passed
        /// through as is.
        /// </summary>
        public void SetChannelXDirectionXSpan(int channelNumber, CalibrationDirections directions, uint span)
        {
            var profileNumber = this.GetProfileNumberForChannel(channelNumber);
            this.analogImplementer.SetProfileXDirectionXSpan(profileNumber, directions, span);
        }

        /// <summary>
        /// The implementer's value is returned as is, with no unit conversion or rounding in this
        /// class.
        /// </summary>
        public double GetDeviceTemperature()
        {
            return this.Temperature.GetDeviceTemperature();
        }

        /// <summary>
        /// Output ranges are exchanged as strings; the ChannelX forms resolve the profile currently
        /// assigned to the channel before delegating.
        /// </summary>
        public string GetChannelXSpanOutputRange(int channelNumber)
        {
            var profileNumber = GetProfileNumberForChannel(channelNumber);
            return this.analogOutputRangeImplementer.GetProfileXSpanOutputRange(profileNumber);
        }

        public string GetChannelXOffsetOutputRange(int channelNumber)
        {
            var profileNumber = GetProfileNumberForChannel(channelNumber);
            return this.analogOutputRangeImplementer.GetProfileXOffsetOutputRange(profileNumber);
        }

        /// <summary>
        /// The range string is passed on unchanged. Any parsing or rejection of bad values is left
        /// to the implementer.
        /// </summary>
        public void SetChannelXOffsetOutputRange(int channelNumber, string offsetRange)
        {
            var profileNumber = GetProfileNumberForChannel(channelNumber);
            this.analogOutputRangeImplementer.SetProfileXOffsetOutputRange(profileNumber, offsetRange);
        }

        public void SetChannelXSpanOutputRange(int channelNumber, string spanRange)
        {
            var profileNumber = GetProfileNumberForChannel(channelNumber);
            this.analogOutputRangeImplementer.SetProfileXSpanOutputRange(profileNumber, spanRange);
        }

        /// <summary>
        /// The ProfileX forms skip the channel lookup, so they can read or write a profile that no
        /// channel currently uses.
        /// </summary>
        public string GetProfileXSpanOutputRange(int profileNumber)
        {
            return this.analogOutputRangeImplementer.GetProfileXSpanOutputRange(profileNumber);
        }

        public string GetProfileXOffsetOutputRange(int profileNumber)
        {
            return this.analogOutputRangeImplementer.GetProfileXOffsetOutputRange(profileNumber);
        }

        public void SetProfileXOffsetOutputRange(int profileNumber, string offsetRange)
        {
            this.analogOutputRangeImplementer.SetProfileXOffsetOutputRange(profileNumber, offsetRange);
        }

        public void SetProfileXSpanOutputRange(int profileNumber, string spanRange)
        {
            this.analogOutputRangeImplementer.SetProfileXSpanOutputRange(profileNumber, spanRange);
        }
    }
}
