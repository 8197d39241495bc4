/*
 * Maps offset output range codes 2, 3 and 8 to voltage range text. Other codes below 255 have no
 * entry, and 255 gives "Invalid Range".
 */
using System.Collections.Generic;

namespace ALDEVIA.LookUpTables
{
    class IAA105OffsetOutputRangeLUT : CommonLookUpTable
    {
        protected override Dictionary<int, string> CreateEntries()
        {
            return new Dictionary<int, string>
            {
                { 2, "-10V - +10V" },
                { 3, "-6V - +6V" },
                { 8, "0V - 10V" },
                { 255, "Invalid Range" }
            };
        }
    }
}
