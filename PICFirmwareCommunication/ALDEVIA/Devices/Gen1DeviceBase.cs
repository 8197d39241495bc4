using System;
using ALDEVIA.LookUpTables;
using System.Data;
using ALDEVIA.DeviceCommunication;
using System.Linq;
using System.Timers;

namespace ALDEVIA.Devices
{
    /// <summary>
    /// A device based on Gen 1 firmware. Has more calibration steps then Gen 2 or later devices, and slightly different methods of accessing/changing the calibration profile properties.
    /// </summary>
    public abstract class Gen1DeviceBase : Device
    {
        /// <summary>
        /// Cache for GetItemNumber; null or empty means not yet read, so an empty reply from the
        /// device is requested again on every call.
        /// </summary>
        private string _itemNumber;

		internal Gen1DeviceBase(DeviceFactory factory, string serialNumber, string modelNumber) : base(factory, serialNumber, modelNumber)
		{
		}

        #region Class methods
		/// <summary>
		/// Gets the device item number associated with the physical device on the port
		/// </summary>
		/// <returns>The device item number</returns>
		public string GetItemNumber()
		{
			// Both null and empty count as not cached, so the device is queried until it returns a
			// non-empty item number.
			if (_itemNumber == null || _itemNumber == string.Empty)
			{
				_itemNumber = ((IFirmwareVersion2CommunicationInterface)this.DCI).GetDeviceItemNumber();
			}
			return _itemNumber;
		}
		/// <summary>
		/// Gets the device firmware version Patch number
		/// Should be used if the devices firmware version does not split it accross 
		/// two different Minor version properties
		/// </summary>
		/// <returns>The device firmware version Patch number</returns>
		public virtual int GetFirmwareVersionPatch()
		{
            // The version string is expected as Major.Minor or Major.Minor.Patch; the patch is
            // whatever follows the last dot.
            string fullversion = ((IFirmwareVersion2CommunicationInterface)this.DCI).GetFirmwareVersionWithPatch();
            // Only a string with two or more dots has a patch, e.g. "2.15.3" gives 3, while "2.15"
            // has one dot and gives 0.
            if (fullversion.Where( x => x.ToString() == "." ).Count() > 1)
            {
                int LastDot = fullversion.LastIndexOf(".");
                // Int32.Parse throws if the text after the last dot is not an integer, e.g. a
                // trailing dot or a suffix such as "3b".
                return Int32.Parse(fullversion.Substring(LastDot + 1));
            }
            return 0;
		}
        /// <summary>
        /// Gets the calibration profile's calibration technician based on the profileNumber
        /// </summary>
        /// <param name="profileNumber">The profile number</param>
        /// <returns>The technician for the profile number</returns>
        internal string GetProfileXCalibrationTechnician(int profileNumber)
        {
            // The device stores the technician as an integer key, and the lookup table turns it
            // back into the technician's name.
            int technicianKey = ((IFirmwareVersion2CommunicationInterface)this.DCI).GetProfileXCalibrationTechnician(profileNumber);
            CalibrationTechnicianLUT lut = new CalibrationTechnicianLUT();
            return lut.DetermineValueFromKey(technicianKey);
        }

        /// <summary>
        /// Sets the profileNumber profile's calibration technician
        /// </summary>
        /// <param name="profileNumber">The profile number to set the technician for</param>
        /// <param name="technician">The technicain identification name</param>
        internal void SetProfileXCalibrationTechnician(int profileNumber, string technician)
        {
            // The name is turned into its key before sending, so only names known to
            // CalibrationTechnicianLUT can be written.
            CalibrationTechnicianLUT lut = new CalibrationTechnicianLUT();
            int technicianKey = lut.DetermineKeyFromValue(technician);
            ((IFirmwareVersion2CommunicationInterface)this.DCI).SetProfileXCalibrationTechnician(profileNumber, technicianKey);
        }

        /// <summary>
        /// Sets the profileNumber profile's calibration date
        /// </summary>
        /// <param name="profileNumber">The profile number to set the date for</param>
        /// <param name="date">The new date value for the profile</param>
        internal void SetProfileXCalibrationDate(int profileNumber, DateTime date)
        {
            ((IFirmwareVersion2CommunicationInterface)this.DCI).SetProfileXCalibrationDate(profileNumber, date);
        }

        /// <summary>
        /// Gets the calibration profile's calibration date based on the profileNumber
        /// </summary>
        /// <param name="profileNumber">The profile number</param>
        /// <returns>The calibration date for the profile number</returns>
        internal string GetProfileXCalibrationDate(int profileNumber)
        {
            return ((IFirmwareVersion2CommunicationInterface)this.DCI).GetProfileXCalibrationDate(profileNumber);
        }
        /// <summary>
        /// Gets the XX portion of the calibration profile name for TEDS enabled devices based on the channelNumber
        /// The channelNumber -> profile number map is device dependent, so passing in this function the profile number
        /// would not return the expected results.  
        /// </summary>
        /// <param name="channelNumber">The channel number</param>
        /// <returns>The XX portion of the calibration profile name</returns>
        public int GetChannelXNumber(int channelNumber)
        {
            // Channel and profile numbers differ by device, so the channel is first mapped to its
            // profile before the read.
            int profileNumber = GetProfileNumberForChannel(channelNumber);
            return ((IFirmwareVersion2CommunicationInterface)this.DCI).GetProfileXNumber(profileNumber);
        }
        /// <summary>
        /// Sets the XX portion of the calibration profile name for TEDS enabled devices based on the channelNumber
        /// The channelNumber -> profile number map is device dependent, so passing in this function the profile number
        /// would not return the expected results.  
        /// </summary>
        /// <param name="channelNumber">The channel number</param>
        /// <param name="number">The new number</param>
        public void SetChannelXNumber(int channelNumber, int number)
        {
            int profileNumber = GetProfileNumberForChannel(channelNumber);
            ((IFirmwareVersion2CommunicationInterface)this.DCI).SetProfileXNumber(profileNumber, number);
        }

        /// <summary>
        /// Gets the XX portion of the calibration profile name for TEDS enabled devices based on the profileNumber
        /// </summary>
        /// <param name="profileNumber">The profile number</param>
        /// <returns>The XX portion of the calibration profile name</returns>
        public int GetProfileXNumber(int profileNumber)
        {
            return ((IFirmwareVersion2CommunicationInterface)this.DCI).GetProfileXNumber(profileNumber);
        }
        /// <summary>
        /// Sets the XX portion of the calibration profile name for TEDS enabled devices based on the profileNumber
        /// </summary>
        /// <param name="profileNumber">The profile number</param>
        /// <param name="number">The new number</param>
        public void SetProfileXNumber(int profileNumber, int number)
        {
            ((IFirmwareVersion2CommunicationInterface)this.DCI).SetProfileXNumber(profileNumber, number);
        }

        /// <summary>
        /// This function parses the firmware day from device string that is in the format
        /// MM/DD/YYYY where M/D/Y can be 1 or more of the format character. The day is 
        /// between the first and secound "/" characters
        /// </summary>
        /// <returns>The firmware day</returns>
		public byte GetFirmwareDay()
        {
            // The date is expected as M/D/Y with one or more digits per part, e.g. "3/07/2019"
            // gives the day text "07" and returns 7.
            string firmwareDate = ((IFirmwareVersion2CommunicationInterface)this.DCI).GetDeviceFirmwareDate();
            int firstslashIndex = firmwareDate.IndexOf("/");
            int lastslashIndex = firmwareDate.LastIndexOf("/");
            // The length is the gap between the two slashes; with fewer than two slashes the
            // indexes match or are -1, so Substring or byte.Parse throws.
            string day = firmwareDate.Substring(firstslashIndex + 1, lastslashIndex - firstslashIndex - 1);
            // byte.Parse throws for values above 255 or for non-numeric text; a valid day fits in
            // a byte.
            return byte.Parse(day);
        }
        /// <summary>
        /// Gets the device firmware version Major number
        /// Should be used if the devices firmware version does not split it accross 
        /// two different Minor version properties
        /// </summary>
		public virtual int GetFirmwareVersionMajor()
        {
            string fullversion = ((IFirmwareVersion2CommunicationInterface)this.DCI).GetFirmwareVersionWithPatch();
            // Major is the text before the first dot, e.g. "2.15.3" gives 2; with no dot IndexOf
            // returns -1 and Substring throws.
            int firstDot = fullversion.IndexOf(".");
            return Int32.Parse(fullversion.Substring(0, firstDot));
        }
        /// <summary>
		/// Gets the device firmware version Minor number
        /// Should be used if the devices firmware version does not split it accross 
        /// two different Minor version properties
		/// </summary>
		public virtual int GetFirmwareVersionMinor()
        {
            string fullversion = ((IFirmwareVersion2CommunicationInterface)this.DCI).GetFirmwareVersionWithPatch();
            int firstDot = fullversion.IndexOf(".");
            // Removing the major part leaves "15.3" from "2.15.3", and minor is the text up to the
            // next dot.
            string VerWithoutMajor = fullversion.Substring(firstDot + 1);
            // With only one dot in the full string, e.g. "2.15", this returns -1 and the whole
            // remainder is the minor number.
            int lastDot = VerWithoutMajor.IndexOf(".");

            return Int32.Parse(lastDot < 0 ? VerWithoutMajor : VerWithoutMajor.Substring(0, lastDot));
        }
        /// <summary>
		/// Sets the number of direction(s) on the channelNumber channel's profile to the desired value
		/// </summary>
		/// <param name="channelNumber">The desired channel number</param>
		/// <param name="value">The number of directions (1 or 2)</param>
		public override void SetChannelXNumberOfDirections(int channelNumber, int value)
        {
            // Map the channel to its device-specific profile before writing.
            int profileNumber = GetProfileNumberForChannel(channelNumber);

            // The device encodes direction count as 0 or 1: two directions are sent as 1 and one
            // direction as 0.
            if (value == 2)
            {
                // Two directions map to device value 1.
                value = 1;
            }
            else if (value == 1)
            {
                // One direction maps to device value 0; any value other than 1 or 2 also ends up
                // as 0.
                value = 0;
            }
            else if (value < 1 || value > 2)
            {
                //In case we get the wrong value, set it to 1 direction by default
                value = 0;
            }

            ((IFirmwareVersion2CommunicationInterface)this.DCI).SetProfileXNumberOfDirections(profileNumber, value);
            UpdateProfileChange(profileNumber);
        }

        /// <summary>
		/// Sets the calibration direction on the channelNumber channel's profile to the desired value
		/// </summary>
		/// <param name="channelNumber">The desired channel number</param>
		/// <param name="direction">The calibration direction</param>
		/// <param name="directionType">The desired value</param>
        public void SetChannelXDirectionType(int channelNumber, CalibrationDirections direction, string directionType)
        {
            int profileNumber = GetProfileNumberForChannel(channelNumber);
            // Direction types are mapped through the Gen0 table, so the string must be a value
            // known to Gen0DirectionTypeLUT.
            Gen0DirectionTypeLUT directionsLUT = new Gen0DirectionTypeLUT();
            int valueToSend = directionsLUT.DetermineKeyFromValue(directionType);
            ((IFirmwareVersion2CommunicationInterface)this.DCI).SetProfileXDirectionXType(profileNumber, direction, valueToSend);
        }

		/// <summary>
		/// Reads the EEPROM address
		/// </summary>
		/// <param name="address">The address</param>
		/// <param name="length">The length</param>
		/// <returns>The requested data</returns>
        public virtual byte[] ReadEEPROMAddress(int address, int length)
		{
			// This passes the address and length to the device unchanged, with no range check
			// here.
			return ((IFirmwareVersion2CommunicationInterface)this.DCI).ReadEEPROMAddress(address, length);
		}
		/// <summary>
		/// Sets the EEPROM address
		/// </summary>
		/// <param name="address">The addresses</param>
		/// <param name="value">The new value</param>
		public void SetEEPROMAddress(int address, byte value)
		{
			((IFirmwareVersion2CommunicationInterface)this.DCI).SetEEPROMAddress(address, value);
		}
		/// <summary>
		/// Gets the profileNumber's profile name
		/// </summary>
		/// <param name="profileNumber">The profile number</param>
		/// <returns>The profile name</returns>
		public string GetProfileXProfileName(int profileNumber)
		{
			// The device holds the profile name as a key, and the lookup table gives the display
			// name.
			ProfileChannelNameLUT lut = new ProfileChannelNameLUT();
			return lut.DetermineValueFromKey(((IFirmwareVersion2CommunicationInterface)this.DCI).GetProfileXName(profileNumber));
		}
		/// <summary>
		/// Sets the profileNumber's profile name
		/// </summary>
		/// <param name="profileNumber">The profile number</param>
		/// <param name="name">The profile name</param>
		public void SetProfileXProfileName(int profileNumber, string name)
		{
			// Only names known to ProfileChannelNameLUT can be turned into a key and written.
			ProfileChannelNameLUT lut = new ProfileChannelNameLUT();
			((IFirmwareVersion2CommunicationInterface)this.DCI).SetProfileXName(profileNumber, lut.DetermineKeyFromValue(name));
		}
		/// <summary>
		/// Gets the Channel X's profile name
		/// </summary>
		/// <param name="channelNumber">The channel number</param>
		/// <returns>The profile name</returns>
		public string GetChannelXProfileName(int channelNumber)
		{
            // Channel numbers are first mapped to profile numbers, because the mapping differs by
            // device.
            int profileNumber = GetProfileNumberForChannel(channelNumber);
            ProfileChannelNameLUT lut = new ProfileChannelNameLUT();
			return lut.DetermineValueFromKey(((IFirmwareVersion2CommunicationInterface)this.DCI).GetProfileXName(profileNumber));
		}
		/// <summary>
		/// Sets the Channel X's profile name
		/// </summary>
		/// <param name="channelNumber">The channel number</param>
		/// <param name="name">The profile name</param>
		public void SetChannelXProfileName(int channelNumber, string name)
		{
            int profileNumber = GetProfileNumberForChannel(channelNumber);
            ProfileChannelNameLUT lut = new ProfileChannelNameLUT();
			((IFirmwareVersion2CommunicationInterface)this.DCI).SetProfileXName(profileNumber, lut.DetermineKeyFromValue(name));
		}

        /// <summary>
        ///  Sets the Channel X's profile number to PXX where X is the profile and XX is the profile number
        /// </summary>
        /// <param name="channelNumber">The channel number</param>
        /// <param name="profileNumber">The new profile number</param>
        public void SetChannelXProfileNumber(int channelNumber, int profileNumber)
        {
            // The first argument names the channel and is mapped to its own profile slot;
            // profileNumber is the new value written into that slot.
            int actualProfileNumber = GetProfileNumberForChannel(channelNumber);
            ((IFirmwareVersion2CommunicationInterface)this.DCI).SetProfileXProfileNumber(actualProfileNumber, profileNumber);
        }

        /// <summary>
        /// Gets the Channel X's profile number
        /// </summary>
        /// <param name="channelNumber">The channel number</param>
        /// <returns>The Channel X's profile number</returns>
        public int GetChannelXProfileNumber(int channelNumber)
        {
            // Reads the profile number stored in the profile that backs this channel.
            int actualProfileNumber = GetProfileNumberForChannel(channelNumber);
            return ((IFirmwareVersion2CommunicationInterface)this.DCI).GetProfileXProfileNumber(actualProfileNumber);
        }

        /// <summary>
        /// Sets the  calibration date and time on the channel's profile
        /// </summary>
        /// <param name="channelNumber">The channel number</param>
        /// <param name="dateTime">The calibration date and time</param>
        public void SetChannelXCalibrationDateAndTime(int channelNumber, DateTime dateTime)
        {
            // The channel is mapped to its profile, and the date is written to that profile.
            int actualProfile = GetProfileNumberForChannel(channelNumber);
            ((IFirmwareVersion2CommunicationInterface)this.DCI).SetProfileXCalibrationDateAndTime(actualProfile, dateTime);
        }
        /// <summary>
        /// Gets the calibration date and time of the channel's profile
        /// </summary>
        /// <param name="channelNumber">The channel number</param>
        /// <returns>The calibration date and time</returns>
        public DateTime GetChannelXCalibrationDateAndTime(int channelNumber)
        {
            int actualProfile = GetProfileNumberForChannel(channelNumber);
            return ((IFirmwareVersion2CommunicationInterface)this.DCI).GetProfileXCalibrationDateAndTime(actualProfile);
        }

        /// <summary>
        /// Sets the  calibration date and time on the profile
        /// </summary>
        /// <param name="profileNumber">The profile number</param>
        /// <param name="dateTime">The calibration date and time</param>
        public void SetProfileXCalibrationDateAndTime(int profileNumber, DateTime dateTime)
        {
             ((IFirmwareVersion2CommunicationInterface)this.DCI).SetProfileXCalibrationDateAndTime(profileNumber, dateTime);
        }
        /// <summary>
        /// Gets the calibration date and time of profile
        /// </summary>
        /// <param name="profileNumber">The profile number</param>
        /// <returns>The calibration date and time</returns>
        public DateTime GetProfileXCalibrationDateAndTime(int profileNumber)
        {
            return ((IFirmwareVersion2CommunicationInterface)this.DCI).GetProfileXCalibrationDateAndTime(profileNumber);
        }
        /// <summary>
        /// Gets the device channel selected profile
        /// </summary>
        /// <param name="profileNumber">The channel number</param>
        /// <returns>The single byte response from the device</returns>
        public int GetDeviceChannelSelectedProfileNoCache(int profileNumber)
        {
            // This reads from the device on every call, with no cached value; the argument goes to
            // the device as given.
            return DCI.GetDeviceChannelSelectedProfile(profileNumber);
        }

        #endregion
    }
}
