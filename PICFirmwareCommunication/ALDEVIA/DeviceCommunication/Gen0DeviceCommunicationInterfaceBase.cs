using System;
using System.Collections.Generic;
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

        /// <summary>
        /// Backup pages written through this interface, by profile. The boards cannot report
        /// where a profile was backed up, so only the pages written here are known.
        /// </summary>
        private readonly Dictionary<int, int> _backupPages = new Dictionary<int, int>();

        /// <summary>
        /// Copies the profile's calibration page to the backup page. The page is kept only when
        /// the board acknowledges the copy.
        /// </summary>
        public void SetProfileXEEPromBackupPage(int profile, int backupPage)
        {
            OpenPort();
            if (dll.Create_Back_Up(_deviceHandle, profile, backupPage) == "0")
            {
                _backupPages[profile] = backupPage;
            }
        }

        /// <summary>
        /// -1 when no backup of the profile was made through this interface.
        /// </summary>
        public int GetProfileXEEPromBackupPage(int profile)
        {
            int backupPage;
            return _backupPages.TryGetValue(profile, out backupPage) ? backupPage : -1;
        }

        /// <summary>
        /// Each fast data request is answered on its own and leaves the board as it was, so
        /// nothing needs undoing after streaming.
        /// </summary>
        public void PostStreamingLogic(int profile)
        {
        }

        /// <summary>
        /// Each profile of a Gen0 board belongs to the sensor output of the same number, so a
        /// channel always uses the profile numbered like itself.
        /// </summary>
        internal override int GetDeviceChannelSelectedProfile(int channelNumber)
        {
            return channelNumber;
        }

        internal override void SetDeviceChannelSelectedProfile(int channelNumber, int profileNumber)
        {
            throw new NotSupportedException("A Gen0 board ties each profile to its own sensor output.");
        }

        internal override void SetCurrentProfileNumber(int profileNumber)
        {
            throw new NotSupportedException("A Gen0 board ties each profile to its own sensor output.");
        }
    }
}
