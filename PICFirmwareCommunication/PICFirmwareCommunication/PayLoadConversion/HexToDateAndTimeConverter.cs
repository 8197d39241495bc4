namespace PICFirmwareCommunication.PayLoadConversion
{
    class HexToDateAndTimeConverter : PayloadValueConverter
    {
        /// <summary>
        /// Expects bytes in the order day, month, year, hour, minute, second, starting at length
        /// minus payload minus 1. The year is one byte, padded like the others, so 1,2,8,4,5,6
        /// gives "01/02/08 04:05:06".
        /// </summary>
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
            string year_s = year.ToString().PadLeft(2, '0');

            string hour_s = hour.ToString().PadLeft(2, '0');
            string minute_s = minute.ToString().PadLeft(2, '0');
            string second_s = second.ToString().PadLeft(2, '0');


            return day_s + "/" + month_s + "/" + year_s + " " + hour_s + ":" + minute_s + ":" + second_s;
        }
    }
}
