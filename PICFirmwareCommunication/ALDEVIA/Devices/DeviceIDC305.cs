/*
 * A Device subclass, built through a DeviceFactory, that offers the same single profile for every
 * channel.
 */
using ALDEVIA.DeviceCommunication;
using System.Collections.Generic;


namespace ALDEVIA.Devices
{
    internal class DeviceIDC305 : Device
    {

        internal DeviceIDC305(DeviceFactory factory)
            : base(factory)
        {

        }

        public override IEnumerable<string> GetAvailableProfilesForChannel(int channelNumber)
        {
            // channelNumber is ignored, and each call builds a new list holding only "0".
            return new List<string>() { 0.ToString() };
        }
    }
}
