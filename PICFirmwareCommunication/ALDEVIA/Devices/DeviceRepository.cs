/*
 * Keeps the set of connected devices and passes detector events on to subscribers. A
 * DeviceDetector raises DeviceEntryDiscovered. The handler builds a Device through the entry's
 * communication interface, subscribes to its disconnect event, stores it and raises
 * DeviceDiscovered. Disconnecting closes the port, unsubscribes, drops the device from the set and
 * removes the matching detector entry by model and serial number. Virtual devices from
 * MakeVirtualDevice are stored at once, but their DeviceDiscovered announcement waits for the next
 * DetectDevicesAsync call.
 */
using ALDEVIA.DeviceCommunication;
using ALDEVIA.DeviceDiscovery;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Threading.Tasks;

namespace ALDEVIA.Devices
{
	public class DeviceRepository
	{
		/// <summary>
		/// Uniqueness comes from AddDeviceEntry, which rejects a device whose SystemIndex is
		/// already stored, not from the set alone.
		/// </summary>
		private readonly HashSet<Device> _devices = new HashSet<Device>();
		/// <summary>
		/// Virtual devices whose DeviceDiscovered event is deferred; DetectDevicesAsync announces
		/// them once and then empties this set.
		/// </summary>
		private readonly HashSet<Device> _mockedDevicesAdded = new HashSet<Device>();
		public event EventHandler<DeviceCountDetectedEventArgs> DeviceCountDetected;
		private DeviceDetector detector = new DeviceDetector();
		/// <summary>
		/// The repository owns the detector, so both subscriptions last as long as this instance.
		/// </summary>
		public DeviceRepository()
		{
			detector.DeviceEntryDiscovered += Detector_DeviceEntryDiscovered;
			detector.DeviceDetectionStateUpdate += Detector_DeviceDetectionStateUpdate;
		}

		private void Detector_DeviceDetectionStateUpdate(object sender, DeviceCountDetectedEventArgs e)
		{
			DeviceCountDetected?.Invoke(this, e);
		}

		private void Detector_DeviceEntryDiscovered(object sender, DeviceEntry e)
		{
			var dev = e.DCI.CreateDeviceType(e.modelNumber, e.serialNumber);
			// A null result means no device type could be built for the entry, so nothing is
			// stored or announced.
			if (dev is null)
				return;
			// The disconnect handler is attached and DeviceDiscovered is raised even when
			// AddDeviceEntry declines to store the device.
			dev.DeviceHasBeenDisconnected += Dev_DeviceHasBeenDisconnected;
			AddDeviceEntry(dev);
			DeviceDiscovered?.Invoke(this, dev);
		}

		private void Dev_DeviceHasBeenDisconnected(object sender, EventArgs e)
		{
			// The sender is cast without a check, and DisconnectDevice dereferences it at once.
			DisconnectDevice(sender as Device);
		}

		/// <summary>
		/// Order: close the port, stop listening, forget the device, then remove the detector's
		/// entry keyed by model and serial.
		/// </summary>
		private void DisconnectDevice(Device device)
		{
			device.CloseDevicePort();
			device.DeviceHasBeenDisconnected -= Dev_DeviceHasBeenDisconnected;
			_devices.Remove(device);
			detector.RemoveDeviceEntry(device.GetModelNumber(), device.GetInstrumentSerialNumber());
		}

		/// <summary>
		/// The finally block unsubscribes even if CloseDevicePort throws, but the exception still
		/// ends the loop before Clear and RemoveAllEntries run. Clearing after the loop avoids
		/// changing the set while it is enumerated.
		/// </summary>
		public void DisconnectAllDevices()
		{
			foreach (Device device in _devices)
			{
				try
				{
					device.CloseDevicePort();
				}
				finally
				{
					device.DeviceHasBeenDisconnected -= Dev_DeviceHasBeenDisconnected;
				}
			}
			_devices.Clear();
			detector.RemoveAllEntries();
		}

		/// <summary>
		/// Every device matching both model and serial has its port closed, but only the last match
		/// is unsubscribed and removed. With no match, d stays null, Remove(null) does nothing, and
		/// the detector entry is still removed.
		/// </summary>
		public void DisconnectDevice(string modelNumber, string instrumentSerialNumber)
		{
			Device d = null;
			foreach (Device device in _devices)
			{
				if (device.GetInstrumentSerialNumber() == instrumentSerialNumber && device.GetModelNumber() == modelNumber)
				{
					device.CloseDevicePort();
					d = device;
				}

			}
			if (d != null)
			{
				d.DeviceHasBeenDisconnected -= Dev_DeviceHasBeenDisconnected;
			}
			_devices.Remove(d);
			detector.RemoveDeviceEntry(modelNumber, instrumentSerialNumber);
		}

		internal List<Device> GetDevicesByModel(string modelNumber)
		{
			return _devices.Where(x => x.GetModelNumber() == modelNumber).ToList();
		}

		/// <summary>
		/// GetInvocationList needs at least one DeviceDiscovered subscriber. Handlers on
		/// ISynchronizeInvoke targets are queued with BeginInvoke, so they may run after this
		/// method returns.
		/// </summary>
		void RaiseEventOnMainThread(Device dev)
		{
			foreach (Delegate d in DeviceDiscovered.GetInvocationList())
			{
				var synchronizer = d.Target as ISynchronizeInvoke;
				// d.Target is the object we will invoke on
				if (synchronizer == null)
				{ // If the target is not a form or in general does not derive from ISynchronizeInvoke..
					d.DynamicInvoke(new object[] { this, dev });
					// ..we simply invoke the target without synchronization magic
				}
				else
				{
					// If the target does implement ISynchronizeInvoke, we use it: 
					synchronizer.BeginInvoke(d, new object[] { this, dev });
					
				}
			}
		}


		public event EventHandler<Device> DeviceDiscovered;


		


		/// <summary>
		/// The model string selects the mock interface. For every model except USB220, the serial
		/// goes through UInt32.Parse, so a non-numeric serial throws FormatException. An unlisted
		/// model leaves deviceToAdd null and adds nothing.
		/// </summary>
		internal void MakeVirtualDevice(string deviceModelType, string serialNumber)
		{
			DeviceCommunicationInterface deviceToAdd = null;
			switch(deviceModelType)
			{
				case ("USB220"):
					deviceToAdd = new MockGen0USBDeviceCommunicationInterface(DeviceCount);
					((MockGen0USBDeviceCommunicationInterface)deviceToAdd).DeviceSerialNumber = serialNumber;
					((MockGen0USBDeviceCommunicationInterface)deviceToAdd).ModelNumber = deviceModelType;
					break;
				case ("QIA123"):
				deviceToAdd = new MockFirmwareVersion2CommunicationInterface(DeviceCount, 1000000);
				((MockFirmwareVersion2CommunicationInterface)deviceToAdd).InstrumentSerialNumber = UInt32.Parse(serialNumber);
				((MockFirmwareVersion2CommunicationInterface)deviceToAdd).ModelNumber = deviceModelType;
				break;
				case ("QIA124"):
				deviceToAdd = new MockFirmwareVersion2CommunicationInterface(DeviceCount, 1000000);
				((MockFirmwareVersion2CommunicationInterface)deviceToAdd).InstrumentSerialNumber = UInt32.Parse(serialNumber);
				((MockFirmwareVersion2CommunicationInterface)deviceToAdd).ModelNumber = deviceModelType;
				break;
				case ("QIA125"):
				deviceToAdd = new MockFirmwareVersion2CommunicationInterface(DeviceCount, 1000000);
				((MockFirmwareVersion2CommunicationInterface)deviceToAdd).InstrumentSerialNumber = UInt32.Parse(serialNumber);
				((MockFirmwareVersion2CommunicationInterface)deviceToAdd).ModelNumber = deviceModelType;
				((MockFirmwareVersion2CommunicationInterface)deviceToAdd).MaximumNumberOfChannels = 3;
				((MockFirmwareVersion2CommunicationInterface)deviceToAdd).MaximumNumberOfProfiles = 3;
					break;
				case ("QIA128"):
				deviceToAdd = new MockFirmwareVersion2CommunicationInterface(DeviceCount, 1000000);
				((MockFirmwareVersion2CommunicationInterface)deviceToAdd).InstrumentSerialNumber = UInt32.Parse(serialNumber);
				((MockFirmwareVersion2CommunicationInterface)deviceToAdd).ModelNumber = deviceModelType;
				break;
				case ("QIA131"):
				deviceToAdd = new MockFirmwareVersion2CommunicationInterface(DeviceCount, 1000000);
				((MockFirmwareVersion2CommunicationInterface)deviceToAdd).InstrumentSerialNumber = UInt32.Parse(serialNumber);
				((MockFirmwareVersion2CommunicationInterface)deviceToAdd).ModelNumber = deviceModelType;
				((MockFirmwareVersion2CommunicationInterface)deviceToAdd).MaximumNumberOfChannels = 9;
				((MockFirmwareVersion2CommunicationInterface)deviceToAdd).MaximumNumberOfProfiles = 6;
				break;
				case ("QIA132"):
				deviceToAdd = new MockFirmwareVersion2CommunicationInterface(DeviceCount, 1000000);
				((MockFirmwareVersion2CommunicationInterface)deviceToAdd).InstrumentSerialNumber = UInt32.Parse(serialNumber);
				((MockFirmwareVersion2CommunicationInterface)deviceToAdd).ModelNumber = deviceModelType;
				break;
				case ("QTA144"):
				deviceToAdd = new MockFirmwareVersion2CommunicationInterface(DeviceCount, 1000000);
				((MockFirmwareVersion2CommunicationInterface)deviceToAdd).InstrumentSerialNumber = UInt32.Parse(serialNumber);
				((MockFirmwareVersion2CommunicationInterface)deviceToAdd).ModelNumber = deviceModelType;
				break;
				case ("IDC250"):
				deviceToAdd = new MockFirmwareVersion2CommunicationInterface(DeviceCount, 1000000);
				((MockFirmwareVersion2CommunicationInterface)deviceToAdd).InstrumentSerialNumber = UInt32.Parse(serialNumber);
				((MockFirmwareVersion2CommunicationInterface)deviceToAdd).ModelNumber = deviceModelType;
				((MockFirmwareVersion2CommunicationInterface)deviceToAdd).MaximumNumberOfChannels = 5;
				((MockFirmwareVersion2CommunicationInterface)deviceToAdd).MaximumNumberOfProfiles = 16;
				break;
				case ("USB225"):
				deviceToAdd = new MockFirmwareVersion2CommunicationInterface(DeviceCount, 1000000);
				((MockFirmwareVersion2CommunicationInterface)deviceToAdd).InstrumentSerialNumber = UInt32.Parse(serialNumber);
				((MockFirmwareVersion2CommunicationInterface)deviceToAdd).ModelNumber = "USB225";
				((MockFirmwareVersion2CommunicationInterface)deviceToAdd).MaximumNumberOfChannels = 5;
				((MockFirmwareVersion2CommunicationInterface)deviceToAdd).MaximumNumberOfProfiles = 16;
				break;
				case ("IAA105"): 
				deviceToAdd = new MockFirmwareVersion2CommunicationInterface(DeviceCount, 1000000);
				((MockFirmwareVersion2CommunicationInterface)deviceToAdd).InstrumentSerialNumber = UInt32.Parse(serialNumber);
				((MockFirmwareVersion2CommunicationInterface)deviceToAdd).ModelNumber = deviceModelType;
				((MockFirmwareVersion2CommunicationInterface)deviceToAdd).MaximumNumberOfChannels = 1;
				((MockFirmwareVersion2CommunicationInterface)deviceToAdd).MaximumNumberOfProfiles = 16;
				break;
			}
			// The virtual device is stored now and queued for announcement. No disconnect handler
			// is attached, unlike detected devices.
			if(deviceToAdd != null)
			{
				var device = deviceToAdd.CreateDeviceType();
				AddDeviceEntry(device);
				_mockedDevicesAdded.Add(device);
			}
		}

		public int DeviceCount
		{
			get
			{
				return Devices.Count();
			}
		}
		/// <summary>
		/// Returns the live set rather than a copy, so it reflects later additions and removals.
		/// </summary>
		public IEnumerable<Device> Devices
		{
			get
			{
				return this._devices;
			}
		}

		internal void CloseAllDevicePorts()
		{
			foreach (var device in this.Devices)
			{
				device.CloseDevicePort();
			}
		}

		private bool DeviceEntryExists(int systemIndex)
		{
			return _devices.Where(x => x.SystemIndex == systemIndex).Count() != 0;
		}

		internal Device GetDeviceBySerialNumber(string serialNumber)
		{
			// Returns null when no device has that serial; when several match, the first in set
			// order is returned.
			return _devices.Where(x => x.GetInstrumentSerialNumber() == serialNumber)?.FirstOrDefault();
		}

		internal Device this[int index]
		{
			get
			{
				// First throws InvalidOperationException when no device has this index, whereas
				// GetDeviceBySystemIndex returns null.
				return _devices.Where(x => x.SystemIndex == index).First();
			}
		}
		internal IList<T> GetDevicesByType<T>() where T: class
		{
			IList<T> ret = new List<T>();
			// Only devices that pass the is T test are kept, so each as T cast below yields a
			// non-null value.
			var devices = _devices.Where(x => x is T).ToList();
			foreach(var device in devices)
			{
				var data = device as T;
				ret.Add(data);
			}
			return ret;
		}

		internal Device GetDeviceBySystemIndex(int systemIndex)
		{

			return _devices.Where(x => x.SystemIndex == systemIndex)?.FirstOrDefault();
		}
		internal async Task<IList<Device>> DetectDevicesAsync()
		{
			// Discovered entries reach _devices through Detector_DeviceEntryDiscovered during this
			// await.
			await detector.DetectDevicesAsync();
			
			if (_mockedDevicesAdded.Count() > 0)
			{
				// Queued virtual devices are announced after detection; clearing the queue keeps
				// later calls from announcing them again.
				foreach (var dev in _mockedDevicesAdded)
				{
					DeviceDiscovered?.Invoke(this, dev);
				}
				_mockedDevicesAdded.Clear();
			}
			// ToList returns a snapshot, so later changes to the set do not affect the caller's
			// list.
			return _devices.ToList();
		}

		/// <summary>
		/// Unlike the async version, this does not announce queued virtual devices.
		/// </summary>
		public IList<Device> DetectDevices()
		{
			detector.DetecDevicesSync();
			return Devices.ToList();
		}
		internal Dictionary<string,string> CheckDevicesBootloader()
		{
			return detector.CheckForDevicesFTDI();
		}
		/// <summary>
		/// Null devices, devices whose SystemIndex is already stored and devices whose dciType is
		/// InvalidCommunicationInterface are ignored. For example, if two devices report
		/// SystemIndex 0, only the first is kept.
		/// </summary>
		private void AddDeviceEntry(Device dev)
		{
			if (dev != null)
			{
				if (DeviceEntryExists(dev.SystemIndex))
					return;
				if (dev.dciType != typeof(InvalidCommunicationInterface))
				{
					this._devices.Add(dev);
				}
			}
		}
	}
}
