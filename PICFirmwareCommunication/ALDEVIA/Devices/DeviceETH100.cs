/*
 * Device subclass for which only the profile list works: reading properties, setting directions,
 * setting up conversion and handling profile changes all throw NotSupportedException.
 */
using ALDEVIA.DeviceCommunication;
using System.Collections.Generic;

namespace ALDEVIA.Devices
{
    internal class DeviceETH100 : Device
    {
        internal DeviceETH100(DeviceFactory factory) : base(factory) { }

        internal override Dictionary<string, string> DeviceProperties()
        {
            throw new System.NotSupportedException();
        }

        /// <summary>
        /// Ignores channelNumber and returns a one-element list holding "0", so every channel
        /// reports only profile 0.
        /// </summary>
        public override IEnumerable<string> GetAvailableProfilesForChannel(int channelNumber)
        {
            return new List<string>() { 0.ToString() };
        }

        public override void SetChannelXNumberOfDirections(int channelNumber, int numberOfDirections)
        {
            throw new System.NotSupportedException();
        }

        protected override void InitializeConversionProperties()
        {
            throw new System.NotSupportedException();
        }

        protected override void UpdateProfileChange(int profileNumber)
        {
            throw new System.NotSupportedException();
        }
    }
}
