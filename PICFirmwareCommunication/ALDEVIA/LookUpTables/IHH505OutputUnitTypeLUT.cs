/*
 * Maps output unit type codes 0 to 7 to measurement names, from "Load" and "Torque" through
 * "mV/V", "Voltage" and "Current". No 255 entry is defined.
 */
using System.Collections.Generic;

namespace ALDEVIA.LookUpTables
{
    class IHH505OutputUnitTypeLUT : CommonLookUpTable
    {
        protected override Dictionary<int, string> CreateEntries()
        {
            return new Dictionary<int, string>
                {
                    { 0,"Load"},
                    { 1,"Torque"},
                    { 2,"Pressure" },
                    { 3,"Temperature"},
                    { 4,"Displacement" },
                    { 5,"mV/V" },
                    { 6,"Voltage" },
                    { 7,"Current" }
                };
        }
    }
}
