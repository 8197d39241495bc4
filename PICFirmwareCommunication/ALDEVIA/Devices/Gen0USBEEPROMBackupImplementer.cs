/*
 * Reads and writes the EEPROM backup page for one profile on a first-generation USB device. A
 * write turns a display string into a page key through EEPROMPageLUT before sending it. A read
 * returns the device's key without translating it, so a read does not hand back what a write takes
 * in.
 */
using ALDEVIA.DeviceCommunication;
using ALDEVIA.LookUpTables;

namespace ALDEVIA.Devices
{
    internal class Gen0USBEEPROMBackupImplementer : CharacteristicImplementer, IEEPROMBackupPageImplementer
    {
        public FUTEKUSB220CalibrationBackupPageLUT EEPROMPageLUT { get; set; } = new FUTEKUSB220CalibrationBackupPageLUT();
        internal Gen0USBEEPROMBackupImplementer(DeviceCommunicationInterface dci, ProfileCalibrationModel[] profileCalibrationModels) : base(dci, profileCalibrationModels) { }

        public void SetProfileXEEPROMBackupPage(int profileNumber, string backupPage)
        {
            // The string is looked up as a value in the table to find the key the device stores.
            var keyToWrite = EEPROMPageLUT.DetermineKeyFromValue(backupPage);
            var gen0Dci = DCI as IGen0DeviceCommunicationInterface;
            gen0Dci.SetProfileXEEPromBackupPage(profileNumber, keyToWrite);

        }

        /// <summary>
        /// The page number, not its display value.
        /// </summary>
        public int GetProfileXEEPROMBackupPage(int profileNumber)
        {
            var gen0Dci = DCI as IGen0DeviceCommunicationInterface;
            return gen0Dci.GetProfileXEEPromBackupPage(profileNumber);
        }
    }
}
