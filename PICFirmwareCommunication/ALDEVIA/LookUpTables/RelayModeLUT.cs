/*
 * Maps relay mode codes 0 to 3 to mode names, with 0 meaning off. Code 255 also reads as "Off",
 * matching code 0.
 */
using System.Collections.Generic;

namespace ALDEVIA.LookUpTables
{
    class RelayModeLUT: CommonLookUpTable
    {
        protected override Dictionary<int, string> CreateEntries()
        {
            return new Dictionary<int, string>
            {
                { 0, "Off" },
                { 1, "Latch Mode" },
                { 2, "Non-Latch Mode" },
                { 3, "Hysteresis Mode" },
                { 255, "Off" }
            };
        }
    }
}
