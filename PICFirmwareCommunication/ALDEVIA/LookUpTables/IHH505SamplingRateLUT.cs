/*
 * Maps sampling rate codes 0 to 11 to rate text from 2.5 to 4800.
 * DeviceUSB225StandardSamplingRateLUT has the same first twelve entries, but here code 255 gives
 * "100", the rate of code 7.
 */
using System.Collections.Generic;

namespace ALDEVIA.LookUpTables
{
    public class IHH505SamplingRateLUT : CommonLookUpTable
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
                    { 255, "100" }
                };
        }
    }
}
