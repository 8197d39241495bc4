/*
 * Translates sampling-rate codes 0 to 15 into rate text, rising from 1.5 to 1200.
 */
using System.Collections.Generic;

namespace ALDEVIA.LookUpTables
{
    class FUTEKUSB240SamplingRateLUT : CommonLookUpTable
    {
        protected override Dictionary<int, string> CreateEntries()
        {
            // Texts are bare numbers, so reverse lookup needs the exact string: "1.5" gives code
            // 0, while "1.50" throws ArgumentException; codes above 15 read "Invalid".
            return new Dictionary<int, string>()
            {
                {(int)0, "1.5" },
                {(int)1, "3" },
                {(int)2, "6" },
                {(int)3, "12" },
                {(int)4, "24" },
                {(int)5, "30" },
                {(int)6, "48" },
                {(int)7, "60" },
                {(int)8, "75" },
                {(int)9, "120" },
                {(int)10, "150" },
                {(int)11, "240" },
                {(int)12, "300" },
                {(int)13, "400" },
                {(int)14, "600" },
                {(int)15, "1200" }
            };
        }
    }
}
