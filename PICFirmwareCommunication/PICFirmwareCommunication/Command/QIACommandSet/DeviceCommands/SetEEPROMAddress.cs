/*
 * Defines the command with code bytes 0x02, 0x08, which sends a 16-bit EEPROM address as two
 * argument bytes, high byte first.
 */
namespace PICFirmwareCommunication.Command.QIACommandSet.DeviceCommands {
    internal class SetEEPROMAddress : CommandBase {
        public int MemoryAddress { get; set; }

        public override void InitializeProperties() {
            this._commandHigh = 0x02;
            this._commandLow = 0x08;
            this.SendSize = 8;
            this.ReceiveSize = 5;
            this.PayloadSize = 1;
            this.ArgumentSize = 2;
        }

        /// <summary>
        /// The address is formatted as hex and padded to four digits, so 0x1A3 becomes 01A3 and is
        /// sent as 0x01 then 0xA3. For values above 0xFFFF the split no longer lines up with two
        /// bytes, and the low-byte parse can overflow.
        /// </summary>
        public override byte[] ToByteArray() {
            var twoByteString = this.FormatHexString(this.MemoryAddress.ToString("X2"));
            byte highByte = byte.Parse(twoByteString.Substring(0, 2), System.Globalization.NumberStyles.HexNumber);
            byte lowByte = byte.Parse(twoByteString.Substring(2), System.Globalization.NumberStyles.HexNumber);
            this._arguementData[0] = highByte;
            this._arguementData[1] = lowByte;
            return base.ToByteArray();
        }

        /// <summary>
        /// Left-pads with zeros up to four characters; longer strings are returned unchanged.
        /// </summary>
        private string FormatHexString(string str) {
            var length = str.Length;
            var fillingZeroString = string.Empty;
            var fillingHowManyZeros = 4 - length;
            for (var index = 0; index < fillingHowManyZeros; index++) {
                fillingZeroString = "0" + fillingZeroString;
            }
            fillingZeroString += str;
            return fillingZeroString;
        }
    }
}
