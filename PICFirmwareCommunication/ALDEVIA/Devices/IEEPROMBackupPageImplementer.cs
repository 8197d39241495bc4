/*
 * Backup page is set as a string but read back as an int, beside a settable page lookup table.
 */
using ALDEVIA.LookUpTables;

namespace ALDEVIA.Devices {
    internal interface IEEPROMBackupPageImplementer {
        FUTEKUSB220CalibrationBackupPageLUT EEPROMPageLUT { get; set; }
        void SetProfileXEEPROMBackupPage(int profile, string backupPage);
        int GetProfileXEEPROMBackupPage(int profile);
    }
}
