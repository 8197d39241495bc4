/*
 * Maps sampling rate codes 0 to 7 to rate text from 5 to 1000. Code 255 gives "1000", the same as
 * code 7, the highest listed rate.
 */
using System.Collections.Generic;

namespace ALDEVIA.LookUpTables
{
    class QIA131Rev001LUT : CommonLookUpTable
    {
        protected override Dictionary<int, string> CreateEntries()
        {
            return new Dictionary<int, string>
            {
                { 0, "5" },
                { 1, "7" },
                { 2, "10" },
                { 3, "50" },
                { 4, "60" },
                { 5, "150" },
                { 6, "300" },
                { 7, "1000" },
                { 255, "1000" }
            };
        }
    }
}
