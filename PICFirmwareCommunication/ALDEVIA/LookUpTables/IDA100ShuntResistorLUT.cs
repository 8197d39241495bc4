/*
 * Translates shunt resistor codes 0 to 7 into resistance texts, rising from 30.0k to 432k.
 */
using System.Collections.Generic;

namespace ALDEVIA.LookUpTables
{
    class IDA100ShuntResistorLUT : CommonLookUpTable
    {
        protected override Dictionary<int, string> CreateEntries()
        {
            // Texts carry a k suffix, so reverse lookup needs it: "100k" gives code 4.
            return new Dictionary<int, string>()
            {
                { 0, "30.0k" },
                { 1, "43.5k" },
                { 2, "60.4k" },
                { 3, "87.5k" },
                { 4, "100k" },
                { 5, "150k" },
                { 6, "300k" },
                { 7, "432k" }
            };
        }
    }
}
