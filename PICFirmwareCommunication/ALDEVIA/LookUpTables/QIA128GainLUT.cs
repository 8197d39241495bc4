/*
 * Maps gain codes 0 to 9 to powers of two stored as text, so code n gives 2 to the power n. For
 * example, 3 gives 8 and 9 gives 512.
 */
using System.Collections.Generic;

namespace ALDEVIA.LookUpTables
{
    class QIA128GainLUT : CommonLookUpTable
    {
        protected override Dictionary<int, string> CreateEntries()
        {
            return new Dictionary<int, string>
            {
                { 0, "1" },
                { 1, "2" },
                { 2, "4" },
                { 3, "8" },
                { 4, "16" },
                { 5, "32" },
                { 6, "64" },
                { 7, "128" },
                { 8, "256" },
                { 9, "512" }
            };
        }
    }
}
