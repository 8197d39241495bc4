/*
 * Maps shunt codes to resistor text. The entries are not listed in key order: code 3 is 60 kΩ and
 * code 1 is 100 kΩ.
 */
using System.Collections.Generic;

namespace ALDEVIA.LookUpTables
{
    class IAA105ShuntLUT: CommonLookUpTable
    {
        protected override Dictionary<int, string> CreateEntries()
        {
            return new Dictionary<int, string>
            {
                { 0, "Off" },
                { 3, "60 kΩ" },
                { 1, "100 kΩ" },
                { 2, "150 kΩ" }
            };
        }
    }
}
