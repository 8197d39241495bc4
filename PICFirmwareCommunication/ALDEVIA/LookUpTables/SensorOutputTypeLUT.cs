/*
 * Maps sensor output codes 0 to 5 to text, in a different order from IHH505SensorTypeLUT. Here 1
 * is "Bridge & Pulse" and 2 is "Voltage Output".
 */
using System.Collections.Generic;

namespace ALDEVIA.LookUpTables
{
    public class SensorOutputTypeLUT: CommonLookUpTable
    {
        protected override Dictionary<int, string> CreateEntries()
        {
            return new Dictionary<int, string>
            {
                { 0, "Bridge" },
                { 1, "Bridge & Pulse" },
                { 2, "Voltage Output" },
                { 3, "Voltage Output & Pulse" },
                { 4, "Current Output" },
                { 5, "Current Output & Pulse" }
            };
        }
    }
}
