/*
 * Maps sampling rate codes 0 to 11 to rate text from 2.5 to 4800, and maps 255 to 2.5 like code 0.
 * The keys and text match IHH505SamplingRateLUT except for 255, which that table maps to "100".
 */
using System.Collections.Generic;

namespace ALDEVIA.LookUpTables
{
    public class DeviceUSB225StandardSamplingRateLUT : CommonLookUpTable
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
                    { 255, "2.5" }
                };
        }
    }
}
