using ALDEVIA.DeviceCommunication;
using System;
using System.Collections.Generic;
using System.ComponentModel;

namespace ALDEVIA.Devices
{
    /// <summary>
    /// Base of every instrument class. It holds the communication interface and the per-channel
    /// profile models that the factory builds, and maps channel numbers to profile numbers.
    /// </summary>
    public abstract class Device : INotifyPropertyChanged
    {
        private string _serialNumber;

        private string _modelNumber;

        /// <summary>
        /// Raised when the communication interface reports that the instrument went away. The
        /// sender is this Device, not the interface.
        /// </summary>
        public event EventHandler DeviceHasBeenDisconnected;

        public event PropertyChangedEventHandler PropertyChanged;

        internal Device(DeviceFactory factory)
            : this(factory, string.Empty, string.Empty)
        {
        }

        /// <summary>
        /// DCI and ProfileCalibrationModels are set here, because derived constructors use both
        /// right after this one returns. Building the models reads each channel's selected profile
        /// from the device. An empty serial or model number is read from the device when first
        /// asked for.
        /// </summary>
        internal Device(DeviceFactory factory, string serialNumber, string modelNumber)
        {
            _serialNumber = serialNumber;
            _modelNumber = modelNumber;
            DCI = factory.GetDeviceCommunicationInterface();
            DCI.DeviceHasBeenDisconnected += DCI_DeviceHasBeenDisconnected;
            ProfileCalibrationModels = factory.CreateProfileCalibrationModels();
            InitializeConversionProperties();
        }

        internal DeviceCommunicationInterface DCI { get; private set; }

        /// <summary>
        /// One model per channel: the array index is the channel number, and each model's
        /// ProfileNumber is the profile that channel uses.
        /// </summary>
        protected ProfileCalibrationModel[] ProfileCalibrationModels { get; private set; }

        /// <summary>
        /// The system index of the USB device, which the repository uses to tell devices apart.
        /// </summary>
        internal int SystemIndex
        {
            get { return DCI.SystemIndex; }
        }

        internal Type dciType
        {
            get { return DCI.GetType(); }
        }

        private void DCI_DeviceHasBeenDisconnected(object sender, EventArgs e)
        {
            DeviceHasBeenDisconnected?.Invoke(this, e);
        }

        protected void RaisePropertyChanged(string propertyName)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }

        internal void CloseDevicePort()
        {
            DCI.ClosePort();
        }

        public string GetModelNumber()
        {
            if (string.IsNullOrEmpty(_modelNumber))
            {
                _modelNumber = DCI.GetDeviceModelNumber();
            }
            return _modelNumber;
        }

        public string GetInstrumentSerialNumber()
        {
            if (string.IsNullOrEmpty(_serialNumber))
            {
                _serialNumber = DCI.GetInstrumentSerialNumber();
            }
            return _serialNumber;
        }

        /// <summary>
        /// Gets the firmware version in the form the model reports it (see
        /// GetFirmwareVersionPatchOrNoPatch).
        /// </summary>
        public string GetFirmwareVersion()
        {
            return GetFirmwareVersionPatchOrNoPatch();
        }

        /// <summary>
        /// The version without a patch part; models whose firmware reports one override this.
        /// </summary>
        protected virtual string GetFirmwareVersionPatchOrNoPatch()
        {
            return DCI.GetFirmwareVersion();
        }

        /// <summary>
        /// By default a channel offers only the profile it uses now.
        /// </summary>
        public virtual IEnumerable<string> GetAvailableProfilesForChannel(int channelNumber)
        {
            return new List<string>() { GetProfileNumberForChannel(channelNumber).ToString() };
        }

        /// <summary>
        /// Only the device families that can store the number of directions override this.
        /// </summary>
        public virtual void SetChannelXNumberOfDirections(int channelNumber, int numberOfDirections)
        {
            throw new NotSupportedException();
        }

        /// <summary>
        /// Returns 1 or 2.
        /// </summary>
        protected int GetChannelXNumberOfDirections(int channelNumber)
        {
            return DCI.GetProfileXNumberOfDirections(GetProfileNumberForChannel(channelNumber));
        }

        internal virtual Dictionary<string, string> DeviceProperties()
        {
            return new Dictionary<string, string>
            {
                { "DeviceSerialNumber", GetInstrumentSerialNumber() },
            };
        }

        /// <summary>
        /// Called at the end of the base constructor, before the derived constructor body runs.
        /// Nothing is needed here for the models the factory builds.
        /// </summary>
        protected virtual void InitializeConversionProperties()
        {
        }

        /// <summary>
        /// Hook for a device whose implementers must follow a change of the profile in use.
        /// </summary>
        protected virtual void UpdateProfileChange(int profileNumber)
        {
        }

        protected T GetProfileCalibrationModel<T>(int channelNumber) where T : ProfileCalibrationModel
        {
            return ProfileCalibrationModels[channelNumber] as T;
        }

        /// <summary>
        /// The profile that the channel uses now. The factory read it into the channel's model, so
        /// the device is asked only for a channel that has no model.
        /// </summary>
        protected int GetProfileNumberForChannel(int channelNumber)
        {
            return GetDeviceChannelSelectedProfile(channelNumber);
        }

        /// <summary>
        /// Cached counterpart of Gen1DeviceBase.GetDeviceChannelSelectedProfileNoCache: the
        /// channel's model holds the value read when the device was built.
        /// </summary>
        protected int GetDeviceChannelSelectedProfile(int channelNumber)
        {
            if (channelNumber >= 0 && channelNumber < ProfileCalibrationModels.Length)
            {
                return ProfileCalibrationModels[channelNumber].ProfileNumber;
            }
            return DCI.GetDeviceChannelSelectedProfile(channelNumber);
        }

        /// <summary>
        /// Translates the argument of a ProfileX method. A number that names a channel with a model
        /// becomes the profile that channel uses, and -1 (no number given) stands for channel 0.
        /// Any other number is taken to be a profile number already and is returned unchanged.
        /// </summary>
        protected int TranslateChannelNumberToProfileNumber(int channelNumber)
        {
            if (channelNumber < 0)
            {
                channelNumber = 0;
            }
            if (channelNumber < ProfileCalibrationModels.Length)
            {
                return ProfileCalibrationModels[channelNumber].ProfileNumber;
            }
            return channelNumber;
        }

        /// <summary>
        /// The raw ADC value of the channel. The request names the channel itself, so channels
        /// without a profile of their own (such as an excitation input) can be read too.
        /// </summary>
        protected uint GetChannelXNormalDataRequest(int channelNumber)
        {
            return DCI.NormalDataRequest(channelNumber);
        }
    }
}
