/*
 * Maps codes 0 to 5 to output type text. Codes 3 to 5 repeat codes 0 to 2 with a pulse added, so 4
 * gives "Voltage Output + Pulse". No 255 entry is defined.
 */
using System.Collections.Generic;

namespace ALDEVIA.LookUpTables
{
    public class CurrentOutputLUT: CommonLookUpTable
    {
        protected override Dictionary<int, string> CreateEntries()
        {
            return new Dictionary<int, string>
            {
                { 0, "Bridge" },
                { 1, "Voltage Output" },
                { 2, "Current Output" },
                { 3, "Bridge + Pulse" },
                { 4, "Voltage Output + Pulse" },
                { 5, "Current Output + Pulse" }
            };
        }
    }
}
