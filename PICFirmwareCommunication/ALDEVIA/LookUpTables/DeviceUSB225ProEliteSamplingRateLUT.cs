/*
 * Maps sampling rate codes 0 to 15 to rate text from 2.5 to 38400. Code 255 repeats the rate of
 * code 0. The first twelve entries match DeviceUSB225StandardSamplingRateLUT, and codes 12 to 15
 * extend it up to 38400.
 */
using System.Collections.Generic;

namespace ALDEVIA.LookUpTables
{
    public class DeviceUSB225ProEliteSamplingRateLUT : CommonLookUpTable
    {
        protected override Dictionary<int, string> CreateEntries()
        {
            return new Dictionary<int, string>
                {
                    { 0, "2.5" },
                    { 1, "5" },
                    { 2, "10" },
                    { 3, "16.6" },
                    { 4, "20" },
                    { 5, "50" },
                    { 6, "60" },
                    { 7, "100" },
                    { 8, "400" },
                    { 9, "1200" },
                    { 10, "2400" },
                    { 11, "4800" },
                    { 12, "7200" },
                    { 13, "14400" },
                    { 14, "19200" },
                    { 15, "38400" },
                    { 255, "2.5" }
                };
        }
    }
}
