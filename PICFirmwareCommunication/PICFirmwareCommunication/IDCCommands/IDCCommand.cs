/*
 * Builds request frames for the device's command protocol and hands replies to a converter. Each
 * subclass sets its command bytes, sizes and converter in InitializeProperties, which the
 * constructor calls; the PayloadSize and ArgumentSize setters allocate the buffers that
 * ToByteArray fills. ToByteArray copies Profile and Direction from the optional interfaces into
 * the argument slots, encodes an optional value into the payload, and writes a checksum into the
 * last byte.
 */
using PICFirmwareCommunication.Checksum;
using PICFirmwareCommunication.PayLoadConversion;
using System;

namespace PICFirmwareCommunication.IDCCommands
{
    abstract internal class IDCCommand
    {
        /// <summary>
        /// A frame with no arguments or payload is five bytes: a zero, the length, two command
        /// bytes and the checksum, so arguments begin at index 4.
        /// </summary>
        public const int COMMAND_WITHOUT_ARGUEMENT_SIZE = 5;
        protected int _commandHigh;
        protected int _commandLow;
        protected byte[] _payloadData;
        protected byte[] _arguementData;
        /// <summary>
        /// Defaults to NullConverter, so a subclass that assigns none still has a converter for
        /// ConvertReturnValue.
        /// </summary>
        protected PayloadValueConverter returnValueConverter = new NullConverter();
        private int _argumentSize;
        private int _payloadSize;
        private int _sendSize;

        public abstract void InitializeProperties();

        public int ReceiveSize { get; set; }
        public int SetReceiveSize { get; set; }

        internal IDCCommand()
        {
            // The subclass override runs before the subclass constructor body, so it can rely only
            // on field initializers.
            InitializeProperties();
        }

        protected int PayloadSize
        {
            get { return _payloadSize; }
            set
            {
                _payloadSize = value;
                _payloadData = new byte[value];
            }
        }

        public int ArgumentSize
        {
            get { return _argumentSize; }
            set
            {
                _argumentSize = value;
                _arguementData = new byte[value];
            }
        }

        public int SendSize
        {
            get { return _sendSize; }
            set { _sendSize = value; }
        }

        public virtual byte[] ToByteArray(object dataValue = null)
        {
            SetChannelAndDirectionArguments();
            if (dataValue != null)
                SetValueInByteArray(dataValue);

            // Example with SendSize 11, ArgumentSize 2 and PayloadSize 4: bytes 0–1 are 0x00 and
            // 0x0B, 2–3 the command, 4–5 the arguments, 6–9 the payload and 10 the checksum.
            byte[] message = new byte[_sendSize];
            message[0] = 0x00;
            message[1] = Convert.ToByte(_sendSize);

            byte[] CommandHighAndLow = FormatCommandHighAndLow(_commandHigh, _commandLow);
            message[2] = CommandHighAndLow[0];
            message[3] = CommandHighAndLow[1];

            if ((_sendSize > COMMAND_WITHOUT_ARGUEMENT_SIZE) && (_argumentSize > 0))
            {
                Array.Copy(_arguementData, 0, message, COMMAND_WITHOUT_ARGUEMENT_SIZE - 1, _argumentSize);
            }

            // For a read frame with SendSize 7 and two arguments, 7 is not above 7, so no payload
            // is copied. SendSize must be at least 5 + ArgumentSize + PayloadSize, or the copy
            // throws or the checksum overwrites payload.
            if (_sendSize > COMMAND_WITHOUT_ARGUEMENT_SIZE + _argumentSize)
            {
                Array.Copy(_payloadData, 0, message, COMMAND_WITHOUT_ARGUEMENT_SIZE - 1 + _argumentSize, _payloadSize);
            }
            // The checksum is computed over the full buffer while its last byte is still zero.
            var validCheckSum = ChecksumOperations.ConvertChecksumToValidByte(ChecksumOperations.CalculateChecksum(message));
            message[_sendSize - 1] = validCheckSum;
            return message;
        }

        /// <summary>
        /// Profile goes to slot 0 and Direction to slot 1, so ArgumentSize must be at least 1 or 2
        /// respectively or the write throws IndexOutOfRangeException.
        /// </summary>
        private void SetChannelAndDirectionArguments()
        {
            ISupportProfile channelInterface = this as ISupportProfile;
            ISupportDirection directionInterface = this as ISupportDirection;
            if (channelInterface != null)
            {
                this._arguementData[0] = channelInterface.Profile;
            }
            if (directionInterface != null)
            {
                this._arguementData[1] = directionInterface.Direction;
            }
        }

        /// <summary>
        /// Each code passes through two hex digits, so 0x21 gives "21" and back 0x21; a value above
        /// 0xFF or a negative one yields more digits and byte.Parse throws OverflowException.
        /// </summary>
        private byte[] FormatCommandHighAndLow(int _commandHigh, int _commandLow)
        {
            string high = _commandHigh.ToString("X2");
            string low = _commandLow.ToString("X2");

            return new byte[] { byte.Parse(high, System.Globalization.NumberStyles.HexNumber), byte.Parse(low, System.Globalization.NumberStyles.HexNumber) };
        }

        private void SetValueInByteArray(object dataValue)
        {
            string hexEquivalent = ConvertDataValueToHexEquivalent(dataValue);

            // Right-aligns the value big-endian: int 500 is "1F4", padded to "01F4", two pairs, so
            // a four-byte payload becomes 00 00 01 F4. With more pairs than payload bytes the
            // padding count goes negative and only the leading pairs are kept.
            int totalHexPairs = hexEquivalent.Length / 2;

            int totalZeroPaddings = _payloadSize - totalHexPairs;
            int dataValueArrayStartingIndex = 0;

            for (int i = 0; i < _payloadSize; i++)
            {
                if (i < totalZeroPaddings)
                {
                    _payloadData[i] = 0x00;
                    continue;
                }
                var currentSetPair = hexEquivalent.Substring(dataValueArrayStartingIndex, 2);
                _payloadData[i] = byte.Parse(currentSetPair, System.Globalization.NumberStyles.HexNumber);
                dataValueArrayStartingIndex += 2;
            }
        }

        private string ConvertDataValueToHexEquivalent(object dataValue)
        {
            string convertedValue = string.Empty;
            // Negative ints format as eight two's-complement digits; any type other than int, uint
            // or string yields an empty string and an all-zero payload.
            if (dataValue.GetType() == typeof(int))
            {
                int originalValue = (int)dataValue;
                convertedValue = AddZeroPaddingToHexValue(originalValue.ToString("X2"));
            }
            else if (dataValue.GetType() == typeof(uint))
            {
                uint originalValue = (uint)dataValue;
                convertedValue = AddZeroPaddingToHexValue(originalValue.ToString("X2"));
            }
            else if (dataValue.GetType() == typeof(string))
            {
                // Each character becomes one ASCII byte, so "AB" becomes "4142"; non-ASCII
                // characters are replaced by '?'.
                byte[] bytes = System.Text.Encoding.ASCII.GetBytes(dataValue.ToString());
                foreach (byte b in bytes)
                {
                    convertedValue += AddZeroPaddingToHexValue(b.ToString("X2"));
                }
            }
            return convertedValue;
        }

        private string AddZeroPaddingToHexValue(string hexValue)
        {
            // Odd-length hex would misalign the pairs read in SetValueInByteArray, so one leading
            // zero is added.
            if (hexValue.Length % 2 == 1)//odd
            {
                hexValue = "0" + hexValue;
            }
            return hexValue;
        }

        public virtual object ConvertReturnValue(byte[] responseBuffer)
        {
            // Passes the whole reply along with the payload size; interpretation is left to the
            // converter.
            return this.returnValueConverter.ConvertValue(responseBuffer, _payloadSize);
        }
    }
}
