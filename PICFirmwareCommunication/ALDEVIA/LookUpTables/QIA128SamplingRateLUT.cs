/*
 * Maps sampling rate codes 0 to 7 to rate text from 4 to 1300. Unlisted codes such as 255 have no
 * entry in this table.
 */
using System.Collections.Generic;

namespace ALDEVIA.LookUpTables
{
    class QIA128SamplingRateLUT: CommonLookUpTable
    {
        protected override Dictionary<int, string> CreateEntries()
        {
            return new Dictionary<int, string>
            {
                { 0, "4" },
                { 1, "20" },
                { 2, "50" },
                { 3,"100" },
                { 4,"200" },
                { 5,"500" },
                { 6,"850" },
                { 7,"1300" }
            };
        }
    }
}
