/*
 * Sends framed commands to a device over an FTDI serial port and reads the replies. Each locked
 * execute method drains stale input, writes the command and reads ReceiveSize bytes, retrying up
 * to ExecutionRetriesOnFail times. Each read's driver status, byte count and checksum result
 * become a StatusCode. When canFail is set, a status other than OK throws through
 * EnsureStatusCodeOK; otherwise the reply is decoded by the command's converter. OpenPort applies
 * baud rate, timeouts and latency only when it opens the device.
 */
using FTD2XX_NET;
using PICFirmwareCommunication.CommonEnums;
using PICFirmwareCommunication.Checksum;
using PICFirmwareCommunication.Command;
using System;
using System.Linq;
using System.Threading;
using static PICFirmwareCommunication.CommonEnums.CommonEnums;

namespace PICFirmwareCommunication.SerialCommunicationMedium
{
    internal class FTDISerialCommunication : CommunicationMedium
    {
        private bool _portIsOpen;
        private IntPtr _deviceHandle;
        /// <summary>
        /// BaudRate must be set before OpenPort, because the port is configured with it only at
        /// open time.
        /// </summary>
        public UInt32 BaudRate { get; internal set; }

        /// <summary>
        /// Upper bound on read attempts per command. At zero the read loop never runs and the
        /// status stays Unassigned.
        /// </summary>
        public int ExecutionRetriesOnFail{ get; set; } = 3;

        public FTD2XX_NET.FTDI FTDIDevice { get; set; } = new FTD2XX_NET.FTDI();
        /// <summary>
        /// Serializes the execute methods, so one command's write and read are not interleaved with
        /// another's. ExecuteCommandNoRead does not take this lock.
        /// </summary>
        private object lockObj = new object();

        internal FTDISerialCommunication()
        {
        }

        internal string GetComPort(int systemIndex)
        {
            // The port is opened first if it is not already open, and it stays open afterwards.
            OpenPort(systemIndex);
            string portName = "";
            FTDIDevice.GetCOMPort(out portName);
            return portName;
        }

        public CommonEnums.CommonEnums.StatusCode ExecuteCommand(CommandBase command, out object param, bool canFail = true)
        {
            lock(lockObj)
            { 
                byte[] cmdResponse = null;
                var finalStatusCode = RunExecution(_deviceHandle, command, ref cmdResponse);

                if (canFail)
                {
                    // With canFail set, a status other than OK throws here, before any decoding.
                    // Without it, the reply is decoded even when the status reports a failure.
                    EnsureStatusCodeOK(finalStatusCode);
                }
                
                // The converter receives the full ReceiveSize buffer, including trailing zero
                // bytes when fewer bytes arrived.
                param = command.ConvertReturnValue(cmdResponse);
                return finalStatusCode;
            }
        }
        
        /// <summary>
        /// This overload takes the same lock as the other overloads.
        /// </summary>
        public CommonEnums.CommonEnums.StatusCode ExecuteCommand(CommandBase command, bool canFail = true)
        {
            lock (lockObj)
            {
                byte[] cmdResponse = null;
                var finalStatusCode = RunExecution(_deviceHandle, command, ref cmdResponse);

                if (canFail)
                {
                    EnsureStatusCodeOK(finalStatusCode);
                }

                return finalStatusCode;
            }
        }

        public CommonEnums.CommonEnums.StatusCode ExecuteCommandWithTimeout(CommandBase command, out object param, int timeout = 50, bool canFail = true)
        {
            lock (lockObj)
            {
                byte[] cmdResponse = null;
                // Works like ExecuteCommand, except that it waits timeout milliseconds before each
                // read instead of using the retry pauses.
                var finalStatusCode = RunExecutionWithTimeout(_deviceHandle, command, ref cmdResponse, timeout);

                if (canFail)
                {
                    EnsureStatusCodeOK(finalStatusCode);
                }

                param = command.ConvertReturnValue(cmdResponse);
                return finalStatusCode;
            }
        }

        public CommonEnums.CommonEnums.StatusCode ExecuteCommandWithTimeout(CommandBase command, int timeout = 50, bool canFail = true)
        {
            lock (lockObj)
            {
                byte[] cmdResponse = null;
                var finalStatusCode = RunExecutionWithTimeout(_deviceHandle, command, ref cmdResponse, timeout);

                if (canFail)
                {
                    EnsureStatusCodeOK(finalStatusCode);
                }

                return finalStatusCode;
            }
        }

        private CommonEnums.CommonEnums.StatusCode RunExecutionWithTimeout(IntPtr deviceHandle, CommandBase command, ref byte[] commandResponse, int timeout)
        {
            ClearBuffer(deviceHandle);

            WriteCommand(deviceHandle, command);

            ChecksumResult packetValidity = ChecksumResult.InvalidPacket;
            StatusCode finalStatusCode = StatusCode.Unassigned;
            uint bytesRead = 0;
            int retries = 0;

            // The command is written once, and each retry only sleeps and reads again. With 3
            // retries and a timeout of 50, the method waits at least 150 ms before giving up.
            while (finalStatusCode != CommonEnums.CommonEnums.StatusCode.OK && retries < ExecutionRetriesOnFail)
            {
                System.Threading.Thread.Sleep(timeout);
                var result = ReadCommand(deviceHandle, command, out commandResponse, out bytesRead);
                packetValidity = ChecksumOperations.EnsurePacketValidity(commandResponse);
                finalStatusCode = StatusCodeGenerator(result, packetValidity, command, bytesRead);
                retries++;
            }

            return finalStatusCode;
        }

        public void ExecuteCommandNoRead(CommandBase command)
        {
            // Writes without draining, reading or taking the lock, so any reply stays in the
            // receive buffer until the next drain.
            WriteCommand(_deviceHandle, command);
        }

        /// <summary>
        /// The bytes already waiting are drained before the write, so the receive size is their
        /// count, for data still in flight, plus 5, the size of a reply with no payload.
        /// </summary>
        public byte[] ExecuteCommandReturnRawByteValues(CommandBase command)
        {
            lock (lockObj)
            {
                uint serialInBuffer = 0;
                FTDIDevice.GetRxBytesAvailable(ref serialInBuffer);
                // This overwrites the command's ReceiveSize, which later executions of the same
                // command object also use.
                command.ReceiveSize = (int)serialInBuffer + 5;

                byte[] cmdResponse = null;
                RunExecutionNoValidty(_deviceHandle, command, ref cmdResponse);
            
                return cmdResponse;
            }
        }

        public byte[] ExecuteCommandNoChecksumRawByteValuesWithTimeout(CommandBase command, int timeout)
        {
            lock (lockObj)
            {
                byte[] cmdResponse = null;
                var finalStatusCode = RunExecutionNoValidty(_deviceHandle, command, ref cmdResponse, timeout);

                EnsureStatusCodeOK(finalStatusCode);

                return cmdResponse;
            }
            
        }

        /// <summary>
        /// Writes once, sleeps timeout milliseconds (100 by default), reads once and trims the
        /// buffer to the bytes actually read. For example, a 3-byte reply against ReceiveSize 10
        /// comes back as 3 bytes. The driver's read status is not examined and no checksum is
        /// checked.
        /// </summary>
        private StatusCode RunExecutionNoValidty(IntPtr deviceHandle, CommandBase command, ref byte[] commandResponse, int timeout = 100)
        {
            var statusCode = StatusCode.OK;
            uint receiveSize = 0;

            ClearBuffer(deviceHandle);

            WriteCommand(deviceHandle, command);

            System.Threading.Thread.Sleep(timeout);

            ReadCommand(deviceHandle, command, out commandResponse, out receiveSize);

            commandResponse = commandResponse.Take((int)receiveSize).ToArray();

            return statusCode;
        }

        private StatusCode RunExecution(IntPtr deviceHandle, CommandBase command, ref byte[] commandResponse)
        {
            // Draining first discards bytes left over from an earlier exchange, so they are not
            // read as this command's reply.
            ClearBuffer(deviceHandle);

            WriteCommand(deviceHandle, command);

            ChecksumResult packetValidity = ChecksumResult.InvalidPacket;
            StatusCode finalStatusCode = StatusCode.Unassigned;
            uint bytesRead = 0;
            int retries = 0;

            while (finalStatusCode != CommonEnums.CommonEnums.StatusCode.OK && retries < ExecutionRetriesOnFail)
            {
                // On the third attempt the command is sent again after a fresh drain and an 80 ms
                // pause. With the default of 3 retries, this is the last read.
                if (retries == 2)
                {
                    ClearBuffer(deviceHandle);
                    WriteCommand(deviceHandle, command);

                    Thread.Sleep(80);
                }

                var result = ReadCommand(deviceHandle, command, out commandResponse, out bytesRead);
                packetValidity = ChecksumOperations.EnsurePacketValidity(commandResponse);
                finalStatusCode = StatusCodeGenerator(result, packetValidity, command, bytesRead);

                if (finalStatusCode != CommonEnums.CommonEnums.StatusCode.OK)
                {
                    // A 50 ms pause before the next read gives late bytes time to arrive. It is
                    // skipped once the status is OK.
                    Thread.Sleep(50);
                }

                retries++;
            }

            return finalStatusCode;
        }

        private CommonEnums.CommonEnums.StatusCode ClearBuffer(IntPtr deviceHandle)
        {
            // Discards whatever is waiting by reading it, and reports OK whatever the driver
            // returns.
            ReadBufferData();

            return CommonEnums.CommonEnums.StatusCode.OK;
        }

        private FTD2XX_NET.FTDI.FT_STATUS WriteCommand(IntPtr deviceHandle, CommandBase src)
        {
            byte[] data = src.ToByteArray();
            UInt32 numBytesWritten = 0;
                       
            // ToByteArray runs on every write, so a resend rebuilds the frame from the current
            // property values.
            return FTDIDevice.Write(data, src.SendSize, ref numBytesWritten);
        }

        private FTD2XX_NET.FTDI.FT_STATUS ReadCommand(IntPtr deviceHandle, CommandBase command, out byte[] buffer, out uint bytesRead)
        {
            // A fresh buffer is allocated for each attempt. The driver read returns when
            // ReceiveSize bytes arrive or when the 100 ms read timeout set at open passes.
            buffer = new byte[command.ReceiveSize];
            bytesRead = 0;

            return FTDIDevice.Read(buffer, (uint)command.ReceiveSize, ref bytesRead);        
        }

        private StatusCode StatusCodeGenerator(FTD2XX_NET.FTDI.FT_STATUS result, ChecksumResult packetValidity, CommandBase command, uint bytesRead)
        {
            //if checksum and commandsuccess are true, then command is successfull.
            //else returns error.
            StatusCode finalStatusCode = StatusCodeGenerator(result);

            // Byte count and checksum are judged only when the driver call succeeded; a driver
            // error is reported as it is.
            if (finalStatusCode == StatusCode.OK)
            {
                // Zero bytes counts as a failure unless the command implements
                // IZeroReturnAcceptable. Because the byte count is checked first, an empty reply
                // reports InvalidCommand rather than InvalidPacket.
                if (bytesRead == 0 && !(command is IZeroReturnAcceptable))
                {
                    finalStatusCode = StatusCode.InvalidCommand;
                }
                else if (packetValidity == ChecksumResult.InvalidPacket)
                {
                    finalStatusCode = StatusCode.InvalidPacket;
                }
            }

            return finalStatusCode;
        }

        /// <summary>
        /// Handle and not-found driver errors keep their meaning, and every other driver failure
        /// becomes OtherError.
        /// </summary>
        private StatusCode StatusCodeGenerator(FTD2XX_NET.FTDI.FT_STATUS result)
        {
            StatusCode finalStatusCode;

            switch (result)
            {
                case FTD2XX_NET.FTDI.FT_STATUS.FT_OK:
                    {
                        finalStatusCode = StatusCode.OK;
                        break;
                    }
                case FTD2XX_NET.FTDI.FT_STATUS.FT_INVALID_HANDLE:
                    {
                        finalStatusCode = StatusCode.InvalidDeviceHandle;
                        break;
                    }
                case FTD2XX_NET.FTDI.FT_STATUS.FT_DEVICE_NOT_FOUND:
                    {
                        finalStatusCode = StatusCode.DeviceNotFound;
                        break;
                    }
                default:
                    {
                        finalStatusCode = StatusCode.OtherError;
                        break;
                    }
            }

            return finalStatusCode;
        }
        
        internal void OpenPort(int systemIndex)
        {
            if (!FTDIDevice.IsOpen)
            {
                // Settings are applied if the open call succeeds or if the device reports open
                // anyway. A port that was already open keeps its existing settings.
                if (FTDIDevice.OpenByIndex((uint)systemIndex) == FTDI.FT_STATUS.FT_OK || FTDIDevice.IsOpen)
                {
                    SetupDataCharacteristics(BaudRate);
                }
            }
        }

        private void SetupDataCharacteristics(uint baudRate)
        {
            // Sets 8 data bits, one stop bit and no parity, since the FTDI constants use 0 for one
            // stop bit and for no parity.
            FTDIDevice.SetDataCharacteristics(8, 0, 0);
            FTDIDevice.SetBaudRate(baudRate);
            // Read and write timeouts of 100 ms bound each blocking call, and a 1 ms latency makes
            // the chip pass received bytes to the host promptly.
            FTDIDevice.SetTimeouts(100, 100);
            FTDIDevice.SetLatency(1);
        }

        public void ClosePort()
        {
            if (FTDIDevice.IsOpen)
            {
                ProcessReturnCode(FTDIDevice.Close());

                _portIsOpen = false;
            }
        }

        private void ProcessReturnCode(FTDI.FT_STATUS code)
        {
            if (code != FTDI.FT_STATUS.FT_OK)
                throw new Exception("Command Error");
        }

        public byte[] ReadBufferData()
        {
            UInt32 numBytesInBuffer = 0;
            // Reads exactly as many bytes as are waiting. With none waiting, it returns an empty
            // array without calling Read.
            FTDIDevice.GetRxBytesAvailable(ref numBytesInBuffer);
            byte[] data = new byte[numBytesInBuffer];

            uint readByte = 0;

            if (numBytesInBuffer > 0)
            {
                FTDIDevice.Read(data, (uint)data.Length, ref readByte);
            }

            return data;
        }
    }
}
