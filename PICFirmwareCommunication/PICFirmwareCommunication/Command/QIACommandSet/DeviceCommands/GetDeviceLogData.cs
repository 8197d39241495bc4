/*
 * Requests a block of data with opcode 0x01/0x42. Nine argument bytes are sent: LogNote, then a
 * 4-byte StartAddress, then a 4-byte LogLength. The expected reply size follows LogLength, and the
 * result is returned as raw bytes.
 */
using System;
using System.Text;
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.DeviceCommands
{
    internal class GetDeviceLogData : CommandBase
    {
        private uint _logLength = 0;
        public byte LogNote { get; set; }

        public uint StartAddress { get; set; }
        public uint LogLength
        {
            get
            {
                return _logLength;
            }
            set
            {
                _logLength = value;
                // The reply is the requested length plus five bytes; for example, a LogLength of
                // 256 gives a ReceiveSize of 261. InitializeProperties resets ReceiveSize to 0, so
                // LogLength must be set after it runs.
                ReceiveSize = (int)(5 + _logLength);
            }
        }
        public override void InitializeProperties()
        {
            _commandHigh = 0x01;
            _commandLow = 0x42;
            SendSize = 14;
            ReceiveSize = 0;
            PayloadSize = 0;
            ArgumentSize = 9;
            returnValueConverter = new PICFirmwareCommunication.PayLoadConversion.RawBytes();
        }

        public override byte[] ToByteArray()
        {
            byte[] startAddressBytes = BitConverter.GetBytes(StartAddress);
            // BitConverter returns bytes in host order. Reversing them on a little-endian host
            // puts the most significant byte first, so 0x00012345 is sent as 00 01 23 45.
            Array.Reverse(startAddressBytes);
            byte[] logLengthBytes = BitConverter.GetBytes(LogLength);
            Array.Reverse(logLengthBytes);
            _arguementData[0] = LogNote;
            Array.Copy(startAddressBytes, 0, _arguementData, 1, 4);
            Array.Copy(logLengthBytes, 0, _arguementData, 5, 4);
            return base.ToByteArray();
        }
    }
}
