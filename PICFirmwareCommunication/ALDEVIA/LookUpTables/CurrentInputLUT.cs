/*
 * Maps numeric codes to input type text. Code 255 gives "Bridge", the same text as code 0.
 */
using System.Collections.Generic;

namespace ALDEVIA.LookUpTables
{
    class CurrentInputLUT: CommonLookUpTable
    {
        protected override Dictionary<int, string> CreateEntries()
        {
            return new Dictionary<int, string>
            {
                { 0, "Bridge" },
                { 1, "Voltage Output" },
                { 2, "Current Output" },
                { 255, "Bridge"}
            };
        }
    }
}
