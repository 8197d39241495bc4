/*
 * Translates sampling-rate codes 0 to 15 into rate text, rising from 2.5 to 15000.
 */
using System.Collections.Generic;

namespace ALDEVIA.LookUpTables
{
    class FUTEKUSB230SamplingRateLUT : CommonLookUpTable
    {
        protected override Dictionary<int, string> CreateEntries()
        {
            // Codes 14 and 15 both read "15000", so DetermineKeyFromValue returns only one of them
            // for that text and GetEntryValues lists it twice.
            return new Dictionary<int, string>()
            {
                {(int)0, "2.5" },
                {(int)1, "5" },
                {(int)2, "10" },
                {(int)3, "15" },
                {(int)4, "25" },
                {(int)5, "30" },
                {(int)6, "50" },
                {(int)7, "60" },
                {(int)8, "100" },
                {(int)9, "500" },
                {(int)10, "1000" },
                {(int)11, "2000" },
                {(int)12, "3750" },
                {(int)13, "7500" },
                {(int)14, "15000" },
                {(int)15, "15000" }
            };
        }
    }
}
