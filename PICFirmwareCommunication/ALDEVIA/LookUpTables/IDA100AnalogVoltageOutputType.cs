/*
 * Translates output type codes into "Voltage" for 0 and "Current" for 1; any other code reads
 * "Invalid".
 */
using System.Collections.Generic;

namespace ALDEVIA.LookUpTables
{
    class IDA100AnalogVoltageOutputType : CommonLookUpTable
    {
        protected override Dictionary<int, string> CreateEntries()
        {
            return new Dictionary<int, string>()
            {
                { 0, "Voltage" },
                { 1, "Current" }
            };
        }
    }
}
