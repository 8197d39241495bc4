/*
 * Sends opcode 0x01/0x08 with three argument bytes: the high and low bytes of MemoryAddress, then
 * a byte count. The expected reply is that count plus five bytes, returned through ByteArray.
 */
using PICFirmwareCommunication.PayLoadConversion;

namespace PICFirmwareCommunication.Command.QIACommandSet.DeviceCommands
{
    internal class GetEEPROMAddress : CommandBase
    {
        public override void InitializeProperties()
        {
            _commandHigh = 0x01;
            _commandLow = 0x08;
            SendSize = 8;
            ReceiveSize = 6;
            PayloadSize = 1;
            ArgumentSize = 3;
            returnValueConverter = new PICFirmwareCommunication.PayLoadConversion.ByteArray();
        }

        /// <summary>
        /// Keeps the reply size tied to the count; for example, a size of 16 gives a ReceiveSize of
        /// 21. Call this before ToByteArray so that the count byte sent matches.
        /// </summary>
        public void SetPayloadSize(int size)
        {
            PayloadSize = size;
            ReceiveSize = PayloadSize + 5;
        }

        public int MemoryAddress { set; get; }

        public override byte[] ToByteArray()
        {
            //XXXX string can't be changed into uint
            string t = FormatHexString(MemoryAddress.ToString("X2"));

            var upperHex = byte.Parse(t.Substring(0, 2), System.Globalization.NumberStyles.HexNumber); //Get the first 2 XX of XXXX
            var lowerHex = byte.Parse(t.Substring(2), System.Globalization.NumberStyles.HexNumber); // Get the second XX of XXXX;
            _arguementData[0] = upperHex;
            _arguementData[1] = lowerHex;
            // The count byte comes from PayloadSize, and the cast keeps only the low eight bits of
            // values above 255.
            _arguementData[2] = (byte)this.PayloadSize;
            return base.ToByteArray();
        }

        /// <summary>
        /// Left-pads with zeros to four characters, so "1A3" becomes "01A3" and splits into 0x01
        /// and 0xA3. Negative addresses, or addresses above 0xFFFF, give longer strings, and
        /// byte.Parse of the longer tail then throws OverflowException.
        /// </summary>
        string FormatHexString(string str)
        {
            int strLength = str.Length;
            string ss = string.Empty;

            for (int i = 4 - strLength, j = 0; j < i; j++)
            {
                ss = "0" + ss;
            }
            ss += str;

            return ss;
        }
    }
}
