/*
 * Maps IO function codes 0 to 8 to function names, such as toggling tare or resetting alarms. Code
 * 255 gives the same "No Function Mapped" text as code 0.
 */
using System.Collections.Generic;

namespace ALDEVIA.LookUpTables
{
    class IOFunctionMappingLUT: CommonLookUpTable
    {
        protected override Dictionary<int, string> CreateEntries()
        {
            return new Dictionary<int, string>
            {
                { 0,"No Function Mapped" },
                { 1,"Toggle Tare Gross" },
                { 2,"Reset Peak and Valley" },
                { 3,"Cycle Display Mode" },
                { 4,"Cycle Units" },
                { 5,"Hold Reading" },
                { 6,"Toggle Shunt" },
                { 7,"Reset Alarms" },
                { 8,"Recapture Zero" },
                { 255, "No Function Mapped" }
            };
        }
    }
}
