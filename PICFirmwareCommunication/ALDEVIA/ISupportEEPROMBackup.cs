/*
 * Suggests a default EEPROM backup page, lists all page values, and sets one per profile.
 */
using System.Collections.Generic;

namespace ALDEVIA {
    internal interface ISupportEEPROMBackup {
        string GetSuggestedDefaultEEPROMBackupPage();
        List<string> GetAllEEPROMPageBackupValues();
        void SetProfileXEEPROMBackupPage(int profileNumber, string backupPage);
    }
}
