/*
 * Discovers attached devices. It enumerates FTDI devices, probes each index with a
 * FirmwareVersion2CommunicationInterface across its available baud rates, and builds a DeviceEntry
 * from the first rate that answers an activity inquiry. DetecDevicesSync probes indexes one after
 * another on the caller's thread, while DetectDevicesAsync probes them in parallel on the thread
 * pool. Both compare the new serial numbers with _currentDevices. Only when the set differs do
 * they replace the list and raise DeviceEntryDiscovered for every entry, marshalled to subscribers
 * that implement ISynchronizeInvoke. A detection call made while _detectionIsRunning is set
 * returns without probing.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using System.Threading;
using ALDEVIA.Devices;
using ALDEVIA.DeviceCommunication;
using FTD2XX_NET;


namespace ALDEVIA.DeviceDiscovery
{
    /// <summary>
    /// Class that runs in seperate thread and detects changes to device state
    /// maintains list of all currently connected devices
    /// threaded class that raises events when changes to device state occur.
    /// hotplugging support.
    /// </summary>
    class DeviceDetector
    {
        /// <summary>
        /// Handlers receive only the arguments, with no sender.
        /// </summary>
        public delegate void DeviceStateChangedEventHandler(DeviceStateChangedEventArgs e);
        public event DeviceStateChangedEventHandler DeviceStateChanged;
        /// <summary>
        /// Raised once for every current entry after a change is detected, not only for new ones.
        /// </summary>
        public event EventHandler<DeviceEntry> DeviceEntryDiscovered;

        /// <summary>
        /// Carries the raw FTDI device count, reported before any probing starts.
        /// </summary>
        public event EventHandler<ALDEVIA.Devices.DeviceCountDetectedEventArgs> DeviceDetectionStateUpdate;

        

        internal DeviceDetector()
        {
            
        }
        private bool _detectionIsRunning = false;
        /// <summary>
        /// Drives only ThreadedDetectorLoop; the detection passes check _detectionIsRunning
        /// instead.
        /// </summary>
        private bool _detectorThreadIsRunning = false;
        public bool detectionIsRunning
        {
            get => _detectionIsRunning;
        }
        /// <summary>
        /// This function blocks the thread that calls it. Can be called from the thread that is calling it. and will not be in a seperate/ other thread, like when
        /// Task.Run(()=> { }) is called.
        /// </summary>
        internal void DetecDevicesSync()
        {
            IList<DeviceEntry> latest = null;
            if (!_detectionIsRunning)
            {
                this._detectionIsRunning = true;
                latest = getCurrentDeviceStateSyncWithFTDI();
                // Only serial numbers that were added or removed count as a change. When nothing
                // changed, the list is kept and no event fires.
                if (this.CheckForDeviceStateChanged(latest))
                {
                    this._currentDevices = latest.ToList();
                    // Iterates a copy, and DeviceEntryDiscovered needs at least one subscriber,
                    // because the raise helper calls GetInvocationList on it directly.
                    foreach (var item in this._currentDevices.ToList())
                    {
                        RaiseEventOnMainThread(item);
                    }
                    
                }
                _detectionIsRunning = false;
            }
        }
        /// <summary>
        /// fire and forget means this function will run in a seperate thread.
        /// </summary>
        /// <returns></returns>
        public async Task DetectDevicesAsync()
        {
            if (!_detectionIsRunning)
            {
                this._detectionIsRunning = true;
                // Probing runs on the thread pool; the rest of the method resumes on the captured
                // context.
                List<DeviceEntry> latest = await Task.Run(() => getCurrentDeviceStateAsyncWithFTDI());
                if (this.CheckForDeviceStateChanged(latest))
                {
                    this._currentDevices = latest;
                    foreach (var item in this._currentDevices.ToList())
                    {
                        this.RaiseEventOnMainThread(item);
                    } 
                }
                _detectionIsRunning = false;
            }
        }

        /// <summary>
        /// Compare 2 lists of devices to see if devices have been added or removed. If so returns true
        /// </summary>
        /// <param name="latest"></param>
        /// <returns></returns>
        private bool CheckForDeviceStateChanged(IList<DeviceEntry> latest)
        {
            // Set difference in both directions. Example: current {A,B}, latest {B,C}: C is not in
            // current, so the result is true. The same serials in a different order give false,
            // and duplicate serials collapse.
            List<string> current = _currentDevices.Select(x => x.serialNumber).ToList();
            List<string> latestNameList = latest.Select(x => x.serialNumber).ToList();
            var additions = current.Except(latestNameList); ;
            return latestNameList.Except(current).Any() || additions.Any();
        }

        /// <summary>
        /// Pairs FTDI serials with the latestDevices entries left by the last synchronous probe, by
        /// position, which assumes both lists share an order. With fewer entries than FTDI devices
        /// it returns placeholders instead, e.g. 2 devices and 1 entry give keys oldModel0 and
        /// oldModel1. With no devices the map is empty.
        /// </summary>
        internal Dictionary<string, string> CheckForDevicesFTDI()
        {
            FTDI myFtdiDevice = new FTDI();
            uint numberOfDevices = 0;

            this.latestStatus = myFtdiDevice.GetNumberOfDevices(ref numberOfDevices);
            Dictionary<string, string> serialMap = new Dictionary<string, string>();
            if (numberOfDevices == 0) return serialMap;
            FTDI.FT_DEVICE_INFO_NODE[] ftdiDeviceList = new FTDI.FT_DEVICE_INFO_NODE[numberOfDevices];
            this.latestStatus = myFtdiDevice.GetDeviceList(ftdiDeviceList);
            if (latestDevices.Count < numberOfDevices)
            {
                for (int i = 0; i < numberOfDevices; i++)
                {
                    serialMap["oldModel" + i] = "oldModel" + i;
                }
                return serialMap;
            }
            for (int i = 0; i < latestDevices.Count; i++)
            {
                var serialFromFTDI = ftdiDeviceList[i].SerialNumber;
                var serialFromDeviceEntry = this.latestDevices[i].serialNumber;
                serialMap[serialFromFTDI] = serialFromDeviceEntry;
            }
            return serialMap;
        }

        /// <summary>
        /// Has no backing store, so the FT_STATUS values assigned to it are never inspected.
        /// </summary>
        private FTDI.FT_STATUS latestStatus { set { } }

        /// <summary>
        /// Replaces the latestDevices field on each call; CheckForDevicesFTDI later reads that
        /// field.
        /// </summary>
        private IList<DeviceEntry> getCurrentDeviceStateSyncWithFTDI()
        {
            this.latestDevices = new List<DeviceEntry>();
            FTDI myFtdiDevice = new FTDI();
            uint numberOfDevices = 0;
            this.latestStatus = myFtdiDevice.GetNumberOfDevices(ref numberOfDevices);

            // Raised on the calling thread before any index is probed.
            this.DeviceDetectionStateUpdate?.Invoke(this, new DeviceCountDetectedEventArgs() { Count = Convert.ToInt32(numberOfDevices) });
            
            for (int i = 0; i < numberOfDevices; i++)
            {
                int index = i;
                bool deviceFound = false;
                // Created at baud 0; the real rate is set for each attempt from
                // GetAvailableBaudRates.
                var communicationInterfaces = new List<DeviceCommunicationInterface>() { new FirmwareVersion2CommunicationInterface(index, 0) };
                
                foreach (var communicationInterface in communicationInterfaces)
                {
                    if (deviceFound) break;
                    var possibleBaudRates = communicationInterface.GetAvailableBaudRates();
                    foreach (var baudRate in possibleBaudRates)
                    {
                        try
                        {
                            communicationInterface.BaudRate = (uint)baudRate;
                            communicationInterface.OpenPort();
                            
                            // Waits up to 60 × 50 ms, about 3 s, for the port to report open, then
                            // continues whether or not it did.
                            int openTimeOut = 0;
                            while (!communicationInterface.PortIsOpen && openTimeOut < 60)
                            {
                                Thread.Sleep(50);
                                openTimeOut++;
                            }
                            // Only at the 1000000 rate is SetSystemPowerSaveState(0x00) sent
                            // before the inquiry.
                            if(baudRate == 1000000)
                            {
                                (communicationInterface as FirmwareVersion2CommunicationInterface).SetSystemPowerSaveState(0x00);
                            }
                            // At most two inquiries per rate, reopening the port before each and
                            // closing it after a failed one.
                            int retries = 0;
                            do
                            {
                                communicationInterface.OpenPort();
                            
                                if (communicationInterface.SlaveActivityInquiry())
                                {
                                    var newDeviceEntry = getDeviceEntry(index:index, baudRate, dci:communicationInterface);
                                    // The two listed model numbers are kept only when the
                                    // interface is a Gen0IHHDeviceCommunicationInterface; every
                                    // other model is kept directly. If one of those two models
                                    // answers through another interface type, the break still ends
                                    // the retries, but deviceFound stays false, so the next rate
                                    // is tried.
                                    if( (newDeviceEntry.modelNumber == "IPM650" || newDeviceEntry.modelNumber == "IHH500")
                                       && (communicationInterface as Gen0IHHDeviceCommunicationInterface!=null) )
                                        {
                                            latestDevices.Add(newDeviceEntry);
                                            deviceFound = true;
                                            communicationInterface.ClosePort();
                                            break;
                                        }
                                    if (!(newDeviceEntry.modelNumber == "IPM650" || newDeviceEntry.modelNumber == "IHH500"))
                                    {
                                       latestDevices.Add(newDeviceEntry);
                                       deviceFound = true;
                                       
                                    }
                                    communicationInterface.ClosePort();
                                    break;
                                }
                                retries++;
                                communicationInterface.ClosePort();
                            } while (retries < 2);
                            // A found device ends the baud-rate loop for this index.
                            if (deviceFound) break;
                            communicationInterface.ClosePort();
                        }
                        catch (Exception e)
                        {
                            // After an exception, waits up to 60 × 100 ms, about 6 s, for the port
                            // to report closed, then moves to the next rate.
                            communicationInterface.ClosePort();
                            int portCloseAttempts = 0;
                            while (communicationInterface.PortIsOpen && portCloseAttempts < 60)
                            {
                                Thread.Sleep(100);
                                portCloseAttempts++;
                            }
                        }
                    }
                }
                
            }
            return latestDevices;
        }
        

        /// <summary>
        /// Builds a local list rather than using the field, with one task per index running
        /// concurrently. Every add is done under a lock on that list.
        /// </summary>
        private async Task<List<DeviceEntry>> getCurrentDeviceStateAsyncWithFTDI()
        {
            
            
            FTDI myFtdiDevice = new FTDI();
            uint numberOfDevices = 0;
            latestStatus = myFtdiDevice.GetNumberOfDevices(ref numberOfDevices);

            // Raised on a thread-pool thread, because this method is started through Task.Run.
            this.DeviceDetectionStateUpdate?.Invoke(this, new DeviceCountDetectedEventArgs() { Count = Convert.ToInt32(numberOfDevices) });

            List<DeviceEntry> latestDevices = new List<DeviceEntry>();
            
            List<Task> tasks = new List<Task>();
            for (int i = 0; i < numberOfDevices; i++)
            {
                int index = i;
                // index is copied per iteration, so each task probes its own device.
                tasks.Add(Task.Run(async () =>
                {
                    bool deviceFound = false;
                    var communicationInterfaces = new List<DeviceCommunicationInterface>() { new FirmwareVersion2CommunicationInterface(index, 0) };
                    foreach (var communicationInterface in communicationInterfaces)
                    {

                        if (deviceFound) break;
                        var possibleBaudRates = communicationInterface.GetAvailableBaudRates();
                        
                        foreach (var baudRate in possibleBaudRates)
                        {
                            try
                            {
                                
                                communicationInterface.BaudRate = (uint)baudRate;
                                communicationInterface.OpenPort();

                                int openTimeOut = 0;
                                // Counts to 100 without sleeping, so the wait is effectively
                                // immediate.
                                while (!communicationInterface.PortIsOpen && openTimeOut < 100)
                                {
                                    openTimeOut++;
                                }
                                
                                // A single inquiry per rate, with no retry loop and no power-save
                                // step, unlike the synchronous path.
                                if (communicationInterface.SlaveActivityInquiry())
                                {
                                    var newDeviceEntry = getDeviceEntry(index:index, baudRate, dci:communicationInterface);
                                    if ((newDeviceEntry.modelNumber == "IPM650" || newDeviceEntry.modelNumber == "IHH500")
                                       && (communicationInterface as Gen0IHHDeviceCommunicationInterface != null))
                                    {
                                        lock (latestDevices) latestDevices.Add(newDeviceEntry);
                                        deviceFound = true;
                                        communicationInterface.ClosePort();
                                        break;
                                    }
                                    if(!(newDeviceEntry.modelNumber == "IPM650" || newDeviceEntry.modelNumber == "IHH500") )
                                    {
                                        lock (latestDevices) latestDevices.Add(newDeviceEntry);
                                        deviceFound = true;
                                    }
                                    communicationInterface.ClosePort();
                                    break;
                                }
                                if (deviceFound) break;
                                communicationInterface.ClosePort();
                            }
                            catch (Exception e)
                            {
                                // When an index already had an entry, that entry is carried into
                                // the new list, so a probe exception does not read as a removal in
                                // CheckForDeviceStateChanged.
                                if (this._currentDevices.Where(x => x.index == index).Count() > 0)
                                {
                                    var currentDevice = this._currentDevices.First(x => x.index == index);
                                    lock (latestDevices) latestDevices.Add(currentDevice);
                                }
                                communicationInterface.ClosePort();
                            }
                        }
                    }
                }));
            }

            
            // Each task body catches its own exceptions, so this completes once every index has
            // been tried.
            await Task.WhenAll(tasks);
            return latestDevices;
            
        }

        
        /// <summary>
        /// Matches on both model and serial, and replaces the list with a copy rather than editing
        /// it, leaving existing enumerations of the old list untouched.
        /// </summary>
        internal void RemoveDeviceEntry(string modelNumber, string instrumentSerialNumber)
        {
            DeviceEntry toRemove = this.currentDevices.FirstOrDefault(x => x.modelNumber == modelNumber && x.serialNumber == instrumentSerialNumber);
            if(toRemove != null)
            {
                var deviceEntries = currentDevices.ToList();
                deviceEntries.Remove(toRemove);
                this._currentDevices = deviceEntries;
            }
        }
        
        /// <summary>
        /// Clears in place. The next pass then reports every attached device as added: after
        /// clearing, latest {A} differs from the empty list, so events fire.
        /// </summary>
        internal void RemoveAllEntries()
        {
            _currentDevices.Clear();
        }
        private List<DeviceEntry> _currentDevices = new List<DeviceEntry>();

        /// <summary>
        /// Adds the entry only when no current entry has the same model and serial, and returns
        /// whether it was added.
        /// </summary>
        private bool CheckThatDeviceIsNew(DeviceEntry dev)
        {
            
            if (this._currentDevices.FirstOrDefault<DeviceEntry>(x => x.modelNumber == dev.modelNumber && x.serialNumber == dev.serialNumber) == null)
            {
                this._currentDevices.Add(dev);
                return true;
            }
            return false;
        }

        private IList<DeviceEntry> latestDevices = new List<DeviceEntry>();

        /// <summary>
        /// Exposes the live list rather than a copy.
        /// </summary>
        public IEnumerable<DeviceEntry> currentDevices
        {
            get => _currentDevices;
        }

        /// <summary>
        /// Serial, model and COM port are read through dci while its port is open, and then the
        /// port is closed. The entry keeps dci for later use.
        /// </summary>
        private DeviceEntry getDeviceEntry(int index, int baudRate, DeviceCommunicationInterface dci)
        {
            DeviceEntry entry = new DeviceEntry();
            entry.index = index;
            entry.serialNumber = dci.GetInstrumentSerialNumber();
            entry.modelNumber =  dci.GetDeviceModelNumber();
            entry.baudRate = baudRate;
            entry.comPortName =  dci.GetComPort();
            entry.DCI = dci;
            dci.ClosePort();
            return entry;
        }

        /// <summary>
        /// Marker entry: "Null" serial and model, baud -1 and an empty port name.
        /// </summary>
        private DeviceEntry getNullDeviceEntry(int systemIndex, DeviceCommunicationInterface dci)
        {
            DeviceEntry entry = new DeviceEntry();
            entry.index = systemIndex;
            entry.serialNumber = "Null";
            entry.modelNumber = "Null";
            entry.baudRate = -1;
            entry.comPortName = "";
            entry.DCI = dci;
            dci.ClosePort();
            return entry;
        }

        /// <summary>
        /// Clearing _detectionIsRunning lets the next detection call start even while an earlier
        /// pass is still probing.
        /// </summary>
        public void StopDetection()
        {
            this._detectorThreadIsRunning = false;
            this._detectionIsRunning = false;
        }

        public void StartDetectorOnSeperateThread()
        {
             Thread detectionThread = new Thread(ThreadedDetectorLoop);
            detectionThread.Start();
        }

        /// <summary>
        /// The loop body only sleeps, checking the flag every 2000 ms, so the thread ends about 2 s
        /// at most after StopDetection.
        /// </summary>
        private void ThreadedDetectorLoop()
        {
            this._detectorThreadIsRunning = true;
            while (this._detectorThreadIsRunning)
            {
                Thread.Sleep(2000);
            }
        }

        //*Rev15* NOT CURRENTLY USED
        private void raiseStateChangedEvent(IEnumerable<DeviceEntry> devicesFound)
        {
            // Raised synchronously on the calling thread with the enumerable as given.
            this.DeviceStateChanged?.Invoke(new DeviceStateChangedEventArgs(devicesFound));
        }

        /// <summary>
        /// This is to support async event handling on the main thread, this function will send the appropriate events to the original
        /// thread. This support would have been easier to implement in Rev16., by using TaskScheduler.GetSynchronizationContext()
        /// </summary>
        /// <param name="deviceStateChangedEventArgs"></param>
        private void RaiseEventOnMainThread(DeviceStateChangedEventArgs deviceStateChangedEventArgs)
        {
            // Subscribers whose target implements ISynchronizeInvoke get a queued BeginInvoke that
            // is not awaited; all others run synchronously through DynamicInvoke, which wraps
            // their exceptions in TargetInvocationException. DeviceStateChanged must have at least
            // one subscriber.
            foreach (var subscriber in DeviceStateChanged.GetInvocationList())
            {
                var synchronizer = subscriber.Target as System.ComponentModel.ISynchronizeInvoke;

                if (synchronizer == null)
                {
                    subscriber.DynamicInvoke(deviceStateChangedEventArgs);
                }
                else
                {
                    synchronizer.BeginInvoke(subscriber, new object[] { deviceStateChangedEventArgs });
                }
            }
        }

        /// <summary>
        /// Raises DeviceEntryDiscovered for the given entry, on the subscriber's own thread where the subscriber supports it.
        /// </summary>
        /// <param name="entry"></param>
        private void RaiseEventOnMainThread(DeviceEntry entry)
        {
            // Same dispatch as the overload above, passing this and the entry as the two handler
            // arguments.
            foreach (var subscriber in DeviceEntryDiscovered.GetInvocationList())
            {
                var synchronizer = subscriber.Target as System.ComponentModel.ISynchronizeInvoke;

                if (synchronizer == null)
                {
                    subscriber.DynamicInvoke(this, entry);
                }
                else
                {
                    synchronizer.BeginInvoke(subscriber, new object[] { this, entry });
                }
            }
        }
    }

    internal class DeviceStateChangedEventArgs : EventArgs
    {
        /// <summary>
        /// Holds the caller's enumerable reference as given.
        /// </summary>
        private IEnumerable<DeviceEntry> devices;
        internal DeviceStateChangedEventArgs(IEnumerable<DeviceEntry> entries)
        {
            this.devices = entries;
        }
        public IEnumerable<DeviceEntry> allDevices
        {
            get => devices;
        }
    }

    internal class DeviceEntry
    {
        public string comPortName { get; set; }
        public string serialNumber { get; set; }
        public int baudRate{ get; set; }
        public int index { get; set; }
        public bool isToolDevice { get; set; }
        public string modelNumber { get; set; }
        /// <summary>
        /// Only internal code can set DCI; getDeviceEntry stores the interface that answered the
        /// probe.
        /// </summary>
        public ALDEVIA.DeviceCommunication.DeviceCommunicationInterface DCI { get; internal set; }
        public DeviceEntry()
        {
        }
    }
}
