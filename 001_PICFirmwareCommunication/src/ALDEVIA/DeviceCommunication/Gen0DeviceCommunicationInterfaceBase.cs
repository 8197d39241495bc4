using System;
using ALDEVIA.Devices;
using CALMERA;


namespace ALDEVIA.DeviceCommunication
{
    internal abstract class Gen0DeviceCommunicationInterfaceBase: DeviceCommunicationInterface
    {
        /// <summary>
        /// Each interface creates its own DLL wrapper rather than sharing the factory's static one.
        /// </summary>
        protected USB_DLL dll;
        protected IntPtr _deviceHandle;
        /// <summary>
        /// Kept by derived classes; this base does not update it.
        /// </summary>
        protected bool _portIsOpen;
        internal Gen0DeviceCommunicationInterfaceBase(int systemIndex, int baudRate) : base(systemIndex, baudRate)
        {
            this.dll = new CALMERA.USB_DLL();
        }

        internal Gen0DeviceCommunicationInterfaceBase(int systemIndex) : base(systemIndex)
        {
            this.dll = new CALMERA.USB_DLL();
        }
    }
}
