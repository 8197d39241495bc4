/*
 * Computes and checks a position-weighted packet checksum that is stored in a packet's last byte.
 */
using ALDEVIA;
using PICFirmwareCommunication.CommonEnums;

namespace PICFirmwareCommunication.Checksum {
    internal static class ChecksumOperations {
        /// <summary>
        /// Sums every byte except the last, each multiplied by its 1-based position; bytes 0x02 and
        /// 0x03 followed by the checksum byte give 2*1 + 3*2 = 8.
        /// </summary>
        internal static int CalculateChecksum(byte[] commandByteArray) {
            int command_sum = 0;
            #region Checksum Calculation
            for (int index = 0; index < commandByteArray.Length - 1; index++) {
                command_sum += commandByteArray[index] * (index + 1);
            }
            #endregion

            return command_sum;
        }

        /// <summary>
        /// Keeps only the low byte by way of hex text: 0x1A3 formats as 1A3, is padded to 01A3, and
        /// is trimmed to A3.
        /// </summary>
        internal static byte ConvertChecksumToValidByte(int checksum) {
            string checksum_hexString = checksum.ToString("X2");
            if (checksum_hexString.Length % 2 != 0) {
                checksum_hexString = "0" + checksum_hexString;
            }
            checksum_hexString = checksum_hexString.Substring(checksum_hexString.Length - 2);
            return byte.Parse(checksum_hexString, System.Globalization.NumberStyles.HexNumber);
        }

        /// <summary>
        /// The buffer needs at least one byte, since its last byte is read as the expected
        /// checksum.
        /// </summary>
        public static CommonEnums.CommonEnums.ChecksumResult EnsurePacketValidity(byte[] inBuffer) {
            
                if (ChecksumOperations.ConvertChecksumToValidByte(ChecksumOperations.CalculateChecksum(inBuffer)) != inBuffer[inBuffer.Length - 1])
                {
                    return CommonEnums.CommonEnums.ChecksumResult.InvalidPacket;
                }
                
                return CommonEnums.CommonEnums.ChecksumResult.ValidPacket;
            
        }

    }
}
