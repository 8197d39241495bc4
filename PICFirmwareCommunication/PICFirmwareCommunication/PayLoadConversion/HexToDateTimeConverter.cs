/*
 * Formats six payload bytes, in the order day, month, year, hour, minute, second, as date and time
 * text. It reads from the payload start, one byte before length minus payload, and zero-pads every
 * field except the year.
 */
namespace PICFirmwareCommunication.PayLoadConversion
{
    class HexToDateTimeConverter : PayloadValueConverter
    {
        public override object ConvertValue(byte[] responseData, int payloadSize)
        {
            var commBufferSize = responseData.Length;

            var day = responseData[commBufferSize - payloadSize - 1];
            var month = responseData[commBufferSize - payloadSize];
            var year = responseData[commBufferSize - payloadSize + 1];

            var hour = responseData[commBufferSize - payloadSize + 2];
            var minute = responseData[commBufferSize - payloadSize + 3];
            var second = responseData[commBufferSize - payloadSize + 4];

            string day_s = day.ToString().PadLeft(2,'0');
            string month_s = month.ToString().PadLeft(2, '0');
            // The year is left unpadded, so year byte 8 gives "8" while hour byte 4 gives "04".
            // With bytes 1,2,8,4,5,6 the result is "01/02/8 04:05:06".
            string year_s = year.ToString();

            string hour_s = hour.ToString().PadLeft(2, '0');
            string minute_s = minute.ToString().PadLeft(2, '0');
            string second_s = second.ToString().PadLeft(2, '0');


            return day_s + "/" + month_s + "/" + year_s + " " + hour_s + ":" + minute_s + ":" + second_s;
        }
    }
}
