/*
 * Event data holding a device handle and its port-open state, both set at construction and
 * writable afterwards.
 */
using System;

namespace ALDEVIA.DeviceCommunication
{
    class DeviceCommunicationPropertiesHasChangedEventArgs : EventArgs
    {
        public IntPtr DeviceHandle { get; set; }
        public bool PortIsOpen { get; set; }

        internal DeviceCommunicationPropertiesHasChangedEventArgs(IntPtr deviceHandle, bool portIsOpen)
        {
            this.DeviceHandle = deviceHandle;
            this.PortIsOpen = portIsOpen;
        }
    }
}
