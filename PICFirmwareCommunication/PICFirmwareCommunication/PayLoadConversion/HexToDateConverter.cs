/*
 * Formats three payload bytes as day/month/year text. Day and month are zero-padded to two digits
 * but the year is not, so bytes 1, 2, 8 give "01/02/8".
 */
using PICFirmwareCommunication.CommonEnums;
using PICFirmwareCommunication.UtilityClasses;

namespace PICFirmwareCommunication.PayLoadConversion
{
    class HexToDateConverter : PayloadValueConverter
    {
        public override object ConvertValue(byte[] responseData, int payloadSize)
        {
            var commBufferSize = responseData.Length;

            // The three bytes start one position before length minus payload, the same payload
            // start the other converters use.
            var day = responseData[commBufferSize - payloadSize - 1];
            var month = responseData[commBufferSize - payloadSize];
            var year = responseData[commBufferSize - payloadSize + 1];

            string day_s = day.ToString().PadLeft(2,'0');
            string month_s = month.ToString().PadLeft(2, '0');
            string year_s = year.ToString();

            return day_s + "/" + month_s + "/" + year_s;
        }
    }
}
