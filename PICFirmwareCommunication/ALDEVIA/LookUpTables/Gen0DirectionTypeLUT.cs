/*
 * Translates direction codes 0 to 5 into direction names for display.
 */
using System.Collections.Generic;

namespace ALDEVIA.LookUpTables
{
    class Gen0DirectionTypeLUT : CommonLookUpTable
    {
        protected override Dictionary<int, string> CreateEntries()
        {
            // Key 0xFF also reads "Compression", but GetEntryValues skips that key, so lists show
            // the name once.
            return new Dictionary<int, string>()
            {
                { 0, "Compression" },
                { 1, "Tension" },
                { 2, "Clockwise" },
                { 3, "CounterClockwise" },
                { 4, "Pressure" },
                { 5, "Vacuum" },
                { 0xFF, "Compression" },
            };
        }
    }
}
