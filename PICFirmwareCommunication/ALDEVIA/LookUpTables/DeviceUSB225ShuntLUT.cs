/*
 * Maps shunt codes 0 to 3 to resistor text, with 0 meaning "Off". No entry exists for 255.
 */
using System.Collections.Generic;

namespace ALDEVIA.LookUpTables
{
    public class DeviceUSB225ShuntLUT : CommonLookUpTable
    {
        protected override Dictionary<int, string> CreateEntries()
        {
            return new Dictionary<int, string>
                {
                    { 0, "Off" },
                    { 1, "150 kΩ" },
                    { 2, "60.4 kΩ" },
                    { 3, "43 kΩ" }
                };
        }
    }
}
