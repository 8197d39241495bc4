/*
 * Translates excitation codes into the texts "5" for 0 and "10" for 1; other codes read "Invalid".
 */
using System.Collections.Generic;

namespace ALDEVIA.LookUpTables
{
    class IDA100ExcitationLUT : CommonLookUpTable
    {
        protected override Dictionary<int, string> CreateEntries()
        {
            return new Dictionary<int, string>()
            {
                { 0, "5" },
                { 1, "10" }
            };
        }
    }
}
