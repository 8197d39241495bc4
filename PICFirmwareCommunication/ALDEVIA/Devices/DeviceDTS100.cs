/*
 * A Gen1 device type that adds nothing of its own: it returns an empty profile list for any
 * channel, and a profile change does nothing.
 */
using System.Collections.Generic;

namespace ALDEVIA.Devices
{
    class DeviceDTS100 : Gen1DeviceBase
    {
        internal DeviceDTS100(DeviceFactory factory, string serialNumber, string modelNumber) :
            base(factory, serialNumber, modelNumber)
        {

        }

        public override IEnumerable<string> GetAvailableProfilesForChannel(int channelNumber)
        {
            return new List<string>();
        }

        protected override void UpdateProfileChange(int profileNumber)
        {

        }
    }
}
