/*
 * Maps span code 8 to 0 to 5 V text, 7 to 0 to 10 V, and 255 to invalid. These are the same
 * entries as IAA105SpanOutputRangeLUT.
 */
using System.Collections.Generic;

namespace ALDEVIA.LookUpTables
{
    class QIA124SpanOutputRangeLUT : CommonLookUpTable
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
