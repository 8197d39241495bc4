/*
 * Translates sampling-rate codes 0 to 15 into rate text, rising from 5 to 4800.
 */
using System.Collections.Generic;

namespace ALDEVIA.LookUpTables
{
    class FUTEKUSB220SamplingRateLUT : CommonLookUpTable
    {
        protected override Dictionary<int, string> CreateEntries()
        {
            // Codes 0-8 match the FUTEKUSB215SamplingRateLUT entries; from code 9 the values
            // differ (300, 600, up to 4800), so the two tables cannot be swapped.
            return new Dictionary<int, string>()
            {
                {(int)0, "5" },
                {(int)1, "10" },
                {(int)2, "15" },
                {(int)3, "20" },
                {(int)4, "25" },
                {(int)5, "30" },
                {(int)6, "50" },
                {(int)7, "60" },
                {(int)8, "100" },
                {(int)9, "300" },
                {(int)10, "600" },
                {(int)11, "960" },
                {(int)12, "1200" },
                {(int)13, "1600" },
                {(int)14, "2400" },
                {(int)15, "4800" }
            };
        }
    }
}
