/*
 * Abstract base for a device command that serializes itself into a frame and decodes its reply.
 * The constructor runs the derived InitializeProperties, so whatever that method sets exists
 * before any derived constructor body runs. ToByteArray fills the argument bytes, packs an
 * optional value into the payload, lays out the frame and writes the checksum last.
 * ConvertReturnValue then hands a reply to returnValueConverter, which is NullConverter unless a
 * subclass replaces it.
 */
using PICFirmwareCommunication.Checksum;
using System;
using System.Text;
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.QIACommandSet
{
    abstract class QIACommand
    {
        /// <summary>
        /// A bare frame is five bytes: two start bytes, two command bytes and one checksum byte.
        /// </summary>
        public const int COMMAND_WITHOUT_ARGUEMENT_SIZE = 5;

        public abstract void InitializeProperties();

        public int ReceiveSize { get; set; }

        public int SetReceiveSize { get; set; }


        #region Contructors
        public QIACommand()
        {
            this.InitializeProperties();
        }
        #endregion

        #region Private Fields
        protected int _commandHigh;
        protected int _commandLow;        
        protected byte[] _payloadData;
        protected byte[] _arguementData;
        protected PayloadValueConverter returnValueConverter = new NullConverter();
        #endregion

        #region Properties
        int _argumentSize;
        int _payloadSize;
        int _sendSize;

        protected int PayloadSize
        {
            get { return _payloadSize; }
            // Setting the size replaces the buffer with a zeroed one, so set the size before
            // writing payload bytes. ArgumentSize behaves the same way for argument bytes.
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
        
        #endregion

        #region Public Methods

        public virtual byte[] ToByteArray(object dataValue = null)
        {
            // This runs on every call, so profile and direction bytes are refreshed from the
            // current properties. A command implementing ISupportDirection needs ArgumentSize of
            // at least two.
            SetChannelAndDirectionArguments();

            // Payload bytes persist in the payload buffer, so a value packed by one call is sent
            // again by later calls that pass no value.
            if (dataValue != null)
            {
                SetValueInByteArray(dataValue);
            }

            var byteArray = new byte[_sendSize];
            
            byteArray[0] = 0x00; // Start Frame HIGH (2 bytes, 16 bits) 
            byteArray[1] = Convert.ToByte(_sendSize); // Start Frame LOW (2 bytes, 16 bits) 

            var commandHighAndLow = FormatCommandHighAndLow(_commandHigh, _commandLow);
            byteArray[2] = commandHighAndLow[0];
            byteArray[3] = commandHighAndLow[1];

            if (_sendSize > COMMAND_WITHOUT_ARGUEMENT_SIZE)
            {
                if (_argumentSize > 0)
                {
                    Array.Copy(_arguementData, 0, byteArray, 4, _argumentSize);
                }
            }

            // The payload follows the arguments at offset 4 plus ArgumentSize. For example, with
            // SendSize 9, ArgumentSize 2 and payload 2, bytes 6 and 7 hold the payload and byte 8
            // the checksum.
            if (_sendSize > (COMMAND_WITHOUT_ARGUEMENT_SIZE + _argumentSize))
            {
                Array.Copy(_payloadData, 0, byteArray, 4 + _argumentSize, _payloadSize);
            }

            // The checksum is computed over the whole buffer while its last byte is still zero,
            // and is then written into that last byte.
            var checksum = ChecksumOperations.ConvertChecksumToValidByte(ChecksumOperations.CalculateChecksum(byteArray));
            byteArray[_sendSize - 1] = checksum;

            return byteArray;
        }

        private void SetChannelAndDirectionArguments()
        {
            var profileCommand = this as ISupportProfile;
            var directionCommand = this as ISupportDirection;

            if (profileCommand != null)
            {
                _arguementData[0] = profileCommand.Profile;
            }

            if (directionCommand != null)
            {
                _arguementData[1] = directionCommand.Direction;
            }
        }

        private Byte[] FormatCommandHighAndLow(int _commandHigh, int _commandLow)
        {
            // Formatting as two hex digits and parsing back yields the same value for inputs up to
            // 255; larger values produce more digits and byte.Parse throws.
            string _high = _commandHigh.ToString("X2");
            string _low = _commandLow.ToString("X2");

            return new byte[] { byte.Parse(_high, System.Globalization.NumberStyles.HexNumber), byte.Parse(_low, System.Globalization.NumberStyles.HexNumber) };
        }

        private void SetValueInByteArray(object dataValue)
        {
            var hexValue = ConvertDataValueToHexEquivalent(dataValue);
            // Every two hex digits make one byte, and the value is right-aligned in the payload
            // with leading zero bytes, so int 0x1234 with payload 4 gives 00 00 12 34. A value
            // wider than the payload keeps only its leading bytes.
            var valueSize = hexValue.Length / 2;
            var valuePadding = _payloadSize - valueSize;

            int payloadIndex = 0;
            for (int dataIndex = 0; dataIndex < _payloadSize; dataIndex++)
            {
                if (dataIndex < valuePadding)
                {
                    _payloadData[dataIndex] = 0x00;
                }
                else
                {
                    var hexByte = hexValue.Substring(payloadIndex, 2);
                    _payloadData[dataIndex] = byte.Parse(hexByte, System.Globalization.NumberStyles.HexNumber);
                    payloadIndex += 2;
                }
            }
        }

        private string ConvertDataValueToHexEquivalent(object dataValue)
        {
            var dataValueAsHex = string.Empty;
            // Only int, uint and string are encoded. Any other type yields an empty string, which
            // fills the payload with zeros. A negative int formats as eight two's-complement
            // digits, so -1 becomes FFFFFFFF.
            if (dataValue.GetType() == typeof(int))
            {
                var dataValueAsInt = (int)dataValue;
                dataValueAsHex = AddZeroPaddingToHexValue(dataValueAsInt.ToString("X2"));
            }
            else if (dataValue.GetType() == typeof(uint))
            {
                var dataValueAsUint = (uint)dataValue;
                dataValueAsHex = AddZeroPaddingToHexValue(dataValueAsUint.ToString("X2"));
            }
            else if (dataValue.GetType() == typeof(string))
            {
                var bytes = Encoding.ASCII.GetBytes(dataValue.ToString());
                foreach (var item in bytes)
                {
                    dataValueAsHex += AddZeroPaddingToHexValue(item.ToString("X2"));
                }
            }

            return dataValueAsHex;
        }

        private string AddZeroPaddingToHexValue(string hexValue)
        {
            if (hexValue.Length % 2 == 1)
            {
                hexValue = "0" + hexValue;
            }
            return hexValue;
        }

        #endregion

        public virtual object ConvertReturnValue(byte[] responseBuffer)
        {
            return returnValueConverter.ConvertValue(responseBuffer, _payloadSize);
        }
    }
}
