/*
 * An exception type with a fixed message for failed communication with a device.
 */
using System;
namespace ALDEVIA.Devices
{
    public class DeviceCommunicationFailedException : Exception
    {
        public DeviceCommunicationFailedException()
            : base("Communication to device failed")
        {
        }
    }
}
