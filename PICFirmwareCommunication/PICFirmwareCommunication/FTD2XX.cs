/*
 * Presents D2XX-style calls over the managed FTDI class. FT_Open opens a device by index and hands
 * back a made-up IntPtr, which two static fields map to the opened FTDI object. Every later call
 * except the device count looks up that object through Run, and each wrapper status is converted
 * to the local enum by its numeric value. A caller opens first, then sets characteristics and does
 * I/O, and finally closes, which is the only step that drops the handle.
 */
using FTD2XX_NET;
using System;
using System.Collections.Generic;

namespace PICFirmwareCommunication
{
    /// <summary>
    /// The D2XX driver calls that IDCCommandSetVersion4 makes, over the managed wrapper
    /// FTD2XX_NET.FTDI. A handle stands for one opened FTDI object; an unknown or closed handle
    /// gives FT_INVALID_HANDLE. Status values follow the D2XX numbering.
    /// </summary>
    internal static class FTD2XX
    {
        /// <summary>
        /// Wrapper statuses are cast by number, so these values must match the wrapper's numbering;
        /// any other code passes through as an unnamed value.
        /// </summary>
        internal enum FT_STATUS
        {
            FT_OK = 0,
            FT_INVALID_HANDLE = 1,
            FT_DEVICE_NOT_FOUND = 2,
            FT_DEVICE_NOT_OPENED = 3,
            FT_IO_ERROR = 4
        }

        internal enum FT_BITS
        {
            FT_BITS_8 = 8
        }

        internal enum FT_STOP_BITS
        {
            /// <summary>
            /// Stop bits and parity are cast to byte and passed unchanged to
            /// SetDataCharacteristics.
            /// </summary>
            FT_STOP_BITS_1 = 0
        }

        internal enum FT_PARITY
        {
            FT_PARITY_NONE = 0
        }

        internal enum FT_BAUD
        {
            /// <summary>
            /// The member's value is the baud rate itself and is passed as a uint.
            /// </summary>
            FT_BAUD_115200 = 115200
        }

        /// <summary>
        /// FT_Open is the only place that adds entries, and FTClose is the only place that removes
        /// them.
        /// </summary>
        private static readonly Dictionary<IntPtr, FTDI> _devices = new Dictionary<IntPtr, FTDI>();

        /// <summary>
        /// This counter only goes up, so handles start at 1, are never zero and are not reused
        /// after a close.
        /// </summary>
        private static int _lastHandle;

        private static FT_STATUS Run(IntPtr handle, Func<FTDI, FTDI.FT_STATUS> action)
        {
            FTDI device;
            if (!_devices.TryGetValue(handle, out device))
            {
                // An unknown handle never reaches the action.
                return FT_STATUS.FT_INVALID_HANDLE;
            }
            return (FT_STATUS)action(device);
        }

        /// <summary>
        /// The handle is set only when the open succeeds.
        /// </summary>
        internal static FT_STATUS FT_Open(int index, ref IntPtr handle)
        {
            var device = new FTDI();
            var status = (FT_STATUS)device.OpenByIndex((uint)index);
            if (status == FT_STATUS.FT_OK)
            {
                _lastHandle++;
                handle = new IntPtr(_lastHandle);
                _devices[handle] = device;
            }
            return status;
        }

        internal static FT_STATUS FTClose(IntPtr handle)
        {
            // A failed close keeps the entry, so the same handle can be closed again.
            var status = Run(handle, device => device.Close());
            if (status == FT_STATUS.FT_OK)
            {
                _devices.Remove(handle);
            }
            return status;
        }

        internal static FT_STATUS FTListDeviceCount(ref int deviceCount)
        {
            uint count = 0;
            // A fresh FTDI object is used here, so counting needs no open handle.
            var status = (FT_STATUS)new FTDI().GetNumberOfDevices(ref count);
            deviceCount = (int)count;
            return status;
        }

        internal static FT_STATUS FTGetQueueStatus(IntPtr handle, ref int bytesAvailable)
        {
            uint available = 0;
            // With an unknown handle, bytesAvailable is set to 0 and the status is
            // FT_INVALID_HANDLE.
            var status = Run(handle, device => device.GetRxBytesAvailable(ref available));
            bytesAvailable = (int)available;
            return status;
        }

        internal static FT_STATUS FTRead(IntPtr handle, byte[] buffer, int bytesToRead, ref int bytesRead)
        {
            uint read = 0;
            // The buffer must hold at least bytesToRead bytes, and bytesRead reports how many
            // actually arrived.
            var status = Run(handle, device => device.Read(buffer, (uint)bytesToRead, ref read));
            bytesRead = (int)read;
            return status;
        }

        internal static FT_STATUS FTWrite(IntPtr handle, int bytesToWrite, byte[] buffer, ref int bytesWritten)
        {
            uint written = 0;
            var status = Run(handle, device => device.Write(buffer, bytesToWrite, ref written));
            bytesWritten = (int)written;
            return status;
        }

        internal static FT_STATUS FTSetDataCharacteristics(IntPtr handle, FT_BITS bits, FT_STOP_BITS stopBits, FT_PARITY parity)
        {
            return Run(handle, device => device.SetDataCharacteristics((byte)bits, (byte)stopBits, (byte)parity));
        }

        internal static FT_STATUS FTSetBaudRate(IntPtr handle, FT_BAUD baudRate)
        {
            return Run(handle, device => device.SetBaudRate((uint)baudRate));
        }

        internal static FT_STATUS FTSetTimeouts(IntPtr handle, int readTimeout, int writeTimeout)
        {
            return Run(handle, device => device.SetTimeouts((uint)readTimeout, (uint)writeTimeout));
        }

        /// <summary>
        /// The number of the COM port, e.g. 3 for "COM3"; the argument is left as it is when the
        /// device has no COM port.
        /// </summary>
        internal static FT_STATUS FT_GetComPortNumber(IntPtr handle, ref int portNumber)
        {
            string portName = null;
            var status = Run(handle, device => device.GetCOMPort(out portName));
            int number;
            // The status is tested first, because on a failed call portName stays null. A name
            // such as "COMX" fails to parse and leaves the argument unchanged.
            if (status == FT_STATUS.FT_OK && portName.StartsWith("COM") && int.TryParse(portName.Substring(3), out number))
            {
                portNumber = number;
            }
            return status;
        }
    }
}
