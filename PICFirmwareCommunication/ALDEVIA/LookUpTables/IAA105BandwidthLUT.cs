/*
 * Maps bandwidth codes 0 to 2 to filter text, with 0 meaning off. Code 255 gives "None" instead of
 * repeating another code.
 */
using System.Collections.Generic;

namespace ALDEVIA.LookUpTables
{
    class IAA105BandwidthLUT : CommonLookUpTable
    {
        protected override Dictionary<int, string> CreateEntries()
        {
            return new Dictionary<int, string>
            {
                { 0, "Off" },
                { 1, "1 kHz" },
                { 2, "10 kHz" },
                { 255, "None" }
            };
        }
    }
}
