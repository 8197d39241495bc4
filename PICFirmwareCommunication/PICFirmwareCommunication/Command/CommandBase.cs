/*
 * Builds the outgoing byte frame for a firmware command and passes replies to a per-command
 * converter. Each subclass sets its command bytes, sizes and converter in InitializeProperties,
 * which the constructor calls. Callers then set arguments and a payload value, and call
 * ToByteArray. That method fills in the interface-driven arguments and encodes the payload value
 * into bytes. It then lays out 00, length, command high, command low, arguments, payload and a
 * trailing checksum.
 */
using PICFirmwareCommunication.Checksum;
using PICFirmwareCommunication.PayLoadConversion;
using System;
using System.Globalization;
using System.Text;

namespace PICFirmwareCommunication.Command
{
    internal abstract class CommandBase
    {
        /// <summary>
        /// Frame length with neither arguments nor payload: the 0x00 byte, the length byte, two
        /// command bytes and the checksum.
        /// </summary>
        public const int COMMAND_WITHOUT_ARGUEMENT_SIZE = 5;

        protected int _commandHigh;
        protected int _commandLow;
        protected byte[] _payloadData;
        protected byte[] _arguementData;
        private int _argumentSize = 0;
        private int _payloadSize = 0;
        private int _sendSize;

        /// <summary>
        /// Runs from the base constructor, before any subclass constructor body. Base field
        /// initializers have already run, so a converter or PayloadValue set here replaces the
        /// NullConverter and 0 defaults.
        /// </summary>
        public abstract void InitializeProperties();

        public int ReceiveSize { get; set; }

        protected PayloadValueConverter returnValueConverter = new NullConverter();
        protected object PayloadValue { get; set; } = 0;

        public CommandBase()
        {
            InitializeProperties();
        }

        protected int PayloadSize
        {
            get { return _payloadSize; }
            // Each set allocates a new zeroed buffer of that length, discarding earlier payload
            // bytes.
            set
            {
                _payloadSize = value;
                _payloadData = new byte[value];
            }
        }

        protected int ArgumentSize
        {
            get { return _argumentSize; }
            // Each set allocates a new zeroed argument buffer. Until it is set, the buffer is
            // null.
            set
            {
                _argumentSize = value;
                _arguementData = new byte[value];
            }
        }

        public int SendSize
        {
            get { return _sendSize; }
            protected set { _sendSize = value; }
        }

        /// <summary>
        /// Example: SendSize 7, ArgumentSize 2 and PayloadSize 4 give 00 07 hi lo a0 a1 checksum.
        /// The payload is encoded but not sent, because 7 is not greater than 5 + 2.
        /// </summary>
        public virtual byte[] ToByteArray()
        {
            SetChannelAndDirectionArguments();

            if (PayloadSize > 0)
            {
                SetValueInByteArray();
            }

            byte[] commandData = new byte[_sendSize];

            commandData[0] = 0x00;
            // Convert.ToByte throws OverflowException if SendSize exceeds 255.
            commandData[1] = Convert.ToByte(_sendSize);

            //Format command high and low into hex format
            byte[] commandHighAndLow = FormatCommandHighAndLow(_commandHigh, _commandLow);
            commandData[2] = commandHighAndLow[0];
            commandData[3] = commandHighAndLow[1];

            //copy the command argument into the send byte array
            if (_sendSize > COMMAND_WITHOUT_ARGUEMENT_SIZE && _argumentSize > 0)
            {
                Array.Copy(_arguementData, 0, commandData, 4, _argumentSize);
            }

            if (_sendSize > (COMMAND_WITHOUT_ARGUEMENT_SIZE + _argumentSize))
            {
                //copy the payload value into the send byte array
                Array.Copy(_payloadData, 0, commandData, 4 + _argumentSize, _payloadSize);
            }

            // The checksum is computed over the whole frame while its last byte is still zero,
            // then stored in that byte.
            byte checksum = ChecksumOperations.ConvertChecksumToValidByte(ChecksumOperations.CalculateChecksum(commandData));

            commandData[_sendSize - 1] = checksum;

            return commandData;
        }

        private void SetChannelAndDirectionArguments()
        {
            // A profile overrides a channel in argument byte 0, and direction takes byte 1 ahead
            // of point. This runs after any subclass override has filled the arguments, so these
            // values win.
            ISupportProfile supportProfile = this as ISupportProfile;
            ISupportDirection supportDirection = this as ISupportDirection;
            ISupportPoint supportPoint = this as ISupportPoint;
            ISupportChannel supportChannel = this as ISupportChannel;

            if (supportChannel != null)
            {
                _arguementData[0] = (byte)supportChannel.Channel;
            }

            if (supportProfile != null)
            {
                _arguementData[0] = supportProfile.Profile;
            }

            if (supportDirection != null)
            {
                _arguementData[1] = supportDirection.Direction;
            }

            else if (supportPoint != null)
            {
                _arguementData[1] = supportPoint.Point;
            }
        }

        /// <summary>
        /// Positions 0 and 1 are rewritten in ToByteArray for commands implementing the channel,
        /// profile, direction or point interfaces.
        /// </summary>
        public void SetCustomArguementData(int position, byte data)
        {
            _arguementData[position] = data;
        }

        /// <summary>
        /// The X2 round trip returns the same byte for 0 to 255. Larger values give more than two
        /// digits, and byte.Parse throws OverflowException.
        /// </summary>
        private byte[] FormatCommandHighAndLow(int _commandHigh, int _commandLow)
        {
            //Convert high and low into Hex
            string commandHighHex = _commandHigh.ToString("X2");
            string commandLowHex = _commandLow.ToString("X2");

            //Convert hex string into byte
            byte _commandHighByte = byte.Parse(commandHighHex, NumberStyles.HexNumber);
            byte _commandLowByte = byte.Parse(commandLowHex, NumberStyles.HexNumber);

            return new byte[] { _commandHighByte, _commandLowByte, };
        }

        /// <summary>
        /// Right-aligns the value and fills the unused leading bytes with zeros. Example:
        /// PayloadSize 4 and int 0x1234 give hex "1234", two zero bytes, then 12 34. A byte[] value
        /// replaces the buffer as is.
        /// </summary>
        private void SetValueInByteArray()
        {
            if (PayloadValue.GetType() == typeof(byte[]))
            {
                _payloadData = (byte[])PayloadValue;
                return;
            }

            string hexValue = ConvertPayloadValueToHexEquivalent();

            int numberOfBytesContainingValue = hexValue.Length / 2;
            int numberOfZerosToAppend = _payloadSize - numberOfBytesContainingValue;
            int stringPosition = 0;

            for (int i = 0; i < _payloadSize; i++)
            {
                if (i < numberOfZerosToAppend)
                {
                    _payloadData[i] = 0x00;
                }
                else
                {
                    string hexByteString = hexValue.Substring(stringPosition, 2);
                    _payloadData[i] = byte.Parse(hexByteString, NumberStyles.HexNumber);
                    stringPosition += 2;
                }
            }
        }

        /// <summary>
        /// Ints, bytes, uints and strings come out most significant digit first. A float gives
        /// BitConverter's bytes in the machine's byte order. Any other type yields an empty string,
        /// leaving all payload bytes zero.
        /// </summary>
        private string ConvertPayloadValueToHexEquivalent()
        {
            string hexEquivalent = string.Empty;
            if (PayloadValue.GetType() == typeof(int))
            {
                int intValue = (int)PayloadValue;
                hexEquivalent = AddZeroPaddingToHexValue(intValue.ToString("X2"));
            }

            else if (PayloadValue.GetType() == typeof(byte))
            {
                byte byteValue = (byte)PayloadValue;
                hexEquivalent = AddZeroPaddingToHexValue(byteValue.ToString("X2"));
            }
            else if (PayloadValue.GetType() == typeof(uint))
            {
                uint uintValue = (uint)PayloadValue;
                hexEquivalent = AddZeroPaddingToHexValue(uintValue.ToString("X2"));
            }
            else if (PayloadValue.GetType() == typeof(float))
            {
                hexEquivalent = BitConverter.ToString(BitConverter.GetBytes((float)PayloadValue)).Replace("-", "");
            }
            else if (PayloadValue.GetType() == typeof(string))
            {
                var asciiValues = Encoding.ASCII.GetBytes(PayloadValue.ToString());
                foreach (var value in asciiValues)
                {
                    hexEquivalent += AddZeroPaddingToHexValue(value.ToString("X2"));
                }
            }
            return hexEquivalent;
        }

        /// <summary>
        /// Keeps hex pairs aligned, e.g. "123" becomes "0123" and parses as 01 23.
        /// </summary>
        private string AddZeroPaddingToHexValue(string hexValue)
        {
            if (hexValue.Length % 2 == 1)
            {
                hexValue = "0" + hexValue;
            }
            return hexValue;
        }

        public virtual object ConvertReturnValue(byte[] responseBuffer)
        {
            return returnValueConverter.ConvertValue(responseBuffer, _payloadSize);
        }

        /// <summary>
        /// The runtime type of the stored value picks the encoding in ToByteArray, so a short or
        /// long matches no branch and encodes as zeros.
        /// </summary>
        public void SetPayloadValue<T>(T value)
        {
            PayloadValue = value;
        }
    }
}
