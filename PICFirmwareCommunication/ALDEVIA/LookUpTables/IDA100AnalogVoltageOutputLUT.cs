/*
 * Translates analog voltage output codes 0 and 1 into the range texts ±5 and ±10.
 */
using System.Collections.Generic;

namespace ALDEVIA.LookUpTables
{
    class IDA100AnalogVoltageOutputLUT : CommonLookUpTable
    {
        protected override Dictionary<int, string> CreateEntries()
        {
            return new Dictionary<int, string>()
            {
                { 0, "±5" },
                { 1, "±10" }
            };
        }
    }
}
