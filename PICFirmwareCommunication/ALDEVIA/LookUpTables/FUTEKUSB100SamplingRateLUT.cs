/*
 * Translates sampling-rate codes into rate text for this table.
 */
using System.Collections.Generic;

namespace ALDEVIA.LookUpTables
{
    class FUTEKUSB100SamplingRateLUT : CommonLookUpTable
    {
        protected override Dictionary<int, string> CreateEntries()
        {
            // Only codes 0-5, 8, 10 and 12 are present; the texts repeat, so reverse lookup of "5"
            // or "10" returns just one key.
            return new Dictionary<int, string>()
            {
                { (int)0, "5" },
                { (int)1, "10" },
                { (int)2, "5" },
                { (int)3, "10" },
                { (int)4, "5" },
                { (int)5, "10" },
                { (int)8, "5" },
                { (int)10, "5" },
                { (int)12, "5" },
            };
        }
    }
}
