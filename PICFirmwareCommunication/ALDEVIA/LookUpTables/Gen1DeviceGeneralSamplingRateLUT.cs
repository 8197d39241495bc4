/*
 * Maps sampling rate codes 4 to 9 to rate text from 10 to 9600. Codes 0 to 3 have no entry, and
 * 255 repeats the "10" of code 4.
 */
using System.Collections.Generic;

namespace ALDEVIA.LookUpTables
{
    class Gen1DeviceGeneralSamplingRateLUT : CommonLookUpTable
    {
        protected override Dictionary<int, string> CreateEntries()
        {
            return new Dictionary<int, string>
                {
                    { 4, "10" },
                    { 5, "60" },
                    { 6, "100" },
                    { 7, "1000" },
                    { 8, "4800" },
                    { 9, "9600" },
                    { 255, "10" },
                };
        }
    }
}
