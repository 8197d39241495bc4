/*
 * Maps control device codes to text: 0 is "None", 2 and 3 are connection types, and 255 is
 * "Invalid". Code 1 has no entry.
 */
using System.Collections.Generic;

namespace ALDEVIA.LookUpTables.Gen1LookupTables
{
    public class IAA105SystemControlDeviceLUT: CommonLookUpTable
    {
        protected override Dictionary<int, string> CreateEntries()
        {
            return new Dictionary<int, string>
            {
                { 0, "None" },
                { 2, "USB" },
                { 3, "BLE" },
                { 255, "Invalid" }
            };
        }
    }
}
