/*
 * Translates gain codes 0 to 7 into gain factor and mV/V range text for display, through the
 * shared lookups.
 */
using System.Collections.Generic;

namespace ALDEVIA.LookUpTables
{
    class AldeviaUSB230GetGainLUT : CommonLookUpTable
    {
        protected override Dictionary<int, string> CreateEntries()
        {
            // Codes 6 and 7 both read as gain 64, but their texts differ by a space, so reverse
            // lookup keeps them apart.
            return new Dictionary<int, string>()
            {
                {(int)0, "Gain = 1 (250 - 400 mV/V)" },
                {(int)1, "Gain = 2 (125 - 250 mV/V)" },
                {(int)2, "Gain = 4 (60 - 125 mV/V)" },
                {(int)3, "Gain = 8 (30 - 60 mV/V)" },
                {(int)4, "Gain = 16 (15 - 30 mV/V)" },
                {(int)5, "Gain = 32 (7.0 - 15 mV/V)" },
                {(int)6, "Gain = 64 (3.5 - 7.0 mV/V)" },
                {(int)7, "Gain = 64(3.5 - 7.0 mV/V)" }
            };
        }
    }
}
