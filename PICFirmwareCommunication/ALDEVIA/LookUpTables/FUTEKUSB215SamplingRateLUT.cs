/*
 * Translates sampling-rate codes 0 to 11 into rate text, rising from 5 to 300.
 */
using System.Collections.Generic;

namespace ALDEVIA.LookUpTables
{
    class FUTEKUSB215SamplingRateLUT : CommonLookUpTable
    {
        protected override Dictionary<int, string> CreateEntries()
        {
            // Codes 12 and above read back as "Invalid"; each text is unique, so every rate string
            // maps back to exactly one code.
            return new Dictionary<int, string>()
            {
                { (int)0, "5" },
                { (int)1, "10" },
                { (int)2, "15" },
                { (int)3, "20" },
                { (int)4, "25" },
                { (int)5, "30" },
                { (int)6, "50" },
                { (int)7, "60" },
                { (int)8, "100" },
                { (int)9, "150" },
                { (int)10, "200" },
                { (int)11, "300" }
            };
        }
    }
}
