/*
 * Talks to one device through an IDCCommandSetVersion4 instance. OpenPort obtains a native handle
 * for the system index held by the base class, NormalDataRequest reads ADC values through that
 * handle, and ClosePort releases it. The handle and the _portIsOpen flag are the shared state, so
 * OpenPort must succeed before a read has a valid handle. ClosePort zeroes both, so a later
 * OpenPort starts from scratch. The instrument serial number is a constant and needs no open
 * connection.
 */
using System;
using System.IO.Ports;
using System.Collections.Generic;
using PICFirmwareCommunication;
using PICFirmwareCommunication.CommonEnums;

namespace ALDEVIA.DeviceCommunication
{
    using CommonEnums = global::PICFirmwareCommunication.CommonEnums.CommonEnums;

    internal class FirmwareVersion1CommunicationInterface : DeviceCommunicationInterface
    {
        /// <summary>
        /// Native handle filled by OpenDeviceConnection and passed to every command-set call.
        /// IntPtr.Zero means no connection, both after ClosePort and after a second failed open.
        /// </summary>
        private IntPtr _deviceHandle;
        /// <summary>
        /// Guards OpenPort and ClosePort so each one acts only when the state actually changes. It
        /// is the only record of connection state in this class.
        /// </summary>
        private bool _portIsOpen = false;

        /// <summary>
        /// Command-set wrapper that performs the open, ADC read and close operations against the
        /// handle.
        /// </summary>
        private IDCCommandSetVersion4 _cs = new IDCCommandSetVersion4();
        private SerialPort _serialPort;
        /// <summary>
        /// Counts the single automatic reopen attempt in OpenPort. Nothing resets it, so once one
        /// failed open has used the retry, any later failure gives up at once.
        /// </summary>
        private int OpenPortRetry = 0;
        /// <summary>
        /// The default baud rate of 115200 is forwarded to the base class together with the system
        /// index.
        /// </summary>
        public FirmwareVersion1CommunicationInterface(int systemIndex, int baudRate = 115200)
            : base(systemIndex,baudRate)
        {

        }

        public override void ClosePort()
        {
            if (_portIsOpen == true)
            {
                // The returned status is not inspected. The handle and flag are cleared whatever
                // the device reports, so the object can always be opened again afterwards.
                var statusCode = _cs.CloseDeviceConnection(_deviceHandle);

                _deviceHandle = IntPtr.Zero;
                _portIsOpen = false;
            }
        }

        /// <summary>
        /// Polls the ADC through the open handle until it gets OK or until
        /// CommandCommunicationRetryAttempts calls have been made. sensorOutputNumber plays no part
        /// in the read.
        /// </summary>
        public override uint NormalDataRequest(int sensorOutputNumber)
        {
            UInt32 value = 0;
            // Seeded with a non-OK value so the loop runs at least once. If the retry limit is
            // zero or negative, the loop never runs and the method throws with InvalidPacket.
            CommonEnums.StatusCode statusCode = CommonEnums.StatusCode.InvalidPacket;
            int i = 0;

            // Example: with a limit of 3, two failed replies and then OK, GetADCValue is called
            // three times and the third value is returned. Three failures exit the loop with i =
            // 3.
            while (statusCode != CommonEnums.StatusCode.OK && i < DeviceCommunicationInterface.CommandCommunicationRetryAttempts)
            {
                statusCode = _cs.GetADCValue(_deviceHandle, out value);
                i++;
            }

            // The exception message is the name of the last status code only, so earlier failures
            // in the loop are not reported.
            if (statusCode != CommonEnums.StatusCode.OK)
                throw new Exception(statusCode.ToString());

            return value;
        }

        public override Int32 GetProfileXSamplingRate(int sensorOutputNumber)
        {
            throw new NotImplementedException();
        }

        public override string GetFirmwareMonth()
        {
            throw new NotImplementedException();
        }

        public override String GetFirmwareVersion()
        {
            throw new NotImplementedException();
        }

        public override String GetFirmwareYear()
        {
            throw new NotImplementedException();
        }

        private void ExecuteOpenCommand(object getChannelXDirectionXOffset, IntPtr _deviceHandle, ref string offset, byte v1, Int32 v2)
        {
            throw new NotImplementedException();
        }

        public override string GetInstrumentSerialNumber()
        {
            // Returned without any device call, so it works whether or not the port is open.
            return "3456";
        }

        internal override string GetDeviceModelNumber()
        {
            throw new NotImplementedException();
        }

        public Int32 GetNumberOfChannelsUsed()
        {
            throw new NotImplementedException();
        }

        public Int32 GetChannelXSensorType()
        {
            throw new NotImplementedException();
        }

        public string GetChannelXSensorModelNumber(Int32 channelNumber)
        {
            throw new NotImplementedException();
        }

        public override bool PortIsOpen
        {
            get { throw new NotImplementedException(); }
            set { throw new NotImplementedException(); }
        }

        public override void OpenPort()
        {
            if (_portIsOpen == false)
            {
                // _systemIndex comes from the base-class constructor. On success the out parameter
                // becomes the handle used by every later command.
                CommonEnums.StatusCode statusCode = _cs.OpenDeviceConnection(_systemIndex, out _deviceHandle);

                if (statusCode == CommonEnums.StatusCode.OK)
                {
                    _portIsOpen = true;
                }
                else
                {
                    // On the first failure the method counts the retry and calls OpenPort once
                    // more, so one call makes at most two open attempts. Because _portIsOpen is
                    // still false here, the ClosePort call does not reach the command set. A
                    // second failure sets the handle back to IntPtr.Zero.
                    if (OpenPortRetry == 0)
                    {
                        ClosePort();
                        OpenPortRetry++;
                        OpenPort();
                    }
                    else
                        _deviceHandle = IntPtr.Zero;
                }
            }
        }

        public override void SetProfileXSamplingRate(int sensorOutputNumber, Int32 adcConfiguration)
        {
            throw new NotImplementedException();
        }

        public override String GetHardwareVersion()
        {
            throw new NotImplementedException();
        }

        public Int32 SetChannelXSensorModelNumber(Int32 channelNumber, String modelNumber)
        {
            throw new NotImplementedException();
        }

        public override bool SlaveActivityInquiry()
        {
            throw new NotImplementedException();
        }

        public override Devices.Device CreateDeviceType()
        {
            throw new NotImplementedException();
        }

        public override void SetInstrumentSerialNumber(string serialNumber)
        {
            throw new NotImplementedException();
        }

        internal override int GetDeviceMaximumNumberOfChannels()
        {
            throw new NotImplementedException();
        }

        internal override int GetDeviceMaximumNumberOfProfiles()
        {
            throw new NotImplementedException();
        }

        internal override void SetCurrentProfileNumber(int profileNumber)
        {
            throw new NotImplementedException();
        }

        internal override int GetDeviceChannelSelectedProfile(int channelNumber)
        {
            throw new NotImplementedException();
        }

        internal override void SetDeviceChannelSelectedProfile(int channelNumber, int profileNumber)
        {
            throw new NotImplementedException();
        }

        public override List<int> GetAvailableBaudRates()
        {
            throw new NotImplementedException();
        }

        public override Devices.Device CreateDeviceType(string modelNumber, string serialNumber)
        {
            throw new NotImplementedException();
        }

        public override void SetProfileXSensorSerialNumber(int profileNumber, uint serialNumber)
        {
            throw new NotImplementedException();
        }

        public override uint GetProfileXSensorSerialNumber(int profileNumber)
        {
            throw new NotImplementedException();
        }

        public void SetProfileXNumberOfDirections(int profile, int numberOfDirections)
        {
            throw new NotImplementedException();
        }

        public override int GetProfileXNumberOfDirections(int profile)
        {
            throw new NotImplementedException();
        }

        public override string GetComPort()
        {
            throw new NotImplementedException();
        }
    }
}
