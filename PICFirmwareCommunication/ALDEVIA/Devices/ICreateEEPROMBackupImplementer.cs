/*
 * Builds an EEPROM backup page implementer from profile calibration models.
 */
namespace ALDEVIA.Devices {
    internal interface ICreateEEPROMBackupImplementer {
        IEEPROMBackupPageImplementer CreateEEPROMBackupImplementor(ProfileCalibrationModel[] profileCalibrationModels);
    }
}
