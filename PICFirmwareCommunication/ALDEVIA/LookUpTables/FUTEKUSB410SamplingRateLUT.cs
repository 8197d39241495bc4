/*
 * Translates sampling-rate codes 0 to 10 into rate text, rising from 2.5 to 200.
 */
using System.Collections.Generic;

namespace ALDEVIA.LookUpTables
{
    class FUTEKUSB410SamplingRateLUT : CommonLookUpTable
    {
        protected override Dictionary<int, string> CreateEntries()
        {
            // These eleven entries equal codes 0-10 of FUTEKUSB210SamplingRateLUT; codes 11 and
            // above read "Invalid".
            return new Dictionary<int, string>()
            {
                { (int)0, "2.5" },
                { (int)1, "10" },
                { (int)2, "20" },
                { (int)3, "25" },
                { (int)4, "30" },
                { (int)5, "50" },
                { (int)6, "60" },
                { (int)7, "80" },
                { (int)8, "100" },
                { (int)9, "150" },
                { (int)10, "200" }
            };
        }
    }
}
