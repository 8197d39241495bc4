/*
 * Maps sampling rate codes 0 to 9 to rate text from 5 to 4800. It defines no 255 entry and
 * overrides no defaults, unlike some other sampling rate tables.
 */
using System.Collections.Generic;

namespace ALDEVIA.LookUpTables
{
    class QIA125SamplingRateLUT : CommonLookUpTable
    {
        protected override Dictionary<int, string> CreateEntries()
        {
            return new Dictionary<int, string>
            {
                { 0,"5"},
                { 1,"7"},
                { 2,"10" },
                { 3,"50"},
                { 4,"60"},
                { 5,"150" },
                { 6,"300" },
                { 7,"960" },
                { 8,"2400" },
                { 9, "4800" }
            };
        }
    }
}
