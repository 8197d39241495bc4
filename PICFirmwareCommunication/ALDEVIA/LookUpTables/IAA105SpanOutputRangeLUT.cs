/*
 * Maps span output range codes to voltage text: 8 is 0 to 5 V, 7 is 0 to 10 V, and 255 is invalid.
 */
using System.Collections.Generic;

namespace ALDEVIA.LookUpTables
{
    class IAA105SpanOutputRangeLUT : CommonLookUpTable
    {
        protected override Dictionary<int, string> CreateEntries()
        {
            return new Dictionary<int, string>
            {
                { 8, "0V - 5V" },
                { 7, "0V - 10V" },
                { 255, "Invalid Range" }
            };
        }
    }
}
