/*
 * Describes a board protocol in abstract terms: port open and close, identity and firmware
 * queries, per-profile sampling rates and sensor serials, channel-to-profile mapping and device
 * creation. A static factory turns each attached USB device into a Device. The factory reads the
 * device count from one shared USB_DLL instance and probes each system index in turn. It first
 * tries the newer firmware protocol at three baud rates. Only when that yields nothing does it
 * fall back to a USB_DLL activity test, followed by a board-type query that picks a Gen0
 * interface. Derived classes report disconnection and failed commands through the protected Raise
 * methods.
 */
using System;
using System.Collections.Generic;
using ALDEVIA.Devices;
using System.Threading.Tasks;
using System.Threading;

namespace ALDEVIA.DeviceCommunication
{
    /// <summary>
    /// Derived classes supply the transport by overriding the abstract members. This base keeps the
    /// system index, the serial parameters and the two events.
    /// </summary>
    internal abstract class DeviceCommunicationInterface : IDisposable
    {
        public event EventHandler DeviceHasBeenDisconnected;

        /// <summary>
        /// This should cause the parent device to be removed from existance in the program, and signal this to the user.
        /// this event should be raised for the float device, but only when it is working in tool mode.
        /// </summary> 
        protected void RaiseDeviceDisconnected()
        {
            // The sender is the interface itself, so handlers receive the communication object
            // rather than the Device built from it.
            DeviceHasBeenDisconnected?.Invoke(this, new EventArgs());
        }
        /// <summary>
        /// Set only by the constructors and exposed read-only through SystemIndex.
        /// </summary>
        protected int _systemIndex;

        protected string _deviceSerialNumber;

        public int SystemIndex
        {
            get => _systemIndex;
        }

        /// <summary>
        /// Virtual, so a derived class can act when the rate changes.
        /// </summary>
        public virtual uint BaudRate {get;set;}

        public string comPort { get; protected set; }

        protected System.IO.Ports.Parity FirmwareParity { get; set; }
        /// <summary>
        /// Both timeouts start at 100 and are only held here for derived classes to apply to their
        /// port.
        /// </summary>
        protected int FirmwareReadTimeout { get; set; } = 100;
        protected int FirmwareWriteTimeout { get; set; } = 100;

        /// <summary>
        /// This function provides the basis for the actual communication interface that the child will use to
        /// communicate with its parent device type.
        /// </summary>

        protected DeviceCommunicationInterface(int systemIndex, int baudRate)
        {
            this._systemIndex = systemIndex;
            // This assignment goes through the virtual setter, so a derived override runs before
            // the derived constructor body has executed.
            this.BaudRate = (uint)baudRate;
        }
        
        /// <summary>
        /// This overload leaves BaudRate at 0 unless the derived class sets it later.
        /// </summary>
        protected DeviceCommunicationInterface(int systemIndex)
        {
            this._systemIndex = systemIndex;
        }
        
        public void Dispose()
        {
            // Disposing only closes the port, through the derived ClosePort.
            this.ClosePort();
        }

        /// <summary>
        /// Unlike RaiseCommandFailed, outside code can re-raise a failure here with its own sender.
        /// </summary>
        public void InvokeCommandFailedEvent(object sender, CommandFailedEventArgs e)
        {
            this.CommandFailed?.Invoke(sender, e);
        }

        public event CommandFailedEventHandler CommandFailed;
        protected void RaiseCommandFailed(CommandFailedEventArgs e)
        {
            this.CommandFailed?.Invoke(this, e);
        }

        /// <summary>
        /// Static, so one retry count is shared by every interface instance.
        /// </summary>
        public static int CommandCommunicationRetryAttempts { get; set; } = 3;

        public abstract List<int> GetAvailableBaudRates();
       
        public abstract string GetInstrumentSerialNumber();
        public abstract uint NormalDataRequest(int profileNumber);
        public abstract bool SlaveActivityInquiry();
        public abstract string GetComPort();
        public abstract string GetFirmwareVersion();
        public abstract string GetFirmwareYear();
        public abstract string GetFirmwareMonth();       
        public abstract string GetHardwareVersion();
        

        
        public abstract int GetProfileXSamplingRate(int profileNumber);
        public abstract void SetProfileXSamplingRate(int profileNumber, int adcConfiguration);
        public abstract void SetInstrumentSerialNumber(string serialNumber);
        public abstract void ClosePort();
        public abstract void OpenPort();
        public abstract bool PortIsOpen { get; set;}

        
        public abstract Device CreateDeviceType();
        public abstract Device CreateDeviceType(string modelNumber, string serialNumber);

        internal abstract int GetDeviceMaximumNumberOfChannels();

        internal abstract int GetDeviceMaximumNumberOfProfiles();

        internal abstract string GetDeviceModelNumber();

        internal abstract void SetCurrentProfileNumber(int profileNumber);

        /// <summary>
        /// Accepts every board unless a derived class overrides it.
        /// </summary>
        internal virtual bool IsCorrectBoardType()
        {
            return true;
        }

        internal abstract int GetDeviceChannelSelectedProfile(int channelNumber);

        internal abstract void SetDeviceChannelSelectedProfile(int channelNumber, int profileNumber);

        public abstract void SetProfileXSensorSerialNumber(int profileNumber, uint serialNumber);

        public abstract uint GetProfileXSensorSerialNumber(int profileNumber);

        public abstract int GetProfileXNumberOfDirections(int profile);

       
    }

    internal static class DeviceCommunicationInterfaceFactory
    {
        /// <summary>
        /// A single instance shared by all factory methods; its DeviceHandle carries the open
        /// connection from one call to the next.
        /// </summary>
        private static CALMERA.USB_DLL CalmeRa = new CALMERA.USB_DLL();

        /// <summary>
        /// Devices are probed one at a time in index order. A null result is still added, so the
        /// list length always equals the parsed count. int.Parse throws if the count string is not
        /// an integer.
        /// </summary>
        internal static async Task<List<Device>> CreateDevices()
        {
            List<Device> devices = new List<Device>();
            int numberOfConnectedDevices = 0;
            numberOfConnectedDevices = int.Parse(CalmeRa.Get_Device_Count());
            for (int i = 0; i < numberOfConnectedDevices; i++)
            {
                var dev = await DetermineDevice(i);
                devices.Add(dev);
            }
            return devices;
        }

        private static async Task<Device> DetermineDevice(int systemIndex)
        {
            Device dev = null;
            // Order matters: the newer firmware protocol is tried first, and the USB_DLL path runs
            // only when that produced no device.
            if (dev == null)
            {
                dev = await IsNewFirmwareVersionCompatible(systemIndex);
            }
            if (dev == null)
            {
                dev = IsCalmeRaCompatible(systemIndex);
            }
            return dev;
        }
        

        private static async Task<Device> IsNewFirmwareVersionCompatible(int systemIndex)
        {
            // Rates are tried from fastest to slowest.
            var baudRates = new List<int>() { 1000000, 115200, 9600 };
            Device dev = null;
            List<Task> tasks = new List<Task>();
            // The probe runs on the thread pool, so the caller is not blocked. Every rate is tried
            // even after a match, and a later match replaces dev.
            await Task.Run(() => 
            {
                foreach (int baudRate in baudRates)
                {
                    var firmwareInterface = new FirmwareVersion2CommunicationInterface(systemIndex, baudRate);
                    
                    // One-shot timer of 1000: the empty loop spins until the port reports open or
                    // the timer elapses and clears Enabled. The inquiry runs either way.
                    System.Timers.Timer t = new System.Timers.Timer(1000);
                    t.AutoReset = false;
                    t.Start();
                    while(!firmwareInterface.PortIsOpen && t.Enabled)
                    {}
                    if (firmwareInterface.SlaveActivityInquiry())
                    {
                        dev = firmwareInterface.CreateDeviceType();
                    }
                    firmwareInterface.ClosePort();
                }
                return;
            });
            return dev;
        }

        private static Device IsCalmeRaCompatible(int systemIndex)
        {
            int slavePassCount = 0;
            Device dev = null;
            string serialNumber = CalmeRa.Get_Device_Serial_Number(systemIndex.ToString());
            CalmeRa.Open_Device_Connection(serialNumber);
            // Fifteen inquiries are sent, and more than 10 answers other than "Error" are needed,
            // i.e. at least 11 of 15, before the board type is queried.
            for (int i = 0; i < 15; i++)
            {
                if (CalmeRa.Slave_Activity_Inquiry(CalmeRa.DeviceHandle) != "Error")
                {
                    slavePassCount++;
                }
            }

            if (slavePassCount > 10)
            {
                dev = DetermineCALMERACommunicationInterfaceForBoardType(systemIndex);
            }
            // Closes the handle opened above. DetermineCALMERACommunicationInterfaceForBoardType
            // closes the same handle before building its interface.
            CalmeRa.Close_Device_Connection(CalmeRa.DeviceHandle);
            return dev;
        }

        /// <summary>
        /// Returns fresh Gen0 USB and firmware-version-2 interfaces, both at 9600.
        /// </summary>
        internal static List<DeviceCommunicationInterface> GenerateAllDeviceCommunicationInterfaceDerivatives(int systemIndex)
        {
           return GenerateAllDeviceCommunicationInterfaces(systemIndex);
        }

        enum CompatibleLibraryType
        {
            CALMERA,
            PICFirmwareVersion,
            NotCompatible
        }

        private static List<DeviceCommunicationInterface> GenerateAllDeviceCommunicationInterfaces(int systemIndex)
        {
            Gen0USBDeviceCommunicationInterface gen0 = new Gen0USBDeviceCommunicationInterface(systemIndex, 9600);
            FirmwareVersion2CommunicationInterface gen2 = new FirmwareVersion2CommunicationInterface(systemIndex, 9600);
            return new List<DeviceCommunicationInterface>() { gen0, gen2 };
        }
        /// <summary>
        /// Board types "5" and "10" map to the IHH interface; "7", "12" and any other value map to
        /// the USB interface. The rate is fixed at 9600. The shared handle is closed before the
        /// interface is created and used.
        /// </summary>
        private static Device DetermineCALMERACommunicationInterfaceForBoardType(int systemIndex)
        {
            // Called while IsCalmeRaCompatible still holds the handle open, so the lookup reuses
            // it instead of reopening.
            string boardType = DetermineFUTEKUSBBoardType(systemIndex);
            int baudRate = 9600;
            CalmeRa.Close_Device_Connection(CalmeRa.DeviceHandle);
            DeviceCommunicationInterface dci = null;
            switch (boardType)
            {
                case "5":
                    dci = new Gen0IHHDeviceCommunicationInterface(systemIndex, baudRate);
                    break;
                case "7":
                    dci = new Gen0USBDeviceCommunicationInterface(systemIndex, baudRate);
                    break;
                case "10":
                    dci = new Gen0IHHDeviceCommunicationInterface(systemIndex, baudRate);
                    break;
                case "12":
                    dci = new Gen0USBDeviceCommunicationInterface(systemIndex, baudRate);
                    break;
                default:
                    dci = new Gen0USBDeviceCommunicationInterface(systemIndex, baudRate);
                    break;
            }
            return dci.CreateDeviceType();
        }

        /// <summary>
        /// Opens a connection only when none is held, and closes only what it opened itself.
        /// Convert.ToInt32 throws on a non-numeric reply and returns 0 for null.
        /// </summary>
        private static int DetermineFUTEKUSBBaudRate(int systemIndex)
        {
            bool openNeeded = false;
            if (CalmeRa.DeviceHandle == IntPtr.Zero)
            {
                openNeeded = true;
                string serialNumber = CalmeRa.Get_Device_Serial_Number(systemIndex.ToString());
                CalmeRa.Open_Device_Connection(serialNumber);
            }
            string BAUDRate = CalmeRa.Get_Baud_Rate(CalmeRa.DeviceHandle, 0x00);
            if (openNeeded)
            {
                CalmeRa.Close_Device_Connection(CalmeRa.DeviceHandle);
            }
            return Convert.ToInt32(BAUDRate);
        }

        /// <summary>
        /// Same open-if-needed pattern as the baud-rate lookup; the raw board type string is
        /// returned unparsed.
        /// </summary>
        private static string DetermineFUTEKUSBBoardType(int systemIndex)
        {
            bool openNeeded = false;
            if (CalmeRa.DeviceHandle == IntPtr.Zero)
            {
                openNeeded = true;
                string serialNumber = CalmeRa.Get_Device_Serial_Number(systemIndex.ToString());
                CalmeRa.Open_Device_Connection(serialNumber);
            }
            string boardType = CalmeRa.Get_Type_of_Board(CalmeRa.DeviceHandle);
            if (openNeeded)
            {
                CalmeRa.Close_Device_Connection(CalmeRa.DeviceHandle);
            }
            return boardType;
        }
    }
}
