/*
 * Maps sensor type codes 0 to 5 to text, where 3 to 5 add pulse to the first three. These are the
 * same entries as CurrentOutputLUT.
 */
using System.Collections.Generic;

namespace ALDEVIA.LookUpTables
{
    public class IHH505SensorTypeLUT : CommonLookUpTable
    {
        protected override Dictionary<int, string> CreateEntries()
        {
            return new Dictionary<int, string>
            {
                { 0, "Bridge" },
                { 1, "Voltage Output" },
                { 2, "Current Output" },
                { 3, "Bridge + Pulse" },
                { 4, "Voltage Output + Pulse" },
                { 5, "Current Output + Pulse" }
            };
        }
    }
}
