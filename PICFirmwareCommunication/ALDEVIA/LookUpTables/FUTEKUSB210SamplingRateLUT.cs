/*
 * Translates sampling-rate codes 0 to 15 into rate text, rising from 2.5 to 1000.
 */
using System.Collections.Generic;

namespace ALDEVIA.LookUpTables
{
    class FUTEKUSB210SamplingRateLUT : CommonLookUpTable
    {
        protected override Dictionary<int, string> CreateEntries()
        {
            // Texts are bare numbers with no unit, and DetermineKeyFromValue needs an exact match,
            // so "2.5" resolves to code 0 but "2.50" throws ArgumentException.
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
                { (int)10, "200" },
                { (int)11, "250" },
                { (int)12, "300" },
                { (int)13, "500" },
                { (int)14, "750" },
                { (int)15, "1000" }
            };
        }
    }
}
