// Stand-in for FTDI's managed D2XX wrapper FTD2XX_NET.FTDI: not the driver. It holds only the
// members the project calls, and talks to the simulated instruments of SimulatedDevices.
using System;
using System.Linq;

namespace FTD2XX_NET
{
    public class FTDI
    {
        /// <summary>D2XX status numbering.</summary>
        public enum FT_STATUS
        {
            FT_OK, FT_INVALID_HANDLE, FT_DEVICE_NOT_FOUND, FT_DEVICE_NOT_OPENED, FT_IO_ERROR,
            FT_INSUFFICIENT_RESOURCES, FT_INVALID_PARAMETER, FT_INVALID_BAUD_RATE,
            FT_DEVICE_NOT_OPENED_FOR_ERASE, FT_DEVICE_NOT_OPENED_FOR_WRITE, FT_FAILED_TO_WRITE_DEVICE,
            FT_EEPROM_READ_FAILED, FT_EEPROM_WRITE_FAILED, FT_EEPROM_ERASE_FAILED, FT_EEPROM_NOT_PRESENT,
            FT_EEPROM_NOT_PROGRAMMED, FT_INVALID_ARGS, FT_NOT_SUPPORTED, FT_OTHER_ERROR, FT_DEVICE_LIST_NOT_READY
        }

        public class FT_PURGE
        {
            public const byte FT_PURGE_RX = 1;
            public const byte FT_PURGE_TX = 2;
        }

        public class FT_DEVICE_INFO_NODE
        {
            public string SerialNumber;
        }

        private SimulatedDevice device;
        private int index;

        public bool IsOpen => device != null;

        public FT_STATUS GetNumberOfDevices(ref uint devcount)
        {
            devcount = (uint)SimulatedDevices.Current().Count;
            return FT_STATUS.FT_OK;
        }

        public FT_STATUS GetDeviceList(FT_DEVICE_INFO_NODE[] devicelist)
        {
            var devices = SimulatedDevices.Current();
            if (devicelist.Length < devices.Count) return FT_STATUS.FT_INSUFFICIENT_RESOURCES;
            for (int i = 0; i < devices.Count; i++)
                devicelist[i] = new FT_DEVICE_INFO_NODE { SerialNumber = devices[i].SerialNumber };
            return FT_STATUS.FT_OK;
        }

        public FT_STATUS OpenByIndex(uint index)
        {
            var devices = SimulatedDevices.Current();
            if (index >= devices.Count) return FT_STATUS.FT_DEVICE_NOT_FOUND;
            this.index = (int)index;
            device = devices[(int)index];
            return FT_STATUS.FT_OK;
        }

        public FT_STATUS OpenBySerialNumber(string serialnumber)
        {
            var devices = SimulatedDevices.Current();
            int found = devices.FindIndex(d => d.SerialNumber == serialnumber);
            return found < 0 ? FT_STATUS.FT_DEVICE_NOT_FOUND : OpenByIndex((uint)found);
        }

        public FT_STATUS Close()
        {
            if (device == null) return FT_STATUS.FT_INVALID_HANDLE;
            device = null;
            return FT_STATUS.FT_OK;
        }

        public FT_STATUS GetSerialNumber(out string SerialNumber)
        {
            SerialNumber = device?.SerialNumber ?? string.Empty;
            return Status();
        }

        public FT_STATUS GetDescription(out string Description)
        {
            Description = device?.Description ?? string.Empty;
            return Status();
        }

        /// <summary>
        /// Derived from the open index here, not read from the driver.
        /// </summary>
        public FT_STATUS GetCOMPort(out string ComPortName)
        {
            ComPortName = device == null ? string.Empty : "COM" + (index + 1);
            return Status();
        }

        /// <summary>
        /// These ignore their arguments and only report whether a device is open; the real driver
        /// applies them to the device.
        /// </summary>
        public FT_STATUS SetDataCharacteristics(byte DataBits, byte StopBits, byte Parity) => Status();
        public FT_STATUS SetBaudRate(uint BaudRate) => Status();
        public FT_STATUS SetTimeouts(uint ReadTimeout, uint WriteTimeout) => Status();
        public FT_STATUS SetLatency(byte Latency) => Status();
        public FT_STATUS InTransferSize(uint InTransferSize) => Status();

        /// <summary>
        /// Only the receive flag acts here; the real Purge also clears the transmit buffer for
        /// FT_PURGE_TX.
        /// </summary>
        public FT_STATUS Purge(uint purgemask)
        {
            if ((purgemask & FT_PURGE.FT_PURGE_RX) != 0) device?.Purge();
            return Status();
        }

        public FT_STATUS GetRxBytesAvailable(ref uint RxQueue)
        {
            RxQueue = device == null ? 0 : (uint)device.Available();
            return Status();
        }

        /// <summary>
        /// Returns at once with what the simulated device holds, where the real Read waits for the
        /// requested bytes up to the read timeout.
        /// </summary>
        public FT_STATUS Read(byte[] dataBuffer, uint numBytesToRead, ref uint numBytesRead)
        {
            numBytesRead = 0;
            if (device == null) return FT_STATUS.FT_INVALID_HANDLE;
            numBytesRead = (uint)device.Read(dataBuffer, (int)Math.Min(numBytesToRead, (uint)dataBuffer.Length));
            return FT_STATUS.FT_OK;
        }

        public FT_STATUS Write(byte[] dataBuffer, int numBytesToWrite, ref uint numBytesWritten)
        {
            numBytesWritten = 0;
            if (device == null) return FT_STATUS.FT_INVALID_HANDLE;
            device.Write(dataBuffer.Take(numBytesToWrite).ToArray());
            numBytesWritten = (uint)numBytesToWrite;
            return FT_STATUS.FT_OK;
        }

        private FT_STATUS Status() => device == null ? FT_STATUS.FT_INVALID_HANDLE : FT_STATUS.FT_OK;
    }
}
