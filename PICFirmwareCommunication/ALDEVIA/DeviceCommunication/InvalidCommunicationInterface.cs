/*
 * Stands in as a device communication interface that cannot talk to any device. Almost every
 * member, including both accessors of PortIsOpen, throws NotSupportedException, so a caller that
 * reaches it without a guard fails at the first port or device query. The two exceptions are
 * ClosePort, which does nothing, and GetInstrumentSerialNumber, which returns the fixed string
 * "-1" instead of a serial number.
 */
using System;
using System.Collections.Generic;
using ALDEVIA.Devices;

namespace ALDEVIA.DeviceCommunication
{
    /// <summary>
    /// Has no access modifier, so it is internal: code in this assembly can create it, while
    /// outside code sees it only through the base type.
    /// </summary>
    class InvalidCommunicationInterface : DeviceCommunicationInterface
    {
        public override bool PortIsOpen
        {
            get
            {
                throw new NotSupportedException();
            }
            set
            {
                throw new NotSupportedException();
            }
        }

        /// <summary>
        /// Both values go straight to the base constructor, and no member here uses them
        /// afterwards, because no member of this class opens a port.
        /// </summary>
        public InvalidCommunicationInterface(int systemIndex, int baudRate)
            : base(systemIndex, baudRate)
        {
        }

        /// <summary>
        /// Completes without doing anything, unlike OpenPort, so cleanup code that closes every
        /// interface does not throw here.
        /// </summary>
        public override void ClosePort()
        { }

        public override UInt32 NormalDataRequest(int sensorOutputNumber)
        { throw new NotSupportedException(); }

        public override Int32 GetProfileXSamplingRate(int sensorOutputNumber)
        {
            throw new NotSupportedException();
        }

        /// <summary>
        /// Returns "-1" rather than throwing, so a caller reading the serial number gets this value
        /// instead of an exception.
        /// </summary>
        public override string GetInstrumentSerialNumber()
        { return "-1"; }


        public override String GetFirmwareMonth()
        {
            throw new NotSupportedException();
        }

        public override String GetFirmwareVersion()
        {
            throw new NotSupportedException();
        }

        public override String GetFirmwareYear()
        {
            throw new NotSupportedException();
        }

        /// <summary>
        /// Throws, so no port is ever opened through this interface, and PortIsOpen cannot be read
        /// without an exception either.
        /// </summary>
        public override void OpenPort()
        {
            throw new NotSupportedException();
        }
        public override void SetProfileXSamplingRate(int sensorOutputNumber, int adcConfiguration)
        {
            throw new NotSupportedException();
        }

        public override String GetHardwareVersion()
        {
            throw new NotSupportedException();
        }

        public override Boolean SlaveActivityInquiry()
        {
            throw new NotSupportedException();
        }

        public override Device CreateDeviceType()
        {
            throw new NotSupportedException();
        }

        public override void SetInstrumentSerialNumber(string serialNumber)
        {
            throw new NotSupportedException();
        }

        internal override int GetDeviceMaximumNumberOfChannels()
        {
            throw new NotSupportedException();
        }

        internal override int GetDeviceMaximumNumberOfProfiles()
        {
            throw new NotSupportedException();
        }

        internal override String GetDeviceModelNumber()
        {
            throw new NotSupportedException();
        }

        internal override void SetCurrentProfileNumber(int profileNumber)
        {
            throw new NotSupportedException();
        }

        internal override void SetDeviceChannelSelectedProfile(int channelNumber, int profileNumber)
        {
            throw new NotSupportedException();
        }

        internal override int GetDeviceChannelSelectedProfile(int channelNumber)
        {
            throw new NotSupportedException();
        }

        public override List<int> GetAvailableBaudRates()
        {
            throw new NotSupportedException();
        }

        /// <summary>
        /// Both overloads of CreateDeviceType throw, so no Device is ever built from this
        /// interface.
        /// </summary>
        public override Device CreateDeviceType(String modelNumber, String serialNumber)
        {
            throw new NotSupportedException();
        }

        public override void SetProfileXSensorSerialNumber(int profileNumber, uint serialNumber)
        {
            throw new NotSupportedException();
        }

        public override UInt32 GetProfileXSensorSerialNumber(int profileNumber)
        {
            throw new NotSupportedException();
        }

        public override int GetProfileXNumberOfDirections(int profile)
        {
            throw new NotSupportedException();
        }

        /// <summary>
        /// Throws as well, so this interface cannot report a port name.
        /// </summary>
        public override string GetComPort()
        {
            throw new NotSupportedException();
        }
    }
}
