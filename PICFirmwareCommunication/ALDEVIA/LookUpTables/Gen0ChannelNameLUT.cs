/*
 * Translates channel codes 0 to 6 into axis labels, with 0 meaning "None".
 */
using System.Collections.Generic;

namespace ALDEVIA.LookUpTables
{
    class Gen0ChannelNameLUT : CommonLookUpTable
    {
        protected override Dictionary<int, string> CreateEntries()
        {
            // Same entries as ChannelNameLUT; codes above 6 read "Invalid".
            return new Dictionary<int, string>()
            {
                { 0, "None" },
                { 1, "Fx" },
                { 2, "Fy" },
                { 3, "Fz" },
                { 4, "Mx" },
                { 5, "My" },
                { 6, "Mz" },
            };
        }
    }
}
