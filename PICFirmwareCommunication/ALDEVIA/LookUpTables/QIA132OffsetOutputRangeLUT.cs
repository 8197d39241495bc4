/*
 * Holds only two entries: code 8, a 0 to 5 V range, and code 255, "Invalid Range". Any other code
 * has no entry.
 */
using System.Collections.Generic;

namespace ALDEVIA.LookUpTables
{
    class QIA132OffsetOutputRangeLUT : CommonLookUpTable
    {
        protected override Dictionary<int, string> CreateEntries()
        {
            return new Dictionary<int, string>
            {
              { 8," 0V -5V"},
              { 255,"Invalid Range"}
            };
        }
    }
}
