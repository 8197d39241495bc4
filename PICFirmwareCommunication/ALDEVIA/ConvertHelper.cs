using PICFirmwareCommunication.Command.QIACommandSet.DeviceCommands;
using PICFirmwareCommunication.PayLoadConversion;
using System;
using System.Reflection.Emit;
using System.Text;

namespace ALDEVIA
{
    internal static class ConvertHelper
    {
        #region ConvertToHexString
        /// <summary>
        /// A helper method to convert byte array to a hexadecimal string
        /// </summary>
        /// <param name="byteArray">The byte array to be converted</param>
        /// <returns>String of Hexadecimal values</returns>
        internal static string ConvertToHexString(byte[] byteArray)
        {
            // Each byte is written as two hex digits plus a space, so the result is three
            // characters per byte and has a trailing space.
            var hex = new StringBuilder(byteArray.Length * 2);
            foreach (var val in byteArray)
            {
                hex.AppendFormat("{0:X2} ", val);
            }
            return hex.ToString();
        }
        #endregion
        /// <summary>
        /// Returns -1 when the text is not a valid integer, so a real -1 cannot be told apart from
        /// a failed parse.
        /// </summary>
        internal static int ParseIntegerString(string intString)
        {
            if (!Int32.TryParse(intString, out int result))
            {
                return -1;
            }
            return result;
        }
        /// <summary>
        /// Returns 0 when the text is not a valid unsigned integer, so a real 0 cannot be told
        /// apart from a failed parse.
        /// </summary>
        internal static UInt32 ParseUintString(string intString)
        {
            if (!UInt32.TryParse(intString, out UInt32 result))
            {
                return 0;
            }
            return result;
        }
    }
}
