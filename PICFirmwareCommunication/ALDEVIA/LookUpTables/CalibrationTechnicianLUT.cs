/*
 * Translates calibration technician codes into the names shown for them, through the shared
 * lookups.
 */
using System.Collections.Generic;

namespace ALDEVIA.LookUpTables
{
    class CalibrationTechnicianLUT : CommonLookUpTable
    {
        protected override Dictionary<int, string> CreateEntries()
        {
            // Covers codes 0 to 20 and 254; any other code reads back as "Invalid". Codes 0 and 18
            // both read "Engineering", so looking up that text returns just one of the two keys,
            // and GetEntryValues lists it twice.
            return new Dictionary<int, string>()
            {
                { 0,  "Engineering" },
                { 1, "Technician 1" },
                { 2, "Technician 2" },
                { 3, "Technician 3" },
                { 4, "Technician 4" },
                { 5, "Technician 5" },
                { 6, "Technician 6" },
                { 7, "Technician 7" },
                { 8, "Technician 8" },
                { 9, "Technician 9" },
                { 10,"Technician 10" },
                { 11,"Technician 11" },
                { 12,"Technician 12" },
                { 13, "Technician 13" },
                { 14, "Technician 14" },
                { 15, "Technician 15" },
                { 16, "Technician 16" },
                { 17, "Technician 17" },
                { 18, "Engineering" },
                { 19, "Technician 19" },
                { 20, "Technician 20" },
                { 254,"User Defined" }
            };
        }
    }
}
