/*
 * Translates supply voltage codes into voltage texts, with codes running opposite to voltage.
 */
using System.Collections.Generic;

namespace ALDEVIA.LookUpTables
{
    class USB520SupplyVoltageLUT : CommonLookUpTable
    {
        protected override Dictionary<int, string> CreateEntries()
        {
            // Code 0 is 24 VDC and code 7 is 5 VDC; codes above 7 read "Invalid".
            return new Dictionary<int, string>()
            {
                { 7, "5 VDC" },
                { 6, "9 VDC" },
                { 5, "10 VDC" },
                { 4, "12 VDC" },
                { 3, "15 VDC" },
                { 2, "18 VDC" },
                { 1, "20 VDC" },
                { 0, "24 VDC" },
            };
        }
    }
}
