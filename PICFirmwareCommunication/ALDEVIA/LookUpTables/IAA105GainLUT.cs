/*
 * Maps gain codes 0 to 3 to gain values stored as text, falling from 1916.9 to 200. Code 255 gives
 * "Invalid Range" instead of a number.
 */
using System.Collections.Generic;

namespace ALDEVIA.LookUpTables
{
    class IAA105GainLUT : CommonLookUpTable
    {
        protected override Dictionary<int, string> CreateEntries()
        {
            return new Dictionary<int, string>
            {
                { 0, "1916.9" },
                { 1, "1520.42" },
                { 2, "596.78" },
                { 3, "200" },
                { 255, "Invalid Range" }
            };
        }
    }
}
