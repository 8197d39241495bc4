/*
 * Maps offset output range codes 1 to 4, 7 and 8 to voltage range text. Code 4 is the uneven -2.5V
 * to +7.5V range, and 255 is invalid.
 */
using System.Collections.Generic;

namespace ALDEVIA.LookUpTables
{
    class QIA124OffsetOutputRangeLUT : CommonLookUpTable
    {
        protected override Dictionary<int, string> CreateEntries()
        {
            return new Dictionary<int, string>
            {
                { 1, "-10V - +10V" },
                { 2, "-5V - +5V" },
                { 3, "-3V - +3V" },
                { 4, "-2.5V - +7.5V" },
                { 7, "0V - 10V" },
                { 8, "0V - 5V" },
                { 255, "Invalid Range" }
            };
        }
    }
}
