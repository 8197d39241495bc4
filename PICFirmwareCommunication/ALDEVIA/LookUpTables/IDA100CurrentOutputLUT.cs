/*
 * Translates current output codes 0 and 1 into the range texts "4 - 20" and "4 - 12 - 20".
 */
using System.Collections.Generic;

namespace ALDEVIA.LookUpTables
{
    class IDA100CurrentOutputLUT : CommonLookUpTable
    {
        protected override Dictionary<int, string> CreateEntries()
        {
            return new Dictionary<int, string>()
            {
                { 0, "4 - 20" },
                { 1, "4 - 12 - 20" }
            };
        }
    }
}
