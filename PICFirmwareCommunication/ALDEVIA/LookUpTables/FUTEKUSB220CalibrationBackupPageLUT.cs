/*
 * Translates calibration backup page numbers 0 to 3 into EEPROM page labels for display.
 */
using System.Collections.Generic;

namespace ALDEVIA.LookUpTables
{
    class FUTEKUSB220CalibrationBackupPageLUT : CommonLookUpTable
    {
        protected override Dictionary<int, string> CreateEntries()
        {
            // Pages 0 and 1 carry an N/A label; page numbers above 3 read back as "Invalid".
            return new Dictionary<int, string>()
            {
                { 0, "EEPROM Page 0 (N/A)" },
                { 1, "EEPROM Page 1 (N/A)" },
                { 2, "EEPROM Page 2 (mV/V)" },
                { 3, "EEPROM Page 3 (System)" }
            };
        }
    }
}
